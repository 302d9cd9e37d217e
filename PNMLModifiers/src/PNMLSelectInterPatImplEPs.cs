/*
 * Looks for page-port arcs anywhere in the net and, for each, builds a set around the arc's page
 * node. When the current selection, narrowed by Only to that set, is non-empty, Apply replaces the
 * selection with the union of all such sets. Applies runs the same scan and stops at the first
 * match.
 */
using PNMLProperties;
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{

    public class PNMLSelectInterPatImplEPs : PNMLModifier
    {
        protected static IPNMLSelection interPatImplEndPoint(PNMLPagePortArc ppArc)
        {
            IPNMLSelection result;
            result = new PNMLSelection(ppArc.pageNode);
            // Each call adds the Contour of the selection as it stands, so this second call widens
            // the set one step beyond the first.
            result.AddRange((result as PNMLSelection).Contour);
            result.AddRange((result as PNMLSelection).Contour);
            return result;
        }

        protected static PNMLPagePortArc aPortArcOn(PNMLPage page)
        {
            // Returns the first page-port arc found among the page's connecting arcs, or null if
            // there is none.
            foreach (PNMLObject a in page.ConnectingArcsWithVirtual)
                if (a is PNMLPagePortArc)
                    return a as PNMLPagePortArc;
            return null;
        }
            
        public override bool Applies(IPNMLSelectionRO sel)
        {
            if (sel.IsEmpty) return false;
            foreach (PNMLArc a in sel.Net.ContentAsSelection.ArcsWithVirtual)
            {
                if (a is PNMLPagePortArc)
                {
                    var ppArc = a as PNMLPagePortArc;
                    IPNMLSelection pna = interPatImplEndPoint(ppArc);
                    if (!sel.Only(pna).IsEmpty) return true;
                }
            }
            return false;
        }

        public override void Apply(IPNMLSelection sel)
        {
            IPNMLSelection result = new PNMLSelection(sel.Net);
            foreach (PNMLArc a in sel.Net.ContentAsSelection.ArcsWithVirtual)
            {
                if (a is PNMLPagePortArc)
                {
                    var ppArc = a as PNMLPagePortArc;
                    IPNMLSelection pna = interPatImplEndPoint(ppArc);
                    if (!sel.Only(pna).IsEmpty)
                        result.AddRange(pna);
                }
            }
            // If no set matched, the selection is left as it was instead of being cleared.
            if (!result.IsEmpty)
            {
                sel.Clear();
                sel.AddRange(result);
            }
        }
    }
}
