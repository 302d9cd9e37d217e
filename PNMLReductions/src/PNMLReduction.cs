/*
 * Gives reductions an Apply that calls Reduce and discards its mapping; ReductionExecuter calls
 * Reduce directly so it can keep that mapping.
 */
using PNML;
using PNMLModifiers;
using PNMLProperties;
using PNMLUtilities;

namespace PNMLReductions
{
    public abstract class PNMLReduction : PNMLModifier, IPNMLReduction
    {
        public abstract StringToStringCollection Reduce(IPNMLSelection sel);

        public override void Apply(IPNMLSelection sel)
        {
            Reduce(sel);
        }
    }
}
