/*
 * Arc between a process and a hatch whose direction follows FullType: inflow runs from hatch to
 * process, and any other type runs from process to hatch. Support points are stored in the base
 * list. Each read of SupportPoints reverses them in place if the direction has flipped since the
 * last recorded read, so the points stay ordered from source to target.
 */
using PNML.Collections;

namespace PNML
{
    public abstract class PNMLProcessHatchArc : PNMLArc
    {
        private readonly PNMLProcess _processNode;
        private readonly PNMLHatch _hatchNode;
        private bool _fullTypeWasInflowSet = false;
        private bool _fullTypeWasInflow;

        protected PNMLProcessHatchArc(PNMLProcess processNode, PNMLHatch hatchNode)
            : this(processNode, hatchNode, "")
        {
        }

        /// <summary>
        /// Registers the arc in the process node's container, so the process must not be null.
        /// </summary>
        protected PNMLProcessHatchArc(PNMLProcess processNode, PNMLHatch hatchNode, string id)
            : base(processNode.Container, id)
        {
            _processNode = processNode;
            _hatchNode = hatchNode;
        }

        public PNMLProcess processNode { get { return _processNode; } }
        public PNMLHatch hatchNode { get { return _hatchNode; } }

        public override PNMLNode sourceNode {
            get {
                if (FullType != "inflow")
                    return processNode;
                return hatchNode;
            }
        }

        public override PNMLNode targetNode {
            get {
                if (FullType == "inflow")
                    return processNode;
                return hatchNode;
            }
        }

        public override Points SupportPoints
        {
            get {
                reverseArcSupportPointsIfRequired();
                return base.SupportPoints;
            }
        }

        private void reverseArcSupportPointsIfRequired()
        {
            Points sp = base.SupportPoints;
            if (sp.Count > 1) {
                // The first read with two or more points only records the current direction and
                // reverses nothing. Fewer than two points need no reordering and leave the record
                // unset.
                if (!_fullTypeWasInflowSet) {
                    _fullTypeWasInflowSet = true;
                    _fullTypeWasInflow = (FullType == "inflow");
                    return;
                }
                // Example: the record says inflow and FullType is now outflow, so the XOR is true,
                // the points reverse, and the record flips to match.
                if (_fullTypeWasInflow ^ (FullType == "inflow")) {
                    Points pp = sp.Reversed();
                    sp.Clear();
                    sp.AddRange(pp);
                    _fullTypeWasInflow = !_fullTypeWasInflow;
                }
            }
        }
    }
}
