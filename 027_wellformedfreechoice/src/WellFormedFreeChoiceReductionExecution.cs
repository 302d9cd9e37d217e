using PNMLModifiers;
using PNML;

namespace wellformedfreechoice
{
    /// <summary>
    /// The repeated execution of the reduction mechanisms for well-formed free choice systems
    /// </summary>
    public class WellFormedFreeChoiceReductionExecution : PNMLUntilSameSelectionModifier
    {
        /// <summary>
        /// Applies the reduction step until the selection stops changing.
        /// </summary>
        public WellFormedFreeChoiceReductionExecution()
            : base(new WellFormedFreeChoiceReductionStep())
        { }

    }
}
