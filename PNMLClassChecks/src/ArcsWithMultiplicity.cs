/*
 * Finds arcs whose produced-token count is above one or whose consumed-token count is above zero;
 * Applies stops at the first such arc, and Apply rebuilds the selection to hold only those arcs
 * and drops everything else, so both tests must stay identical.
 */
using System.Collections.Generic;
using PNMLModifiers;
using PNML;

namespace PNMLClassChecks
{
    public class ArcsWithMultiplicity : PNMLModifier
    {
        public override bool Applies(IPNMLSelectionRO sel)
        {
            foreach(PNMLArc arc in sel.Arcs)
                if (arc.NrTokensProduced > 1 || arc.NrTokensConsumed > 0)
                    return true;
            return false;
        }
        public override void Apply(IPNMLSelection sel)
        {
            IPNMLSelection newSel = new PNMLSelection(sel.Net);
            foreach (PNMLArc arc in sel.Arcs)
                if (arc.NrTokensProduced > 1 || arc.NrTokensConsumed > 0)
                    newSel.Add(arc);
            sel.Clear();
            sel.AddRange(newSel);
        }
    }
}
