/*
 * Keeps only transitions flagged IsXor: Apply copies them into a new selection on the same net,
 * then clears the original and refills it, while Applies reports whether any exists.
 */
using System.Collections.Generic;
using PNMLModifiers;
using PNML;

namespace PNMLClassChecks
{
    public class ContainsXORs : PNMLModifier
    {
        public override void Apply(IPNMLSelection sel)
        {
            IPNMLSelection newSel = new PNMLSelection(sel.Net);

            foreach(PNMLTransition trans in sel.Transitions)
                if (trans.IsXor)
                    newSel.Add(trans);
            sel.Clear();
            sel.AddRange(newSel);
        }
        public override bool Applies(IPNMLSelectionRO sel)
        {
            foreach (PNMLTransition trans in sel.Transitions)
                if (trans.IsXor)
                    return true;
            return false;
        }
    }
}
