using PNML;
using PNML.Collections;
using PNMLProperties;

namespace PNMLModifiers {
    /// <summary>
    /// Keeps running every applicable member in turn until the property holds or no member applies.
    /// </summary>
    public class PNMLUntilPropertyHolds : PNMLCompositeModifier {
        private readonly IPNMLProperty/*!*/ _property;

        public PNMLUntilPropertyHolds(IPNMLProperty/*!*/ prop, params IPNMLModifier[] members)
            : base(members) {
            _property = prop;
        }

        public override bool Applies(IPNMLSelectionRO/*!*/ sel) {
            // Can't apply if the property already holds: it is only a test to stop as soon
            // as possible
            if (_property.Applies(sel)) { return false; }

            // the property of sel doesn't hold
            foreach (var m in Members) {
                if (m.Applies(sel)) { return true; }
                // that member didn't apply
            }
            // switch to the next or start from the beginning with the first one
            // BUT as no member is applicable do nothing
            return false;
        }

        /// <summary>
        /// The property is checked again only between full passes over the members.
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
