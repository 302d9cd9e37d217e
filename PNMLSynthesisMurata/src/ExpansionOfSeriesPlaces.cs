/*
 * Builds one fixed modifier from others: each selected element is handled as its own selection by
 * a PNMLConditionalAndModifier over transition interjection, per-element compact stretching and a
 * PNML1DStretcher, in that order.
 */
using PNMLProperties;
using PNML;
using PNMLModifiers;

namespace PNMLSynthesis.Murata
   {
    public class ExpansionOfSeriesPlaces : PNMLWrapperModifier
      {
      public ExpansionOfSeriesPlaces()
         : base( new PNMLEachElementAsSelModifier(
            new PNMLConditionalAndModifier(
               new IPNMLModifier[] 
            { new PNMLTransitionInterjection()
            , new PNMLEachElementAsSelModifier(new PNMLCompactStretcher())
            , new PNML1DStretcher( false, true )
            }
               )
               )
             )
         {
         }
      }
   }
