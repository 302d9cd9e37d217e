using PNMLModifiers;
using PNML;

namespace wellformedfreechoice
{
    /// <summary>
    /// The repeated execution of the reduction mechanisms for well-formed free choice systems
    /// </summary>
    public class WellFormedFreeChoiceReduction : PNMLUntilSameSelectionModifier
    {
        /// <summary>
        /// Applies the reduction step until the selection stops changing.
        /// </summary>
        public WellFormedFreeChoiceReduction()
            : base(new WellFormedFreeChoiceReductionStep())
        { }

    }
}
