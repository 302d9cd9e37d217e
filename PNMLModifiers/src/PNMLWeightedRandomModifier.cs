using Drawing;
using PNML;
using PNML.Collections;

namespace PNMLModifiers {
    public class PNMLWeightedRandomModifier : PNMLCompositeModifier {
        private readonly IPNMLWeightedSet<IPNMLModifier/*!*/>/*!*/ _weightedMembers =
            new PNMLWeightedSet<IPNMLModifier/*!*/>();

        public PNMLWeightedRandomModifier(params IPNMLModifier[] members) : base(members) { }

        /// <summary>
        /// Picks one applying member at random, weighted by its set weight, and applies it once.
        /// </summary>
        public override void Apply(IPNMLSelection/*!*/ sel) {
            IPNMLWeightedSet<IPNMLModifier/*!*/>/*!*/ applyingOnly = new PNMLWeightedSet<IPNMLModifier/*!*/>();
            foreach (var m in _weightedMembers) {
                if (m.Applies(sel)) { applyingOnly.SetWeight(m, _weightedMembers.Weight(m)); }
            }
            // Nothing is chosen when no member applies.
            if (applyingOnly.IsEmpty) { return; }

            var chosen = applyingOnly.Any(rndGen);
            chosen.Apply(sel);
        }

        // can try any number of them until one works
        public override bool Applies(IPNMLSelectionRO/*!*/ sel) {
            // We don't want to stop applying a modification just because we chose one member that do not
            // apply over the current selection but instead another one that can apply still!
            foreach (var m in _weightedMembers) {
                // Applies if any member applies, not only the one a random draw would pick.
                if (m.Applies(sel)) { return true; }
            }
            return false;
        }

        public double Weight(IPNMLModifier/*!*/ m) {
            return _weightedMembers.Weight(m);
        }
        /// <summary>
        /// Only members given a weight here are ever tried.
        /// </summary>
        public void SetWeight(IPNMLModifier/*!*/ m, double w) {
            _weightedMembers.SetWeight(m, w);
        }
    }
}
