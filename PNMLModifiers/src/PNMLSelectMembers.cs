using PNML;
using PNML.Collections;

namespace PNMLModifiers {
    /// <summary>
    /// Adds the members of each selected hollow element to the selection.
    /// </summary>
    public class PNMLSelectMembers : PNMLModifier {
        public override bool Applies(IPNMLSelectionRO/*!*/ sel) {
            // Selection control to be done by users
            // (like GUI, tests) before Applying
            // Eg. if (selection.IsEmpty) {return false;} or
            // if (page.deleted){return false;} gets done by users.
            foreach (var hollow in sel) {
                // Applies only if some selected hollow still has members outside the selection.
                if (hollow is IPNMLHollow &&
                    !((IPNMLHollow)hollow).Members.Except(sel).IsEmpty)
                { return true; }
            }
            return false;
        }

        public override void Apply(IPNMLSelection/*!*/ sel) {
            // A clone is iterated because members are added to sel during the loop.
            foreach (var hollow in sel.Clone()) {
                if (hollow is IPNMLHollow) {
                    sel.AddRange(((IPNMLHollow)hollow).Members);
                }
            }
        }
    }
}
