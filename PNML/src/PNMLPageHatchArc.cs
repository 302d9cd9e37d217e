/*
 * Arc between a page and a hatch whose direction comes from the arcs attached to its pins. The
 * constructor registers the arc with both end nodes and hooks its own delete handler, which
 * deletes every pin. FullType combines the types of all arcs touching the pins and caches the
 * result. When no arcs are connected it falls back to the cached type, which starts as "inflow".
 * The token counts and the base class's choice of source and target all read FullType.
 */
using PNML.Collections;

namespace PNML
{
    public abstract class PNMLPageHatchArc : PNMLProcessHatchArc, IPNMLPageArc
    {
        private readonly PNMLPage _page;
        private readonly PNMLRefBundle _pins = new PNMLRefBundle();
        string _combinedOrExplicitType;

        protected PNMLPageHatchArc(PNMLPage page, PNMLHatch hatch)
            : base(page, hatch)
        {
            _page = page;
            _combinedOrExplicitType = "inflow";
            pageNode.OnAddedPageArc(this);
            hatchNode.OnAddedPageArc(this);
            Deleting += onDelete;
        }

        void onDelete(IDeletable d)
        {
            // Unhooks first so the handler runs once, and deletes pins from a clone of Pins rather
            // than from the live bundle.
            Deleting -= onDelete;
            // delete the ref places
            foreach (var pin in Pins.Clone())
                pin.Delete();
        }

        public override string kind {
            get {
                return FullType + " arc";
            }
        }

        public override string IdPrefix {
            get {
                return "va";
            }
        }

        public PNMLPage pageNode { get { return _page; } }

        public PNMLRefBundle Pins { get { return _pins; } }

        public override string FullType {
            get {
                var result = "none";
                foreach (var refPlace in Pins) {
                    var arcs = refPlace.ConnectingArcsInclRefs;
                    foreach (var arc in arcs)
                        result = PNMLTransPlaceArc.CombinedTypes(result, arc.FullType);
                }
                // If no pin arc supplied a type, the cached type is kept; for example, a new
                // unconnected arc reports "inflow". Otherwise the combined type replaces the
                // cache.
                if (result == "none")
                    result = _combinedOrExplicitType;
                else
                    _combinedOrExplicitType = result;
                return result;
            }
        }

        public override int NrTokensConsumed {
            get {
                    // Inflow and biflow consume one token; outflow and any other type consume
                    // none.
                    switch (FullType) {
                    case "inflow":
                    case "biflow":
                        return 1;
                }
                return 0;
            }
        }

        public override int NrTokensProduced {
            get {
                switch (FullType) {
                case "outflow":
                case "biflow":
                    return 1;
                }
                return 0;
            }
        }

        public bool IsConnectedInside {
            get {
                // True as soon as any pin has an arc, counting ref arcs.
                foreach (var pin in Pins)
                    if (!pin.ConnectingArcsInclRefs.IsEmpty)
                        return true;
                return false;
            }
        }

        public override void CopyToUsing(IPNMLNet net, PNMLBijection<PNMLElement, PNMLElement> old2new)
        {
            // Skips an arc that was already copied, or that is itself a copy in this map.
            if (old2new.Of(this) != null || old2new.Original(this) != null)
                return;

            foreach (var pin in _pins)
            {
                // The process node is copied for each pin, and the map lookup then gives the page
                // copy whose net receives the pin copy.
                processNode.CopyToUsing(net, old2new);
                var pagecopy = (PNMLPage)old2new.Of(processNode);

                pin.CopyToUsing(pagecopy.net, old2new);
            }
        }
    }
}
