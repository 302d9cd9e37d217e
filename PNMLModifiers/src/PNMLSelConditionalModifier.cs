/*
 * Wraps a modifier behind a predicate on the selection.
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
	public class PNMLSelConditionalModifier : PNMLModifier
	{
		private readonly IPNMLModifier modifier;
		private readonly PNMLPredicate<IPNMLSelectionRO> criterion;
		public PNMLSelConditionalModifier(IPNMLModifier m, PNMLPredicate<IPNMLSelectionRO> crit)
		{
			modifier = m;
			criterion = crit;
		}

		public override bool Applies(IPNMLSelectionRO sel)
		{
			// Applies needs both the criterion and the wrapped modifier's own check.
			return criterion(sel) && modifier.Applies(sel);
		}
		public override void Apply(IPNMLSelection sel)
		{
			// Apply tests only the criterion before running the wrapped modifier.
			if(criterion(sel)) modifier.Apply(sel);
		}
	}
}
