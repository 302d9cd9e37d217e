using PNMLModifiers;
using PNML;

namespace wellformedfreechoice
{
    /// <summary>
    /// PNML-Modifier that enumerates the different reductions
    /// we do to reduce a well-formed FC net.
    /// </summary>
    public class WellFormedFreeChoiceReductionStep : PNMLConditionalOrModifier
    {
        /// <summary>
        /// The rules are listed in the order given to the conditional-or base.
        /// </summary>
        public WellFormedFreeChoiceReductionStep()
            : base(new PNMLAbstractionRule(),
                   new reduceImplicitTransitions(),
                   new reduceImplicitPlaces(),
                   new PNMLReductions.Berthelot.IdenticalPlaces(),
                    new PNMLReductions.Berthelot.IdenticalTransition())
        { }
    }
}
