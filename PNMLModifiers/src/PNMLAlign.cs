using System;
using System.Drawing;

using PNML;
using PNML.Collections;

using PNMLModifiers.Collections;

namespace PNMLModifiers
{
    /// <summary>
    /// This modifier aligns all nodes in the selection to the average center.
    /// </summary>
    public class PNMLAlign : PNMLHVAdjustment
    {
        public PNMLAlign(bool vertically) : base(vertically) { }

        /// <summary>
        /// Checks whether the nodes in the selection are not aligned yet.
        /// </summary>
        /// <param name="sel">The selection modified.</param>
        public override bool Applies(IPNMLSelectionRO sel)
        {
            // Applies is true as soon as two nodes differ in the aligned center coordinate; none
            // or one node gives false.
            int nrOfNodes = 0, prevCenterCoord = 0;
            foreach (PNMLNode node in sel.Nodes)
            {
                nrOfNodes++;
                if (nrOfNodes == 1)
                    prevCenterCoord = nodeCenter(node, !vertically);
                else if (prevCenterCoord != nodeCenter(node, !vertically))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Aligns all nodes in the selection.
        /// </summary>
        /// <param name="sel">The selection modified.</param>
        public override void Apply(IPNMLSelection sel)
        {
            if (!Applies(sel))
                return;
            int counter = 0;
            double accumCoord = 0;
            IPNMLEnumerable<PNMLNode> nodes = sel.Nodes;
            foreach (PNMLNode node in nodes)
            {
                ++counter;
                int centerCoord = nodeCenter(node, !vertically);
                // This keeps a running mean without a large sum; for centers 10, 20 and 40 it goes
                // 10, 15, then 23.33, rounded to 23.
                accumCoord *= Convert.ToSingle(counter-1)/counter;
                accumCoord += Convert.ToSingle(centerCoord) / counter;
            }
            // This is only a guard, since Applies already requires at least two nodes.
            if (counter < 2)
                return;
            int normCoord = Convert.ToInt32(accumCoord);
            foreach (PNMLNode node in nodes)
                if (vertically)
                    node.Center = new Point(normCoord, node.cY);
                else
                    node.Center = new Point(node.cX, normCoord);
        }
    }
}
