/*
 * Page arc whose place node is read from the inherited pin sequence.
 */
namespace PNML {
   public class PNMLPagePlaceArc : PNMLPageHatchArc, IPNMLPlaceArc, IPNMLArc, IPNMLElement, IPNMLObject, IDeletable, INamed
    {
        public PNMLPagePlaceArc(PNMLPage page, PNMLRefOrPlace target) :
          base(page, target)
        {
        }

        /// <summary>
        /// Null when One is null; the cast throws if Pins is another type.
        /// </summary>
        public PNMLRefOrPlace placeNode => ((PNML.Collections.PNMLSequence<PNMLReferencePlace>)base.Pins).One?.Ref;
    }
}
