using System;
using System.Drawing;

using PNML;
using PNML.Collections;

namespace PNMLModifiers {
    /// <summary>
    /// One spring layout step: each selected node moves toward its ideal distance from other nodes
    /// in the net.
    /// </summary>
    public class PNMLSpringStep : PNMLModifier {
        // wouldn't have been so long if there was an
        // IPNMLElementRO.Center
        // have to migrate to that some day!

        // http://en.wikipedia.org/wiki/Spring_algorithm

        // not applicable really to SPNs

        private readonly float _idealDist;
        private readonly float _stepFactor;

        public PNMLSpringStep(float idealDist, float stepFactor) {
            _idealDist = idealDist;
            // Clamps the step factor to between float.Epsilon and 1 so a step never overshoots the
            // full correction.
            _stepFactor = Math.Max(float.Epsilon, Math.Min(stepFactor, 1));
        }

        public override bool Applies(IPNMLSelectionRO/*!*/ sel) {
            return springStep(sel, false);
        }

        public override void Apply(IPNMLSelection/*!*/ sel) {
            springStep(sel, true);
        }

        private bool springStep
                      (IPNMLSelectionRO/*!*/ sel, bool reallyDoIt) {
            bool result;

            // thsi makes it not as pure a but one can also take the pure Nodes() as input
            // which will mean only the net is going to be rearranged
            var nodes = sel.Nodes;
            var others = sel.Net.Nodes;

            result = false;
            foreach (var n1 in nodes) {
                double dX = 0, dY = 0;
                foreach (var n2 in others) {
                    // Distant nodes pull only when linked by an arc; nearer nodes always push.
                    if (n2 == n1) { continue; }
                    // sum the badness over all other nodes
                    var n2minusn1 = new PointF((float)(n2.cX - n1.cX), (float)(n2.cY - n1.cY));
                    var badness = Math.Sqrt(Math.Pow(n2minusn1.X, 2) + Math.Pow(n2minusn1.Y, 2));
                    if (badness == _idealDist) { continue; }
                    if (badness > _idealDist && !n1.AnArcExistsBetween(n2)) { continue; }
                    var abs_ideal_devitation = badness - _idealDist;
                    // Coincident nodes give no direction, so the raw difference (zero) is added
                    // and the deviation is skipped.
                    if (badness == 0) {
                        dX += n2minusn1.X;
                        dY += n2minusn1.Y;
                    } else {
                        // Moves along the unit direction by the deviation, e.g. a distance of 30
                        // with ideal 50 adds 20 units of push away.
                        dX += abs_ideal_devitation * (n2minusn1.X / badness);
                        dY += abs_ideal_devitation * (n2minusn1.Y / badness);
                    }
                }

                // Only the upper bound is capped; very large negative moves are left to Convert.
                var displace = new Point(
                    Convert.ToInt32(Math.Min(dX * _stepFactor, int.MaxValue)),
                    Convert.ToInt32(Math.Min(dY * _stepFactor, int.MaxValue))
                );

                // Moves under one pixel on both axes are ignored so the step can report no change
                // and repeated steps can stop.
                if (Math.Abs(displace.X) < 1 && Math.Abs(displace.Y) < 1) { continue; }

                // In test mode the first node that would move is enough to answer.
                if (!reallyDoIt) { return true; }

                result = true;

                n1.Offset(displace);
            }
            return result;
        }
    }
}
