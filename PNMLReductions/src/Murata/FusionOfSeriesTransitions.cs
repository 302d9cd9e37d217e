/*
 * Passes a single FusionOfSeriesTransitionsStep to the PNMLFixedPointModifier base as this
 * reduction's only modifier.
 */
namespace PNMLReductions.Murata
{
    public class FusionOfSeriesTransitions : PNMLModifiers.PNMLFixedPointModifier
    {
        public FusionOfSeriesTransitions()
            : base(new PNMLModifiers.PNMLModifier[] 
            { 
                new FusionOfSeriesTransitionsStep()
            })
        {
        }
    }
}
