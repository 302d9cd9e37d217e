/*
 * Clears every support point of an arc. It applies only to arcs that have at least one, so an arc
 * that is already straight is skipped.
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers {
    public class PNMLRemoveSupportPoints : PNMLElementModifier {
        public override bool Applies(PNMLElement/*?*/ elem) {
            if (!(elem is PNMLArc)) { return false; }
            return ((PNMLArc)elem).SupportPoints.Count > 0;
        }

        public override void Apply(PNMLElement/*?*/ elem) {
            if (!(elem is PNMLArc)) { return; }
            ((PNMLArc)elem).SupportPoints.Clear();
        }
    }
}
