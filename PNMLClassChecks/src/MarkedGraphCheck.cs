/*
 * Keeps places that have more than one incoming or more than one outgoing arc, counting every arc
 * in the dereferenced bags; other places and all non-place elements leave the selection.
 */
using System.Collections.Generic;
using PNMLModifiers;
using PNML;

namespace PNMLClassChecks
{
    public class MarkedGraphCheck : ReturningEmptySelection
    {
        public override void Apply(IPNMLSelection sel)
        {
            IPNMLSelection newSel = new PNMLSelection(sel.Net);
            foreach (PNMLPlace p in sel.Places)
            {
                int preCtr; int postCtr;
                preCtr = p.PreDerefBag.TotalCount;
                postCtr = p.PostDerefBag.TotalCount;
                if (preCtr > 1 || postCtr > 1)
                    newSel.Add(p);
            }
            sel.Clear();
            sel.AddRange(newSel);
        }
    }
}
