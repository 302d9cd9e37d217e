/*
 * Spaces nodes evenly along one axis so that every gap between neighbouring groups becomes the
 * average gap. Nodes are sorted by centre, and nodes sharing a centre form one group spanning from
 * their smallest start to their largest end. The first and last groups stay fixed and the inner
 * groups are shifted. Applies runs the same walk without moving anything and reports whether any
 * node would move.
 */
using System;
using System.Collections;
using System.Drawing;
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    public class PNMLDistribute : PNMLHVAdjustment
    {
        private static PNMLSorter<PNMLNode> _nodesByCx;
        private static PNMLSorter<PNMLNode> _nodesByCy;

        public PNMLDistribute(bool vertically) : base(vertically)
        {
            _nodesByCx = new PNMLSorter<PNMLNode>(cX);
            _nodesByCy = new PNMLSorter<PNMLNode>(cY);
        }

        private static int nodeStart(PNMLNode node, bool vertically)
        {
            return vertically ? node.Top : node.Left;
        }

        private static int nodeEnd(PNMLNode node, bool vertically)
        {
            return vertically ? node.Bottom : node.Right;
        }

        private static int cX(PNMLNode n1, PNMLNode n2)
        {
            return n1.cX.CompareTo(n2.cX);
        }
        
        private static int cY(PNMLNode n1, PNMLNode n2)
        {
            return n1.cY.CompareTo(n2.cY);
        }

        public override bool Applies(IPNMLSelectionRO sel)
        {
            return _distribute(sel, false);
        }

        public override void Apply(IPNMLSelection sel)
        {
            _distribute(sel, true);
        }

        private bool _distribute(IPNMLSelectionRO sel, bool reallyDoIt)
        {
            bool someMoveMade;
            IPNMLsCountableRO<PNMLNode> byPosition;
            int idxPrev;
            if (vertically) byPosition = _nodesByCy.Sorted(sel.Nodes);
            else byPosition = _nodesByCx.Sorted(sel.Nodes);

            // Fewer than three nodes leave no inner node to move.
            if (byPosition.Count < 3) return false;

            var posPrev = int.MinValue;
            var idxFirst = int.MinValue;
            var idxRunningF = int.MaxValue;
            var idxRunningL = int.MinValue;
            var gaps = new ArrayList();

            // Each new group records the gap between the previous group's start and the end of the
            // group before it, so after the loop one gap per adjacent pair is stored except the
            // last.
            foreach (PNMLNode node in byPosition)
            {
                idxPrev = nodeCenter(node, vertically);
                if (idxPrev == idxFirst)
                {
                    idxRunningF = Math.Min(nodeStart(node, vertically), idxRunningF);
                    idxRunningL = Math.Max(nodeEnd(node, vertically), idxRunningL);
                }
                else
                {
                    if (posPrev != int.MinValue) gaps.Add(idxRunningF - posPrev);
                    posPrev = idxRunningL;
                    idxFirst = idxPrev;
                    idxRunningF = nodeStart(node, vertically);
                    idxRunningL = nodeEnd(node, vertically);
                }
            }

            // Fewer than three distinct centres give no gap here, so there is nothing to even out.
            if (gaps.Count < 1) return false;
            // Adds the final gap, between the last group's start and the previous group's end.
            gaps.Add(idxRunningF - posPrev);

            double avgGap = 0;
            foreach (int gap in gaps)
                avgGap += gap;
            avgGap /= gaps.Count;

            int curIdx;
            double d;
            int newIdx;
            int prevIdx = -1;
            idxFirst = int.MinValue;
            someMoveMade = false;
            int startNodeIdx = 0;
            // Second pass: prevIdx counts groups from zero and startNodeIdx holds the sum of the
            // original gaps before the current group.
            foreach (PNMLNode node in byPosition)
            {
                curIdx = nodeCenter(node, vertically);
                
                if (curIdx != idxFirst)
                {
                    prevIdx++;
                    idxFirst = curIdx;
                                           
                    if (prevIdx == 0) startNodeIdx = 0;
                    else startNodeIdx += (int)gaps[prevIdx - 1];
                }

                if (prevIdx != 0)
                {
                    // The last group is never moved: its target, the gap count times the average,
                    // equals the total of all gaps, apart from rounding.
                    if (prevIdx == gaps.Count) break; // from foreach loop
                    
                    // Each group is shifted by the target sum minus its original gap sum. With
                    // gaps 10 and 30 the average is 20, so the middle group moves by 20 minus 10,
                    // that is 10, and both gaps become 20.
                    d = avgGap*prevIdx;
                    newIdx = Convert.ToInt32(d);
                    if (newIdx != startNodeIdx)
                    {
                        // During Applies, the first node that would move ends the check with true.
                        if (!reallyDoIt) return true;
                        
                        if (vertically) node.Offset(new Point(0, newIdx - startNodeIdx));
                        else node.Offset(new Point(newIdx - startNodeIdx, 0));
                        someMoveMade = true;
                    }
                }
            }

            return someMoveMade;
        }
    }
}
