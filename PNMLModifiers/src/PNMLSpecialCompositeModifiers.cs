/*
 * Holds two composite modifiers. The first wraps a modifier with a condition that is true when the
 * selection has no net or an empty net. The second repeats its members in order until they stop
 * applying.
 */
using PNML;
using PNML.Collections;
using PNMLProperties;

namespace PNMLModifiers {
    public class PNMLInitialModifier : PNMLSelConditionalModifier {
        private static bool netIsEmpty(IPNMLSelectionRO/*!*/ sel) {
            return sel.Net == null || sel.Net.IsEmpty;
        }

        public PNMLInitialModifier(IPNMLModifier/*!*/ m) : base(m, netIsEmpty) { }
    }

    public class PNMLFixedPointModifier : PNMLCompositeModifier {
        public PNMLFixedPointModifier(params IPNMLModifier[] members) : base(members) { }

        public override bool Applies(IPNMLSelectionRO/*!*/ sel) {
            // nothing can change if the first one does not apply
            foreach (var m in Members) {
                // Returns on the first member, so only that member's Applies decides. With no
                // members the result is false.
                return m.Applies(sel);
            }
            return false;
        }

        public override void Apply(IPNMLSelection/*!*/ sel) {
            while (Applies(sel)) {
                foreach (var m in Members) {
                    if (m.Applies(sel)) {
                        m.Apply(sel);
                    } else {
                        // One member that does not apply ends the whole repetition, not just the
                        // current round.
                        return; // break wouldn't work: we also need to check the while condition
                    }
                }
            }
        }
    }
}
