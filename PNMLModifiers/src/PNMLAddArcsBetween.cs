/*
 * Extends a selection with the arcs that link a selected node to a node outside it. Applies stops
 * at the first such arc; Apply adds each one found.
 */
using System;
using System.Linq;
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    public class PNMLAddArcsBetween : PNMLModifier
    {
        public override bool Applies(IPNMLSelectionRO sel)
        {
            // The nd != cand test skips the arc's end at nd itself, so a self-loop on a selected
            // node never counts.
            foreach (PNMLNode nd in sel.Nodes)
                foreach (PNMLArc arc in nd.ConnectingArcs)
                    foreach (PNMLNode cand in new PNMLNode[] { arc.sourceNode, arc.targetNode })
                        if (nd != cand && !sel.Contains(cand))
                            return true;

            return false;
        }

        public override void Apply(IPNMLSelection sel)
        {
            // Same scan as Applies, but every qualifying arc is added instead of returning early.
            foreach (PNMLNode nd in sel.Nodes)
                foreach (PNMLArc arc in nd.ConnectingArcs)
                    foreach (PNMLNode cand in new PNMLNode[] { arc.sourceNode, arc.targetNode })
                        if (nd != cand && !sel.Contains(cand))
                            sel.Add(arc);
        }
    }
}
