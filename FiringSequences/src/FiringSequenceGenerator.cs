/*
 * Abstract base that yields a firing sequence from either a read-only selection or a whole net,
 * with all logic left to subclasses.
 */
using PNML;
using PNMLProperties;


namespace FiringSequences
{
    public abstract class FiringSequenceGenerator : IFiringSequenceGenerator, IPNMLProperty
    {
        public abstract FiringSequence Execute(IPNMLSelectionRO sel);
        public abstract FiringSequence Execute(PNMLNet net);
        public abstract bool Applies(IPNMLSelectionRO sel);
    }
}
