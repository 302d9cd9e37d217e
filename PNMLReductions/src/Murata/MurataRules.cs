/*
 * Runs the six Murata reductions, fusions of series and parallel places and transitions and
 * eliminations of self-loops, through a PNMLUntilSameSelectionModifier in the listed order.
 */
namespace PNMLReductions.Murata
{
    public class MurataRules : PNMLModifiers.PNMLUntilSameSelectionModifier
    {
        public MurataRules()
            : base(new PNMLModifiers.PNMLModifier[] 
            { 
                new FusionOfSeriesPlaces(),
                new FusionOfSeriesTransitions(),
                new FusionOfParallelPlaces(),
                new FusionOfParallelTransitions(),
                new EliminationOfSelfLoopPlaces(),
                new EliminationOfSelfLoopTransitions()
            })
        {
        }
    }
}
