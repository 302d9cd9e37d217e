/*
 * Sets the full type of transition-place arcs to the type given at construction. Apply reuses
 * Applies as its guard, so an arc that already has that type, or that refuses it through
 * CanSetFullType, is left unchanged.
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers {
    public class PNMLChangeChannelArcType : PNMLElementModifier {
        private readonly string _arcType = "biflow";

        public PNMLChangeChannelArcType(string arcType) {
            _arcType = arcType;
        }

        public override bool Applies(PNMLElement/*?*/ elem) {
            if (!(elem is PNMLTransPlaceArc)) { return false; }
            var tpArc = (PNMLTransPlaceArc)elem;
            // An arc that already has the type counts as not applicable, so repeated runs stop
            // changing anything.
            if (_arcType == tpArc.FullType) { return false; }
            return tpArc.CanSetFullType(_arcType);
        }

        public override void Apply(PNMLElement/*?*/ elem) {
            if (!Applies(elem)) { return; }
            // so we know that elem is not really a null
            var tpArc = (PNMLTransPlaceArc)elem;
            tpArc.SetFullType(_arcType);
        }
    }
}
