namespace PNML {
    using System;
    using System.Drawing;
    using PNML.Collections;

    public sealed class Converting {
        /// <summary>
        /// Builds a subpage standing for the transition: one inner place reached from every input
        /// and feeding every output, so each output gets its own transition to choose from.
        /// </summary>
        public static
        PNMLPage Xor4Trans(PNMLTransition trans)
        {
            PNMLPage page = new PNMLPage(trans.Center, PNMLNode.DefaultSize, trans.Container);
            page.Name        = trans.Name;
            page.Description = trans.Description;
            // Counts whether some input place and some output place are case sensitive; the inner
            // place is case sensitive only when both are (csc reaches 2).
            Int32    csc = 0;
            foreach (PNMLPlace p in trans.PreDerefSet) {
                if (p.IsCaseSensitive) {
                    csc++;
                    break;
                }
            }
            foreach (PNMLPlace p in trans.PostDerefSet) {
                if (p.IsCaseSensitive) {
                    csc++;
                    break;
                }
            }
            var place = new PNMLPlace(false, csc==2, Point.Empty, PNMLRefOrPlace.DefaultSize, page.net);
            foreach (PNMLTransPlaceArc a in trans.ConnectingArcs) {
                switch (a.FullType) {
                    case "inflow" :
                        Connecting.Connect(a.placeNode, place, "outflow");
                        break;
                    case "outflow":
                        // Linking two places inserts exactly one transition, inside the page, where
                        // it is the one new member of the inner place's postset; it takes the weight
                        // that the old transition gave this output place.
                        var before = place.Postset;
                        Connecting.Connect(a.placeNode, place, "inflow");
                        PNMLTransition t = null;
                        foreach (PNMLTransition x in place.Postset) if (!before.Contains(x)) t = x;
                        t.Weight = trans.OutputWeight(a.placeNode);
                        break;
                    case "biflow":
                        // Both an input and an output: linked as an input, then as an output.
                        Connecting.Connect(a.placeNode, place, "outflow");
                        goto case "outflow";
                }
            }

            // Other arc types, such as store arcs, are copied onto every successor transition of
            // the inner place, so this must run after the flow arcs have created those successors.
            var postplace = place.Postset;
            foreach (PNMLTransPlaceArc a in trans.ConnectingArcs) {
                if (a.FullType!="inflow" && a.FullType!="outflow" && a.FullType!="biflow") {
                    foreach (PNMLTransition succ in postplace) {
                        Connecting.Connect(a.placeNode, succ, a.FullType);
                    }
                }
            }
            return page;
        }
    }
}
