using PNML;

namespace PNMLModifiers {
    public class PNMLDissolvePages : PNMLModifier {
        private readonly static IPNMLModifier shifter = new PNML1DStretcher(true, false);

        /// <summary>
        /// Replaces a page by a copy of its content joined to the places its pins stand for,
        /// centred where the page was.
        /// </summary>
        public static IPNMLSelection Flatten(PNMLPage/*!*/ page) {
            IPNMLSelection sel = (page.net as PNMLNet).ContentAsSelection; // we want its nodes, not who refers to them

            // clone it
            var clone /*:IPNMLBijection<PNML.PNMLElement,PNML.PNMLElement>*/ = page.Container.CopyFrom(sel);

            // remove the pages from the clone and rejoin nodes
            var res = new PNMLSelection(page.Container);
            foreach (PNMLPageHatchArc pg in page.ConnectingPageArcs) {
                var pa /*:PNMLPagePlaceArc*/ = pg as PNMLPagePlaceArc;
                if (pa != null) {
                    foreach (var ref_or_place
                            in pa.Pins) {
                        // Markings are cleared on the copies so merging them into the referenced
                        // places adds no tokens.
                        var pl2refp = clone.Of(ref_or_place) as PNMLPlace;
                        pl2refp.Marking.Clear();
                        foreach (var c
                                in PNMLMergeNodes.SwallowAndNew(
                                                     ref_or_place.Ref,
                                                     pl2refp
                                    )) {
                            res.Add(c);
                        }
                    }
                }
                // no need for else: we only connect to places
            }
            // Deleting the page must come after merging, since the pins are still needed to find
            // each copy's counterpart.
            page.Delete(); // this will remove the pins and so decouple the copy
            // add back the original nodes that are still among res's nodes
            foreach (var n in sel) {
                var c = (PNMLElement)clone.Of(n);
                // Copies swallowed by the merge are marked deleted and are left out.
                if (c != null && !c.Deleted) { res.Add(c); }
            }
            res.RemoveDeleted();
            res.Center = page.Center;
            // The stretcher is applied after centring so the inserted nodes spread around the
            // page's old spot.
            shifter.Apply(res);
            return res;
        }

        public override bool Applies(IPNMLSelectionRO sel) {
            return !sel.Pages.IsEmpty;
        }

        public override void Apply(IPNMLSelection sel) {
            foreach (var page in sel.Pages) {
                // Pages are flattened one at a time and the results added to the selection;
                // deleted pages are removed afterwards.
                sel.AddRange(Flatten(page));
            }
            sel.RemoveDeleted();
        }
    }
}
