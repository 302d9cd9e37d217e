/*
 * Removes redundant support points from an arc. A point is dropped when the point after it lies
 * within the minimum distance, or when the point lies too close to the segment joining its two
 * neighbours. Applies and Apply share a single pass, and Applies runs it without modifying the
 * list.
 */
using PNML;
using PNML.Collections;
using System.Drawing;
using Drawing;

namespace PNMLModifiers {
    public class PNMLNormalizeSupportPoints : PNMLElementModifier {
        // strategy: remove support points that are too close to other support points
        // or a line drawn by two adjacent ones
        private readonly PNMLProvider<Size/*!*/> _minDistance =
            new PNMLProvider<Size/*!*/>(() => { return Size.Empty; });

        public PNMLNormalizeSupportPoints(PNMLProvider<Size/*!*/>/*_?*/ minDistance) {
            if (minDistance != null) {
                _minDistance = minDistance;
            }
        }

        public override bool Applies(PNMLElement/*?*/ elem) {
            if (elem == null) { return false; }
            if (!(elem is PNMLArc)) { return false; }
            var arc = (PNMLArc)elem;
            return normalizeSupportPoints(arc.SupportPoints, false);
        }

        public override void Apply(PNMLElement/*?*/ elem) {
            if (elem == null) { return; }
            if (!(elem is PNMLArc)) { return; }
            var arc = (PNMLArc)elem;
            normalizeSupportPoints(arc.SupportPoints, true);
        }

        /// <summary>
        /// With reallyDoIt false, the pass returns true at the first point it would drop and leaves
        /// supPoints untouched. With reallyDoIt true, it collects the kept points and replaces the
        /// list with them. Fewer than two points never count as reducible.
        /// </summary>
        private bool normalizeSupportPoints(Points supPoints, bool reallyDoIt) {
            if (supPoints.Count < 2) { return false; }

            bool result;
            var newPoints = new Points();
            var nr = 0;
            Point/*!*/ latest = Point.Empty;
            Point/*!*/ next2latest = Point.Empty;
            Size minDist = _minDistance();
            // The segment tolerance is MathByC.Avg of the minimum distance's width and height, so
            // a single radius stands in for the two axes.
            var avgRadius = MathByC.Avg(minDist.ToF().Width, minDist.ToF().Height);
            foreach (var next in supPoints) {
                // The first point only becomes latest. Each point is judged once its successor is
                // seen: latest is the candidate, and next2latest and next are its neighbours in
                // the original list, not in the kept list.
                if (nr != 0) {
                    if (next.AsNearAs(latest, minDist)) {
                        if (!reallyDoIt) { return true; }
                    } else if (nr == 1) {
                        newPoints.Add(latest);
                    } else {
                        if (MathByC.DistanceToLineSegment(
                                latest.ToF(), next2latest.ToF(), next.ToF()
                                ) < avgRadius) {
                            if (!reallyDoIt) { return true; }
                        } else {
                            newPoints.Add(latest);
                        }
                    }
                }
                nr++;
                next2latest = latest;
                latest = next;
            }
            newPoints.Add(supPoints[supPoints.Count]);

            result = newPoints.Count != supPoints.Count;
            if (reallyDoIt) {
                supPoints.Clear();
                supPoints.AddRange(newPoints);
            }
            return result;
        }
    }
}
