/*
 * Hands a single EliminationOfSelfLoopTransitionsStep to the PNMLFixedPointModifier base as this
 * reduction's only modifier.
 */
using PNML;
using PNML.Collections;
using PNMLUtilities;
using PNMLModifiers;

namespace PNMLReductions.Murata
{
    public class EliminationOfSelfLoopTransitions : PNMLFixedPointModifier
    {
        public EliminationOfSelfLoopTransitions()
            : base(new PNMLModifier[] 
            { 
                new EliminationOfSelfLoopTransitionsStep()
            })
        {
        }
    }
}
