/*
 * Swaps the consumed and produced token counts of a transition-place arc. Arcs whose two counts
 * are equal do not apply, since swapping them would change nothing.
 */
using PNML;
using System;

namespace PNMLModifiers {
    public class PNMLInvertArcFlow : PNMLElementModifier {
        public override bool Applies(PNMLElement/*?*/ elem) {
            if (!(elem is PNMLTransPlaceArc)) { return false; }
            var transPlaceArc = (PNMLTransPlaceArc)elem;
            return transPlaceArc.NrTokensConsumed != transPlaceArc.NrTokensProduced;
        }

        public override void Apply(PNMLElement/*?*/ elem) {
            if (!Applies(elem)) { return; }
            // so we know that elem is not really a null
            var transPlaceArc = (PNMLTransPlaceArc)elem;
            var max_value = Math.Max(transPlaceArc.NrTokensConsumed,
                                     transPlaceArc.NrTokensProduced);
            var min_value = Math.Min(transPlaceArc.NrTokensConsumed,
                                     transPlaceArc.NrTokensProduced);
            // The larger count moves to the other side. For example, consumed 3 and produced 1
            // becomes consumed 1 and produced 3, and the reverse case is handled by the else
            // branch.
            if (transPlaceArc.NrTokensConsumed == max_value) {
                transPlaceArc.SetNrTokensProduced(max_value);
                transPlaceArc.SetNrTokensConsumed(min_value);
            } else {
                transPlaceArc.SetNrTokensConsumed(max_value);
                transPlaceArc.SetNrTokensProduced(min_value);
            }
        }
    }
}
