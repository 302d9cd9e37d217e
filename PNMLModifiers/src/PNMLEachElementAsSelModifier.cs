/*
 * Runs a wrapped modifier on each element separately, as a one-element selection. Each element is
 * then replaced in the selection by whatever the wrapped modifier left in that small selection.
 */
using PNML;

namespace PNMLModifiers {
    public class PNMLEachElementAsSelModifier : PNMLWrapperModifier {
        public PNMLEachElementAsSelModifier(IPNMLModifier/*!*/ modifier) : base(modifier) { }

        public override bool Applies(IPNMLSelectionRO/*!*/ sel) {
            foreach (var elem in sel) {
                var sing = new PNML.PNMLSelection(elem);
                if (BaseModifier.Applies(sing)) { return true; }
            }
            return false;
        }

        public override void Apply(IPNMLSelection sel) {
            // Iterates over a clone because the loop body removes from and adds to sel.
            foreach (var elem in sel.Clone()) {
                var singSel = new PNMLSelection(elem);

                BaseModifier.Apply(singSel);

                sel.Remove(elem);
                sel.AddRange(singSel);
            }
            sel.RemoveDeleted();
        }
    }
}
