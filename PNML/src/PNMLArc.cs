using System.Drawing;
using PNML.Collections;

namespace PNML
{
    public abstract class PNMLArc : PNMLElement, IPNMLArc
    {
        public abstract string FullType { get; }
        public abstract PNMLNode sourceNode { get; }
        public abstract PNMLNode targetNode { get; }
        public abstract int NrTokensConsumed { get; }
        public abstract int NrTokensProduced { get;  }

        /// <summary>
        /// Always returns a new two-item list of source and target; changing it does not alter the
        /// arc.
        /// </summary>
        public override IPNMLsRO<PNMLElement> ConnectedElements {
            get {
                var result = new PNMLs<PNMLElement>();
                result.Add(sourceNode);
                result.Add(targetNode);
                return result;
            }
        }

        public override void Accept(IVisitEPNML visitor)
        {
            visitor.visitArc(this);
        }

        public virtual Points SupportPoints {
            get { return _supportPoints; }
        }

        /// <summary>
        /// An arc counts as positioned only when it has bend points; a straight arc follows its
        /// nodes.
        /// </summary>
        public override bool HasPosition { get { return SupportPoints.Count > 0; } }

        /// <summary>
        /// Whether the arc sources and targets and support points are the same.
        /// </summary>
        /// <param name="arc">The arc to which this one is compared.</param>
        /// <returns>True if it looks the same.</returns>
        public bool CoincidesWith(IPNMLArc arc)
        {
            // Arcs also coincide when one runs the other way, in which case the second arc's bend
            // points are compared in reverse order.
            bool reversed = false;
            if (sourceNode != arc.sourceNode) {
                if (sourceNode != arc.targetNode)
                    return false;
                reversed = true;
            }
            if (!reversed) {
                if (targetNode != arc.targetNode)
                    return false;
            } else {
                if (targetNode != arc.sourceNode)
                    return false; /* should not happen mathematically */
            }

            if (!reversed)
                return SupportPoints.HasSamePointsAs(arc.SupportPoints);

            return SupportPoints.HasSamePointsAs(arc.SupportPoints.Reversed());
        }

        private readonly Points _supportPoints = new Points();

        protected PNMLArc(IPNMLNet container)
            : base(container)
        {
        }

        protected PNMLArc(IPNMLNet container, string id)
            : base(container, id)
        {
        }

        /// <summary>
        /// Gets or sets the point where the arc line next to the source would appear under straight line assumption.
        /// </summary>
        /// <remarks>
        /// This will return the arc's second support point if any, else the arc target's node center.
        /// Assigning it moves that support point if any, else the arc target's node center.
        /// </remarks>
        public Point SourceAdjacentPoint {
            get {
                // The indexer here is used with 1 for the first point and Count for the last, so
                // support points appear to be indexed from 1.
                if (SupportPoints.Count > 0)
                    return SupportPoints[1];
                if (targetNode != null)
                    return targetNode.Center;
                return Point.Empty;
            }
            set {
                if (SupportPoints.Count > 0) {
                    SupportPoints[1] = value;
                    return;
                }
                // Without bend points, setting this moves the target node itself.
                if (targetNode != null)
                    targetNode.Center = value;
            }
        }

        /// <summary>
        /// Gets or sets the point where the arc line next to the target would appear under straight line assumption.
        /// </summary>
        /// <remarks>
        /// This will return the arc's last support point if any, else the arc source node's center.
        /// Assigning it moves that support point if any, else the arc source node's center.
        /// </remarks>
        public Point TargetAdjacentPoint {
            get {
                if (SupportPoints.Count > 0)
                    return SupportPoints[SupportPoints.Count];
                if (sourceNode != null)
                    return sourceNode.Center;
                return Point.Empty;
            }
            set {
                if (SupportPoints.Count > 0) {
                    SupportPoints[SupportPoints.Count] = value;
                    return;
                }
                // Without bend points, setting this moves the source node itself.
                if (sourceNode != null)
                    sourceNode.Center = value;
            }
        }

        public override Point Center
        {
            get {
                // A straight arc is centred midway between its nodes' centres; with bend points it
                // is their average, e.g. (0,0) and (10,20) give (5,10).
                if (SupportPoints.Count == 0)
                    return new Point(
                        System.Convert.ToInt32((sourceNode.cX + targetNode.cX) / 2),
                        System.Convert.ToInt32((sourceNode.cY + targetNode.cY) / 2)
                        );

                double x = 0, y = 0;
                float ww = SupportPoints.Count;
                foreach (Point p in SupportPoints)
                {
                    // Each coordinate is divided before summing, keeping the running total on the
                    // same scale as the points.
                    x = x + p.X / ww;
                    y = y + p.Y / ww;
                }
                return new Point(System.Convert.ToInt32(x), System.Convert.ToInt32(y));
            }
            set {
                // Setting the centre shifts all bend points by the same amount, keeping the arc's
                // shape; a straight arc has none to move.
                Point oldCoordinates = Center;
                SupportPoints.Offset(value.X - oldCoordinates.X, value.Y - oldCoordinates.Y);
            }
        }
    } // end of PNMLArc abstract class
}
