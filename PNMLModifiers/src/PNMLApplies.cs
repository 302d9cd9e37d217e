/*
 * Turns a modifier into a property whose Applies answer is simply the wrapped modifier's Applies
 * result for the same selection.
 */
using PNML;

namespace PNMLModifiers
{
    public class PNMLApplies : PNMLProperties.PNMLProperty
    {
        private readonly IPNMLModifier _modifier;

        public PNMLApplies(IPNMLModifier m)
        {
            _modifier = m;
        }

        public override bool Applies(IPNMLSelectionRO sel)
        {
            return _modifier.Applies(sel);
        }
    }
}
