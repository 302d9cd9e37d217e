using PNML;
using PNML.Collections;
using PNMLProperties;

namespace PNMLModifiers {
    /// <summary>
    /// Keeps running every applicable member in turn for as long as the property holds and at least
    /// one member still applies.
    /// </summary>
    public class PNMLWhilePropertyHolds : PNMLCompositeModifier {
        private readonly IPNMLProperty/*!*/ _property;

        public PNMLWhilePropertyHolds(IPNMLProperty/*!*/ prop, params IPNMLModifier[] members)
            : base(members) {
            _property = prop;
        }

        public override bool Applies(IPNMLSelectionRO/*!*/ sel) {
            if (!_property.Applies(sel)) { return false; }

            // the property of sel holds
            foreach (var m in Members) {
                if (m.Applies(sel)) { return true; }
                // that member didn't apply
            }
            // switch to the next or start from the beginning with the first one
            // BUT as no member applies do nothing
            return false;
        }

        /// <summary>
        /// Each pass tries all members in order; the loop ends only when the property fails or no
        /// member applies, so a member that never stops applying keeps this running.
        /// </summary>
        public override void Apply(IPNMLSelection/*!*/ sel) {
            while (Applies(sel)) {
                foreach (var m in Members) {
                    if (m.Applies(sel)) {
                        m.Apply(sel);
                    }
                    // else switch to next member
                }
            }
        }
    }
}
