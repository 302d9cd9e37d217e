/*
 * Runs each member modifier in order on the same selection, skipping members that do not apply, so
 * each member is checked against the selection as earlier members left it.
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
	public class PNMLSequentialModifier : PNMLCompositeModifier
	{
		public PNMLSequentialModifier(params IPNMLModifier[] members) : base(members)
		{
		}
		public override bool Applies(IPNMLSelectionRO sel)
		{
			foreach (var mf in Members)
				if (mf.Applies(sel))
					return true;
			return false;
		}
		public override void Apply(IPNMLSelection sel)
		{
			foreach (var mf in Members)
				if (mf.Applies(sel))
					mf.Apply(sel);
		}
	}
}
