using System.Collections.Generic;

using PNML;
using PNML.Collections;

namespace PNMLModifiers {
    public class PNMLExtendWithDuals : PNMLModifier {
        /// <summary>
        /// The connector reads its target through current, so s_current must be set before each
        /// Execute.
        /// </summary>
        private readonly IPNMLModifier/*!*/ _connector =
            new PNMLAddedOrOriginal(
                new PNMLConnectHere(new PNMLProvider<PNMLElement>(current))
                );

        // so connector can be constructe in 1 line
        private static PNMLElement/*!*/ s_current = null;
        private static PNMLElement/*!*/ current() {  return s_current; }

        public override bool Applies(IPNMLSelectionRO/*!*/ sel) {
            // nothing special to check: Selection control to be done by users
            // (like GUI, tests) before Applying
            // Eg. if (selection.IsEmpty) {return false;} or
            // if (page.deleted){return false;} gets done by users.
            foreach (var n in sel.Nodes) {
                if (n is PNMLTransition || n is PNMLRefOrPlace) { return true; }
            }
            return false;
        }
        public override void Apply(IPNMLSelection sel) {
            var added = new PNMLSelection(sel.Net);
            foreach (var n in sel.Nodes) {
                if (n is PNMLTransition || n is PNMLRefOrPlace) {
                    // Set per node so the shared connector connects to this node.
                    s_current = n;
                    foreach (var e in _connector.Execute(new PNMLSelection(n))) {
                        if (e is PNMLArc) {
                            var a = e as PNMLArc;
                            // Arcs pointing into the node are deleted; only outgoing arcs and new
                            // nodes are kept.
                            if (a.targetNode == n) {
                                a.Delete();
                            } else {
                                added.Add(a);
                            }
                        } else {
                            added.Add(e);
                        }
                    }
                }
            }
            // The selection ends up holding only what was added, not the original nodes.
            sel.Clear();
            sel.AddRange(added);
        }
    }
}
