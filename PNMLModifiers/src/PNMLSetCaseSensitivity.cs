/*
 * Sets the case sensitivity of the place behind a place or reference node to a fixed value.
 */
using PNML;
using PNML.Collections;
using PNMLProperties;
using Drawing;

namespace PNMLModifiers {
    public class PNMLSetCaseSensitivity : PNMLElementModifier {
        private readonly bool _cased;

        public PNMLSetCaseSensitivity(bool caseSensitive) {
            _cased = caseSensitive;
        }

        public override bool Applies(PNMLElement/*?*/ elem) {
            // The XOR is true only when the current sensitivity differs from the wanted one, and
            // only places that CanHaveCase qualify.
            return elem is PNMLRefOrPlace && ((PNMLRefOrPlace)elem).MyPlace.CanHaveCase && ((PNMLRefOrPlace)elem).MyPlace.IsCaseSensitive ^ _cased;
        }

        public override void Apply(PNMLElement/*?*/ elem) {
            if (!Applies(elem)) { return; }
            ((PNMLRefOrPlace)elem).MyPlace.IsCaseSensitive = _cased;
        }
    }
}
