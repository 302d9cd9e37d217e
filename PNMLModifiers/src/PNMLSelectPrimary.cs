/*
 * Replaces the selection with the one element the primary selector returns, and applies only when
 * that element is not null.
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
	public class PNMLSelectPrimary : PNMLModifierWithPrimarySelector
	{
		public PNMLSelectPrimary(PNMLProvider<PNMLElement> primarySelector)
			: base(primarySelector)
		{}
		public override bool Applies(IPNMLSelectionRO sel)
		{
			return Primary() != null;
		}
		public override void Apply(IPNMLSelection sel)
		{
			sel.Clear();
			sel.Add(Primary());
		}
	}
}
