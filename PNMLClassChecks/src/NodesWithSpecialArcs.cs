/*
 * Selects nodes whose HasOnlyFlowArcs is false: Applies stops at the first such node, and Apply
 * gathers every one into a new selection, then clears the given selection and refills it with
 * them.
 */
using System.Collections.Generic;
using PNMLModifiers;
using PNML;

namespace PNMLClassChecks
{
    public class NodesWithSpecialArcs : PNMLModifier
    {
        public override void Apply(IPNMLSelection sel)
        {
            IPNMLSelection selNew = new PNMLSelection(sel.Net);
            foreach (PNMLNode n in sel.Nodes)
                if (!n.HasOnlyFlowArcs)
                    selNew.Add(n);
            sel.Clear();
            sel.AddRange(selNew);
        }
        public override bool Applies(IPNMLSelectionRO sel)
        {
            foreach (PNMLNode n in sel.Nodes)
                if (!n.HasOnlyFlowArcs)
                    return true;
            return false;
        }
    }
}
