/*
 * Keeps transitions with more than one input or output arc, counted over the reference bags rather
 * than the dereferenced bags, and removes everything else from the selection.
 */
using System.Collections.Generic;
using PNMLModifiers;
using PNML;
using PNML.Collections;

namespace PNMLClassChecks
{
    public class StateMachineCheck : ReturningEmptySelection
    {
        public override void Apply(IPNMLSelection sel)
        {
            IPNMLSelection newSel = new PNMLSelection(sel.Net);
            foreach (PNMLTransition trans in sel.Transitions)
            {
                int preCtr; int postCtr;
                preCtr = trans.PreRefBag.TotalCount;
                postCtr = trans.PostRefBag.TotalCount;
                if (preCtr > 1 || postCtr > 1)
                    newSel.Add(trans);
            }
            sel.Clear();
            sel.AddRange(newSel);
        }
    }
}
