/*
 * Empties the selection, and applies only while the selection holds something.
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
	public class PNMLClearSelection : PNMLModifier
	{
		public override bool Applies(IPNMLSelectionRO sel)
		{
			return !( sel.IsEmpty );
		}
		public override void Apply(IPNMLSelection sel)
		{
			sel.Clear();
		}
	}
}
