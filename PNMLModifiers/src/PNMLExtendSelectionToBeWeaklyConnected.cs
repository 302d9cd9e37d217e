/*
 * Grows a selection toward its weakly connected closure. Applies needs a non-empty selection whose
 * closure has elements outside it. Apply keeps adding the selection's contour until the contour
 * comes back empty.
 */
using System.Collections.Generic;
using System.Linq;
using PNML;

namespace PNMLModifiers
{
    public class PNMLExtendSelectionToBeWeaklyConnected : PNMLModifier
    {
        public override bool Applies(IPNMLSelectionRO sel)
        {
            return !sel.IsEmpty && !sel.WeaklyConnectedClosure.Except(sel).IsEmpty;
        }

        public override void Apply(IPNMLSelection sel)
        {
            IPNMLSelection ctr = sel.Contour;
            while (!ctr.IsEmpty)
            {
                sel.AddRange(ctr);
                ctr = sel.Contour;
            }
        }
    }
}
