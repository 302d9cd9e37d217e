/*
 * Locates workflow boundary places and measures backward distances. The start and end finders
 * return the first place in selection order that has no incoming or no outgoing arcs, or null if
 * there is none. CompDistEnd walks breadth-first from a node against arc direction and returns,
 * for each node, the number of arcs from it to that node.
 */
using System.Collections.Generic;
using PNML;
using System.Collections;

namespace PNMLClassChecks
{
    public sealed class WorkflowComputing
    {
        public static PNMLPlace CalculateEndPlace(IPNMLSelectionRO sel)
        {
            foreach (PNMLPlace p in sel.Places)
            {
                if (p.PostDerefSet.IsEmpty)
                    return p;
            }
            return null;
        }
        public static PNMLPlace CalculateStartPlace(IPNMLSelectionRO sel)
        {
            foreach (PNMLPlace p in sel.Places)
                if (p.PreDerefSet.IsEmpty)
                    return p;
            return null;
        }

        /// <summary>
        /// Colors are 0 unseen, 1 queued and 2 finished, and unreached nodes keep distance -1.
        /// Because missing map entries read as 0, predecessors outside sel are still visited and
        /// given distances. For example, with p -&gt; t -&gt; f, t gets 1 and p gets 2.
        /// </summary>
        public static PNMLIntegerMapping CompDistEnd(IPNMLSelectionRO sel, PNMLNode f)
        {
            PNMLIntegerMapping distEndMap = new PNMLIntegerMapping();
            PNMLIntegerMapping colorMap = new PNMLIntegerMapping();
            Queue Q = new Queue();
            foreach (PNMLNode n in sel.Nodes)
            {
                colorMap[n] = 0;
                distEndMap[n] = -1;
            }
            colorMap[f] = 1;
            distEndMap[f] = 0;
            Q.Enqueue(f);
            while (Q.Count > 0)
            {
                PNMLNode n = (PNMLNode)Q.Dequeue();
                if (n is PNMLTransition)
                {
                    PNMLTransition trans = (PNMLTransition)n;
                    foreach (PNMLNode tmp in trans.PreDerefSet)
                    {
                        if (colorMap[tmp] == 0)
                        {
                            colorMap[tmp] = 1;
                            distEndMap[tmp] = distEndMap[n] + 1;
                            Q.Enqueue(tmp);
                        }
                    }
                }
                else
                {
                    // Every node that is not a transition is cast as a place or reference place
                    // here, so any other node type would throw.
                    PNMLRefOrPlace p = (PNMLRefOrPlace)n;
                    foreach (PNMLNode tmp in p.PreDerefSet)
                    {
                        if (colorMap[tmp] == 0)
                        {
                            colorMap[tmp] = 1;
                            distEndMap[tmp] = distEndMap[n] + 1;
                            Q.Enqueue(tmp);
                        }
                    }
                }
                colorMap[n] = 2;
            }
            return distEndMap;
        }
    }
}
