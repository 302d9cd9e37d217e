/*
 * Modifier with a fixed answer: Applies returns the value given to the constructor, and Apply
 * changes nothing.
 */
using PNML;

namespace PNMLModifiers
{
    public class PNMLNonModifier : PNMLModifier 
    {
        private readonly bool _applies;

        public PNMLNonModifier(bool applies)
        {
            _applies = applies;
        }

        public override bool Applies(IPNMLSelectionRO sel)
        {
            return _applies;
        }

        public override void Apply(IPNMLSelection sel) {}
    }
}
