/*
 * Base for modifiers whose Applies runs Apply on a clone and is true when the clone ends up empty.
 */
using PNML;

namespace PNMLModifiers
{
    public abstract class ReturningEmptySelection : PNMLModifier 
    {
        public override bool Applies(IPNMLSelectionRO sel)
        {
            var s = sel.Clone();
            Apply(s);
            return s.IsEmpty;
        }
    }
}
