/*
 * Chains place interjection and per-element compact stretching into one
 * PNMLConditionalAndModifier, applied to the selection as a whole rather than element by element.
 */
using PNMLProperties;
using PNML;
using PNMLModifiers;

namespace PNMLSynthesis.Murata
   {
    public class ExpansionOfSeriesTransitions : PNMLConditionalAndModifier
      {
      public ExpansionOfSeriesTransitions()
         : base( new IPNMLModifier[] 
            { new PNMLPlaceInterjection()
            , new PNMLEachElementAsSelModifier(new PNMLCompactStretcher())
            }
               )
         {
         }
      }
   }
