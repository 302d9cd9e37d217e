/*
 * Holds the shared drawing and geometry logic for visitors that paint a PNML net onto a
 * GdiPlusCanvas. visitSelection clears the per-pass caches, lets each node and then each arc of
 * the selection accept the visitor, and finally draws names in a second loop. Whether an element
 * is drawn or hit-tested depends on the IsVisible family, which reads the global Features switches
 * for places, transitions and arc kinds. Arcs run between cached attachment points;
 * pointsToConnect combines these with the support points into the polyline used for drawing, hit
 * tests, overlap tests and label placement. The plain constructor keeps the default colours and
 * labels, while the one taking a selection colour restyles the shared canvas and turns labels off.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;

using PNML;
using PNML.Collections;

using Drawing;

using PNMLUtilities;
namespace PNMLImaging {
        /// <summary>
        /// Subclasses supply the remaining visit methods. The protected virtual hooks (IsVisible,
        /// NodeHitTest, NodeShape, NodeSize, AttachmentOrientation, AttachmentPoint, DrawNodeName)
        /// change visibility, shapes and attachment for every caller in this class at once.
        /// </summary>
        public abstract class visitEPNMLAndDraw : visitEPNML {
                protected const float CurveTension = 0.3f;
                /// <summary>
                /// Distance in pixels by which pointsToConnect places the extra curve point beyond
                /// each attachment point, moving away from the node centre.
                /// </summary>
                protected const int CurvePointDistance = 3;
                /// <summary>
                /// Pixel tolerance used in several ways: the largest distance from a segment or
                /// support point that still counts as a hit, and the pen width used to widen
                /// outlines and arc paths, which gives about half of it on each side of the line.
                /// </summary>
                protected const int HitTolerance = 10;
                protected const int BlockCornerRadius = 15;
                /// <summary>
                /// Only the selection-colour constructor sets this to false. DrawName then draws no
                /// names, but visitBlock still calls DrawNodeName directly.
                /// </summary>
                readonly bool _displayTextLabels = true;
                protected bool DisplayTextLabels { get { return _displayTextLabels; } }
                /// <summary>
                /// Radius in pixels of the dots drawn on support points. It is also added to
                /// HitTolerance in HitSupportPoint. The selection-colour constructor raises it from
                /// 1 to 5.
                /// </summary>
                protected int ArcSupportPointRadius = 1;
                /// <summary>
                /// Comments get a transparent frame by default. The selection-colour constructor
                /// replaces all three styles with the canvas default.
                /// </summary>
                protected ConnectorStyle CommentStyle = new ConnectorStyle(Color.Transparent);
                protected ConnectorStyle BlockStyle = new ConnectorStyle(Color.DarkSlateGray, 3);
                protected ConnectorStyle ArcNotConnectedStyle = new ConnectorStyle(Color.Red);
                readonly GdiPlusCanvas _g;
                protected visitEPNMLAndDraw(GdiPlusCanvas g) {
                        _g = g;
                }

                /// <summary>
                /// The checks run in order, so the first match wins. A case-sensitive place is
                /// yellow even when it is also a store, and a store is beige even when it is
                /// reached through a reference place.
                /// </summary>
                protected static Color fillToUse(PNMLRefOrPlace elem) {
                        if (elem.MyPlace.IsCaseSensitive) return Color.Yellow;
                        else if (elem.MyPlace.IsStore) return Color.FromArgb(237, 232, 203);
                        else if (elem is PNMLReferencePlace) return Color.FromArgb(204, 191, 142);
                        return Color.White;
                }
                /// <summary>
                /// The XOR-and-mixed-case test must come before the plain XOR test, otherwise a
                /// mixed-case XOR would get the orange colour. Emitters and collectors are yellow
                /// unless they are mixed-case XORs.
                /// </summary>
                protected static Color fillToUse(PNMLTransition elem) {
                        if (elem.IsXor && elem.IsMixedCase) return Color.Salmon;
                        else if (elem.IsEmitter || elem.IsCollector) return Color.Yellow;
                        else if (elem.IsXor) return Color.FromArgb(246, 125, 0);
                        return Color.FromArgb(153, 204, 0);
                }
                protected static Color fillToUse(PNMLPage elem) {
                        return Color.FromArgb(103, 170, 203);
                }
                protected static Color fillToUse(PNMLPort elem) {
                        return Color.FromArgb(103, 170, 203);
                }
                /// <summary>
                /// Overloads are chosen from the static type, so this overload checks the runtime
                /// type and forwards transitions to the transition colours. Every other process is
                /// treated as a page.
                /// </summary>
                protected static Color fillToUse(PNMLProcess elem) {
                        if (elem is PNMLTransition) return fillToUse((PNMLTransition) elem);
                        return fillToUse((PNMLPage) elem);
                }
                protected static Color fillToUse(PNMLComment elem) {
                        return Color.Transparent;
                }
                protected static Color fillToUse(PNMLBlock elem) {
                        return Color.Transparent;
                }
                /// <summary>
                /// Comments and blocks use their own styles. Any other node uses the canvas default
                /// style, which the selection-colour constructor recolours.
                /// </summary>
                internal ConnectorStyle StyleToUse(PNMLNode elem) {
                        if (elem is PNMLComment) {
                                return CommentStyle;
                        } else if (elem is PNMLBlock) {
                                return BlockStyle;
                        }
                        return Canvas.DefaultConnectorStyle;
                }
                /// <summary>
                /// Starts from the shared canvas default. It switches to the red not-connected
                /// style when a page hatch arc has at least one reference pin with no connecting
                /// arcs, references included.
                /// </summary>
                internal ConnectorStyle StyleToUse(PNMLArc arc) {
                        ConnectorStyle rc = Canvas.DefaultConnectorStyle;
                        if (arc is PNMLPageHatchArc) {
                                PNMLPageHatchArc hatchArc = (PNMLPageHatchArc) arc;
                                foreach (PNMLReferencePlace referencePin in hatchArc.Pins) {
                                        if (referencePin.ConnectingArcsInclRefs.IsEmpty) {
                                                rc = ArcNotConnectedStyle;
                                                break;
                                        }
                                }
                        }
                        // The style is cloned before the line style is changed. Without the clone,
                        // the shared default or red style would become dashed for every later arc.
                        if (arc.FullType.Equals("reset") && Features.DrawResetArcsDashed.Value) {
                                rc = rc.Clone();
                                rc.LineStyle = LineStyleType.Dashed;
                        }
                        return rc;
                }
                /// <summary>
                /// A null place is invisible. Stores follow DrawStores. A place with an empty
                /// preset or postset is a begin or end channel. One producer and one consumer makes
                /// a capacity channel or a one-to-one channel. Anything else is a join or split
                /// channel, and each case reads its own Features switch.
                /// </summary>
                static bool _isVisible(PNMLPlace elem) {
                        if (elem == null) return false;
                        if (elem.IsStore) return Features.DrawStores.Value;
                        IPNMLsRO<PNMLTransition> preset = elem.Preset;
                        if (preset.IsEmpty) {
                                return Features.DrawBeginAndEndChannels.Value;
                        }
                        IPNMLsRO<PNMLTransition> postset = elem.Postset;
                        if (postset.IsEmpty) {
                                return Features.DrawBeginAndEndChannels.Value;
                        }
                        // For example, a place fed by one transition and read by one transition,
                        // with no CapacityFor, is shown only while DrawOneToOneChannels is on.
                        if (preset.IsSingleton && postset.IsSingleton) {
                                if (elem.CapacityFor != null)
                                        return Features.DrawCapacityChannels.Value;
                                else
                                        return Features.DrawOneToOneChannels.Value;
                        }
                        return Features.DrawJoinAndSplitChannels.Value;
                }
                /// <summary>
                /// References and places share the visibility of the place they stand for.
                /// </summary>
                static bool _isVisible(PNMLRefOrPlace elem) {
                        return _isVisible(elem.MyPlace);
                }
                /// <summary>
                /// Casts to the more specific type so that the place or process overload runs.
                /// Other nodes, such as comments and blocks, are always visible.
                /// </summary>
                static bool _isVisible(PNMLNode elem) {
                        if (elem is PNMLRefOrPlace) {
                                return _isVisible((PNMLRefOrPlace) elem);
                        }
                        else if (elem is PNMLProcess) {
                                return _isVisible((PNMLProcess) elem);
                        }
                        return true;
                }
                /// <summary>
                /// With DrawBiflows off, a directed channel arc hides the part of the flow that is
                /// both consumed and produced. For example, 3 consumed and 1 produced shows 2
                /// consumed here and 0 produced in nrProducedShown.
                /// </summary>
                static int nrConsumedShown(PNMLArc arc) {
                        int shownCount = arc.NrTokensConsumed;
                        if (arc is PNMLTransPlaceArc) {
                                if (!Features.DrawBiflows.Value) {
                                        if (PNMLTransPlaceArc.IsDirectedChannelType(arc.FullType)) {
                                                shownCount -= Math.Min(arc.NrTokensConsumed, arc.NrTokensProduced);
                                        }
                                }
                        }
                        return shownCount;
                }

                /// <summary>
                /// Mirrors nrConsumedShown: the same shared minimum is subtracted from the produced
                /// count under the same conditions.
                /// </summary>
                static int nrProducedShown(PNMLArc arc) {
                        int shownCount = arc.NrTokensProduced;
                        if (arc is PNMLTransPlaceArc) {
                                if (!Features.DrawBiflows.Value) {
                                        if (PNMLTransPlaceArc.IsDirectedChannelType(arc.FullType)) {
                                                shownCount -= Math.Min(arc.NrTokensConsumed, arc.NrTokensProduced);
                                        }
                                }
                        }
                        return shownCount;
                }
                /// <summary>
                /// An arc is hidden when its kind is switched off in Features, or when it is a
                /// biflow whose shown counts are both zero. It is also hidden when either end node
                /// is invisible, so hiding a place hides all of its arcs.
                /// </summary>
                static bool _isVisible(PNMLArc elem) {
                        switch (elem.FullType) {
                        case "reset":
                                if (!Features.DrawResetterArcs.Value) return false;
                                break;
                        case "inhibitor":
                                if (!Features.DrawInhibitorArcs.Value) return false;
                                break;
                        case "biflow":
                                // For example, 2 consumed and 2 produced with DrawBiflows off
                                // gives 0 and 0 when the subtraction applies, so the arc
                                // disappears.
                                if ((nrProducedShown(elem) == 0) &&
                                    (nrConsumedShown(elem) == 0)) {
                                        return false;
                                }
                                break;
                        }
                        // Checked after the type switch, so a hidden end node hides even an arc
                        // whose kind is enabled.
                        if (!_isVisible(elem.sourceNode)) {
                                return false;
                        }
                        if (!_isVisible(elem.targetNode)) {
                                return false;
                        }
                        return true;
                }
                /// <summary>
                /// Only a process with exactly one input arc and one output arc, virtual arcs
                /// included, depends on DrawOneToOneTransitions. Any other count is always shown.
                /// </summary>
                static bool _isVisible(PNMLProcess elem) {
                        if (!elem.InputArcsWithVirtual.IsSingleton) return true;
                        if (!elem.OutputArcsWithVirtual.IsSingleton) return true;
                        return Features.DrawOneToOneTransitions.Value;
                }
                /// <summary>
                /// Elements that are neither arcs nor nodes are never visible, so VisibleElements
                /// never returns them.
                /// </summary>
                protected virtual bool IsVisible(PNMLElement elem) {
                        if (elem is PNMLArc) return _isVisible((PNMLArc) elem);
                        if (elem is PNMLNode) return _isVisible((PNMLNode) elem);
                        return false;
                }
                /// <summary>
                /// Dispatches on the runtime type. Any other element type never counts as hit.
                /// </summary>
                protected bool HitTest(PNMLElement elem, Point pt) {
                        if (elem is PNMLNode) return NodeHitTest((PNMLNode) elem, pt);
                        if (elem is PNMLArc) return ArcHitTest((PNMLArc) elem, pt);
                        return false;
                }
                /// <summary>
                /// Builds the node outline as a GraphicsPath. A point hits a hollow node only near
                /// its outline, and hits any other node anywhere inside it.
                /// </summary>
                protected virtual bool NodeHitTest(PNMLNode node, Point pt) {
                        GraphicsPath gp = new GraphicsPath();
                        Matrix gpTransform = new Matrix();
                        if( (node is PNMLTransition)  && ((PNMLTransition) node).IsXor ) {
                                // XOR transitions become a diamond. A rectangle whose sides are
                                // the node size divided by √2 is placed with its corner at the
                                // node's top centre, then rotated 45° around that corner. For a
                                // 40×40 node at (0,0) this gives roughly the vertices (20,0),
                                // (40,20), (20,40) and (0,20).
                                gpTransform.RotateAt(45, new PointF(Convert.ToInt32(node.Center.X), node.Top), MatrixOrder.Append);
                                gp.AddRectangle(new Rectangle(Convert.ToInt32(node.Center.X),
                                        node.Top,
                                        Convert.ToInt32(node.Width / Math.Sqrt(2)),
                                        Convert.ToInt32(node.Height / Math.Sqrt(2))
                                ));
                        } else {
                                gp.AddRectangle(new Rectangle(node.Left, node.Top, node.Width, node.Height));
                        }
                        gp.Transform(gpTransform);
                        // Hollow nodes are hit only within the band covered by a HitTolerance-wide
                        // pen along the outline, so clicks in their interior reach the elements
                        // beneath.
                        if ((node is IPNMLHollow)) {
                                Pen wideBlackPen = new Pen(Color.Black, HitTolerance);
                                bool rc = gp.IsOutlineVisible(pt, wideBlackPen);
                                wideBlackPen.Dispose();
                                return rc;
                        }
                        return gp.IsVisible(pt);
                }
                /// <summary>
                /// An arc is hit when some segment of its point list lies within HitTolerance of
                /// the point.
                /// </summary>
                protected bool ArcHitTest(PNMLArc arc, Point pt) {
                        return HitSegment(arc, pt) > -1;
                }
                /// <summary>
                /// The arc counts as contained only when every support point and both computed
                /// attachment points lie inside the rectangle. Attachment points are recomputed
                /// here from the adjacent points rather than read from the cache.
                /// </summary>
                bool arcIsContainedBy(PNMLArc arc, Rectangle rect) {
                        foreach (Point pt in arc.SupportPoints) {
                                if (!rect.Contains(pt))
                                        return false;
                        }
                        Point p = attachmentPoint(arc.sourceNode, AttachmentOrientation(arc.sourceNode, arc.SourceAdjacentPoint));
                        if (!rect.Contains(p))
                                return false;
                        p = attachmentPoint(arc.targetNode, AttachmentOrientation(arc.targetNode, arc.TargetAdjacentPoint));
                        if (!rect.Contains(p))
                                return false;
                        return true;
                }
                /// <summary>
                /// Builds the same path shape as HitSegment, bent when splines are enabled. It
                /// widens the path with the hit pen and tests whether that region touches any part
                /// of the rectangle.
                /// </summary>
                bool arcOverlaps(PNMLArc arc, Rectangle rect) {
                        PointF[] pts = pointsToConnect(arc, Features.DrawArcsAsSplines.Value);
                        // When the first and last points coincide, the start is moved one pixel in
                        // X so that the path does not begin and end on the same point.
                        if (pts[0].Equals(pts[pts.Length - 1]))
                                pts[0].X += 1;
                        GraphicsPath arcPath = new GraphicsPath();
                        if (Features.DrawArcsAsSplines.Value)
                                addPathWithBends(arcPath, pts);
                        else
                                arcPath.AddLines(pts);
                        // The pen width sets the hit band, so an arc overlaps a rectangle that
                        // comes within about half of HitTolerance of its line.
                        Pen hitPen = new Pen(Color.Black, HitTolerance);
                        arcPath.Widen(hitPen);

                        Region hitRegion = new System.Drawing.Region(arcPath);
                        return hitRegion.IsVisible(rect);
                }
                /// <summary>
                /// Returns the index of the nearest segment whose distance to the point is at most
                /// HitTolerance, or -1 if there is none. Indices count segments of
                /// pointsToConnect's array, so with the spline flag on, segment 0 is the short stub
                /// leaving the source attachment point.
                /// </summary>
                protected int HitSegment(PNMLArc arc, Point pt) {
                        PointF[] points = pointsToConnect(arc, Features.DrawArcsAsSplines.Value);
                        double minDist = Double.PositiveInfinity;
                        int nearestHitSegment = -1;
                        // Checks the segment between points i and i+1 for each i. Only a strictly
                        // smaller distance replaces the current best, so on a tie the earlier
                        // segment wins.
                        for (int i = 0; i <= points.Length - 2; i++) {
                                float dist = MathByC.DistanceToIfOnLineSegment(MathByC.ToF(pt), points[i], points[i + 1]);
                                if (dist <= HitTolerance) {
                                        if (dist < minDist) {
                                                nearestHitSegment = i;
                                                minDist = dist;
                                        }
                                }
                        }
                        return nearestHitSegment;
                }
                /// <summary>
                /// Rectangle counterpart of HitTest, used both for rubber-band selection and for
                /// label placement in DrawNodeName.
                /// </summary>
                protected bool Overlaps(PNMLElement elem, Rectangle rect) {
                        if (elem is PNMLNode) return nodeOverlaps((PNMLNode) elem, rect);
                        if (elem is PNMLArc) return arcOverlaps((PNMLArc) elem, rect);
                        return false;
                }
                /// <summary>
                /// Stricter than Overlaps: the whole element must lie within the rectangle.
                /// </summary>
                protected bool IsContainedBy(PNMLElement elem, Rectangle rect) {
                        if (elem is PNMLNode) return nodeIsContainedBy((PNMLNode) elem, rect);
                        if (elem is PNMLArc) return arcIsContainedBy((PNMLArc) elem, rect);
                        return false;
                }
                /// <summary>
                /// Rounded bounding box of the same outline NodeHitTest builds. For a square XOR
                /// diamond this is close to the node's own rectangle.
                /// </summary>
                static Rectangle gpRectangle(PNMLNode node) {
                        GraphicsPath gp = new GraphicsPath();
                        Matrix gpTransform = new Matrix();
                        if( (node is PNMLTransition)  && ((PNMLTransition) node).IsXor ) {
                                gpTransform.RotateAt(45, new PointF(Convert.ToInt32(node.Center.X), node.Top), MatrixOrder.Append);
                                gp.AddRectangle(new Rectangle(Convert.ToInt32(node.Center.X),
                                        node.Top,
                                        Convert.ToInt32(node.Width / Math.Sqrt(2)),
                                        Convert.ToInt32(node.Height / Math.Sqrt(2))
                                ));
                        } else {
                                gp.AddRectangle(new Rectangle(node.Left, node.Top, node.Width, node.Height));
                        }
                        gp.Transform(gpTransform);
                        return Rectangle.Round(gp.GetBounds());
                }
                /// <summary>
                /// True only when the node's whole bounding box lies inside the rectangle.
                /// </summary>
                static bool nodeIsContainedBy(PNMLNode node, Rectangle rect) {
                        return rect.Contains(gpRectangle(node));
                }
                /// <summary>
                /// A hollow node overlaps only when the rectangle touches its bounds without lying
                /// wholly inside them. A rectangle drawn inside a hollow block therefore does not
                /// pick the block.
                /// </summary>
                static bool nodeOverlaps(PNMLNode node, Rectangle rect) {
                        if (node is IPNMLHollow) {
                                Rectangle bigger = gpRectangle(node);
                                if (bigger.IntersectsWith(rect)) {
                                        Rectangle smaller = gpRectangle(node);
                                        return (!smaller.Contains(rect));
                                }
                                return false;

                        }
                        return (gpRectangle(node).IntersectsWith(rect));
                }

                /// <summary>
                /// Returns the 1-based index of the support point nearest to the point, within
                /// ArcSupportPointRadius plus HitTolerance (11 pixels by default, 15 with the
                /// selection constructor). It returns 0 when no support point is close enough.
                /// </summary>
                protected int HitSupportPoint(PNMLArc arc, Point pt) {
                        int radius = ArcSupportPointRadius + HitTolerance;
                        PointF p = MathByC.ToF(pt);
                        int nearestHit_index = 0;
                        float nearestHit_Dist = Single.PositiveInfinity;
                        // SupportPoints is indexed from 1 to Count here, as it is in
                        // pointsToConnect.
                        for (int i = 1; i <= arc.SupportPoints.Count; i++) {
                                Point ptSP = arc.SupportPoints[i];
                                float dist = MathByC.DistanceBetween(p, MathByC.ToF(ptSP));
                                if (dist <= radius) {
                                        if (dist < nearestHit_Dist) {
                                                nearestHit_index = i;
                                                nearestHit_Dist = dist;
                                        }
                                }
                        }
                        return nearestHit_index;
                }
                /// <summary>
                /// Collects visible elements hit by the point, taking the selection's nodes and
                /// then its arcs first. The rest of the net follows in the same order, so selected
                /// elements always come first in the result.
                /// </summary>
                public IPNMLEnumerable<PNMLElement> VisibleElements(IPNMLSelectionRO sel, Point pt) {
                        PNMLs<PNMLElement> rc = new PNMLs<PNMLElement>();
                        foreach (PNMLElement elem in sel.NodesThenArcsWithVirtual) {
                                if (IsVisible(elem)) {
                                        if (HitTest(elem, pt)) {
                                                rc.Add(elem);
                                        }
                                }
                        }
                        // Everything in the net that is not in the selection. The two loops
                        // together test each element of the net once.
                        IPNMLSelectionRO notInThis = sel.Net.ContentAsSelection.Except(sel);
                        foreach (PNMLElement elem in notInThis.NodesThenArcsWithVirtual) {
                                if (IsVisible(elem)) {
                                        if (HitTest(elem, pt)) {
                                                rc.Add(elem);
                                        }
                                }
                        }
                        return rc;
                }
                /// <summary>
                /// Same two-stage order as the point version, but uses Overlaps, so elements that
                /// only partly touch the rectangle are included.
                /// </summary>
                public IPNMLEnumerable<PNMLElement> VisibleElements(IPNMLSelectionRO sel, Rectangle rect) {
                        PNMLs<PNMLElement> rc = new PNMLs<PNMLElement>();
                        foreach (PNMLElement elem in sel.NodesThenArcsWithVirtual) {
                                if (IsVisible(elem)) {
                                        if (Overlaps(elem, rect)) {
                                                rc.Add(elem);
                                        }
                                }
                        }
                        IPNMLSelectionRO notInThis = sel.Net.ContentAsSelection.Except(sel);
                        foreach (PNMLElement elem in notInThis.NodesThenArcsWithVirtual) {
                                if (IsVisible(elem)) {
                                        if (Overlaps(elem, rect)) {
                                                rc.Add(elem);
                                        }
                                }
                        }
                        return rc;
                }
                /// <summary>
                /// Returns -1 for an invisible arc, the same value HitSegment returns for a miss,
                /// so callers cannot tell the two apart.
                /// </summary>
                public int VisibleSegment(PNMLArc arc, Point pt) {
                        if (IsVisible(arc)) {
                                return HitSegment(arc, pt);
                        }
                        return -1;
                }
                /// <summary>
                /// Returns -1 for an invisible arc. HitSupportPoint itself returns 0 for a miss on
                /// a visible arc.
                /// </summary>
                public int VisibleSupportPoint(PNMLArc arc, Point pt) {
                        if (IsVisible(arc)) {
                                return HitSupportPoint(arc, pt);
                        }
                        return -1;
                }
                protected GdiPlusCanvas Canvas { get { return _g; } }
                /// <summary>
                /// Field initializers run first; this constructor then replaces their values. It
                /// changes the default line colour, line width and fill colour on the canvas it is
                /// given, so the change reaches every user of that canvas.
                /// </summary>
                protected visitEPNMLAndDraw(GdiPlusCanvas g, Color selectionColor) {
                        _g = g;
                        g.DefaultLineColor = selectionColor;
                        g.DefaultLineWidth = 3;
                        g.DefaultFillColor = selectionColor;
                        // All three special styles become the canvas default, so comments, blocks
                        // and unconnected hatch arcs are drawn in the selection colour, width 3.
                        CommentStyle = g.DefaultConnectorStyle;
                        BlockStyle = g.DefaultConnectorStyle;
                        ArcNotConnectedStyle = g.DefaultConnectorStyle;
                        ArcSupportPointRadius = 5;
                        _displayTextLabels = false;
                }
                /// <summary>
                /// Drawing a whole net is the same as drawing a selection that holds all of its
                /// content.
                /// </summary>
                public override void visitNet(IPNMLNet currentNet) {
                        visitSelection(currentNet.ContentAsSelection);
                }
                /// <summary>
                /// MeasureTrailingSpaces makes measured widths include trailing spaces, so a
                /// description ending in spaces gets a frame wide enough for them.
                /// </summary>
                readonly System.Drawing.StringFormat _visitComment_sf = new System.Drawing.StringFormat(System.Drawing.StringFormatFlags.MeasureTrailingSpaces);


                /// <summary>
                /// Cache of each arc's source end point for the current pass.
                /// rememberAttachmentPoints fills it, and visitSelection empties it.
                /// </summary>
                readonly IDictionary<PNMLArc, Point> _sourceAttachmentPoint = new Dictionary<PNMLArc, Point>();
                /// <summary>
                /// Falls back to the node centre when the node is hidden or no point has been
                /// cached yet, and returns Point.Empty when the arc has no source node. Arcs to
                /// hidden nodes therefore end at the centre.
                /// </summary>
                protected Point SourceAttachmentPoint(PNMLArc arc) {
                        PNMLNode node = arc.sourceNode;
                        if (node == null) return Point.Empty;
                        if (!IsVisible(node)) return node.Center;
                        if (!_sourceAttachmentPoint.ContainsKey(arc)) {
                                return node.Center;
                        }
                        return _sourceAttachmentPoint[arc];
                }
                /// <summary>
                /// Overwrites any earlier value, so the latest computation wins.
                /// </summary>
                protected void SetSourceAttachmentPoint(PNMLArc arc, Point pt) {
                        _sourceAttachmentPoint[arc] = pt;
                }

                readonly IDictionary<PNMLArc, Point> _targetAttachmentPoint = new Dictionary<PNMLArc, Point>();
                /// <summary>
                /// Same fallbacks as SourceAttachmentPoint, applied to the target end.
                /// </summary>
                protected Point TargetAttachmentPoint(PNMLArc arc) {
                        PNMLNode node = arc.targetNode;
                        if (node == null) return Point.Empty;
                        if (!IsVisible(node)) return node.Center;
                        if (!_targetAttachmentPoint.ContainsKey(arc)) {
                                return node.Center;
                        }
                        return _targetAttachmentPoint[arc];
                }
                protected void SetTargetAttachmentPoint(PNMLArc arc, Point pt) {
                        _targetAttachmentPoint[arc] = pt;
                }

                /// <summary>
                /// Used as a set of nodes whose arcs already have attachment points in this pass.
                /// The stored value is never read.
                /// </summary>
                readonly Hashtable _nodesWithAttachmentPointsCalculated = new Hashtable();
                /// <summary>
                /// Clears all caches first so that moved nodes get fresh attachment points. Nodes
                /// are visited before arcs so that arcs are painted on top of node shapes.
                /// </summary>
                public void visitSelection(IPNMLSelection sel) {
                        _sourceAttachmentPoint.Clear();
                        _targetAttachmentPoint.Clear();
                        _nodesWithAttachmentPointsCalculated.Clear();
                        foreach (PNMLElement elem in sel.NodesThenArcsWithVirtual) {
                                elem.Accept(this);
                        }
                        // Names are drawn in a second loop so they end up on top of every shape
                        // and line. Label placement can then use attachment points cached during
                        // the arc visits.
                        foreach (PNMLElement elem in sel.NodesThenArcsWithVirtual) {
                                DrawName(elem);
                        }
                }
                /// <summary>
                /// Roles produce no drawing.
                /// </summary>
                public override void visitRole(PNMLRole role) {
                }
                /// <summary>
                /// Fills and outlines the comment bounds, then draws the description in a frame
                /// sized to the measured text. The default CommentStyle is transparent, so normally
                /// no outline is visible.
                /// </summary>
                public override void visitComment(PNMLComment comment) {
                        ConnectorStyle cs = StyleToUse(comment);
                        Color RGBFill = fillToUse(comment);
                        Canvas.DrawFilledRectangle(RGBFill, comment.Bounds);
                        Canvas.DrawRectangle(cs, comment.Bounds);
                        Drawing.RectangleByC FrameInner = new RectangleByC(comment.Bounds);
                        SizeF d = Canvas.MeasureString(comment.Description, RegularFont, Int32.MaxValue, _visitComment_sf);
                        // The radius is half the measured size, rounded up. For example, text
                        // measuring 81×15 gives a radius of 41×8.
                        FrameInner.Radius = Size.Ceiling(new SizeF((d.Width / 2), (d.Height / 2)));
                        Canvas.DrawName(comment.Description, new RectangleF(FrameInner.Left, FrameInner.Top, FrameInner.Dimension.Width, FrameInner.Dimension.Height), RegularFont);
                }
                /// <summary>
                /// Draws a rounded rectangle with a 15-pixel corner radius. The default fill is
                /// transparent and the default outline is dark slate gray, 3 wide.
                /// </summary>
                public override void visitBlock(PNMLBlock Block) {
                        Rectangle frame = Block.Bounds;
                        Canvas.DrawFilledRoundRect(fillToUse(Block), frame, BlockCornerRadius);
                        Canvas.DrawRoundRect(StyleToUse(Block), frame, BlockCornerRadius);
                        // The name is drawn right away rather than only in visitSelection's name
                        // loop. DrawNodeName does not check DisplayTextLabels.
                        DrawNodeName(Block);
                }


                /// <summary>
                /// Builds the point list for an arc: the source attachment point, the support
                /// points in order, and the target attachment point. With twoExtra it also adds one
                /// point just outside each attachment point, so the array length is the support
                /// count plus 2, or plus 4.
                /// </summary>
                PointF[] pointsToConnect(PNMLArc arc, bool twoExtra) {
                        int nrExtra = 2;
                        if (twoExtra)
                                nrExtra += 2;
                        PointF[] rc = new PointF[arc.SupportPoints.Count + nrExtra];
                        rc[0] = MathByC.ToF(SourceAttachmentPoint(arc));
                        if (twoExtra) {
                                PointF sourcePoint = rc[0];
                                // The extra point lies CurvePointDistance pixels further along the
                                // line from the node centre through the attachment point. For a
                                // centre at (0,0) and an attachment point at (10,0), it is (13,0).
                                // When the attachment point is the centre itself, the point is
                                // simply repeated.
                                PointF sourceShift = new PointF(sourcePoint.X - arc.sourceNode.cX, sourcePoint.Y - arc.sourceNode.cY);
                                double shiftLength =
                                        Math.Sqrt(Math.Pow(sourceShift.X, 2) + Math.Pow(sourceShift.Y, 2));
                                if (shiftLength == 0.0)
                                        rc[1] = sourcePoint;
                                else
                                        rc[1] = new PointF(sourcePoint.X + (Convert.ToSingle(CurvePointDistance * sourceShift.X / shiftLength)),
                                                sourcePoint.Y + (Convert.ToSingle(CurvePointDistance * sourceShift.Y / shiftLength)));
                        }
                        if (twoExtra) {
                                // With twoExtra, support point i goes to slot i+1 because slot 1
                                // holds the extra source point.
                                for (int i = 1; i <= rc.Length - 4; i++) {
                                        rc[i + 1] = MathByC.ToF(arc.SupportPoints[i]);
                                }
                        }
                        else {
                                // Without the extras, support point i goes directly to slot i,
                                // between the two attachment points.
                                for (int i = 1; i <= rc.Length - 2; i++) {
                                        rc[i] = MathByC.ToF(arc.SupportPoints[i]);
                                }
                        }
                        // Set after the support points so that the last slot always holds the
                        // target attachment point.
                        rc[rc.Length - 1] = MathByC.ToF(TargetAttachmentPoint(arc));
                        if (twoExtra) {
                                PointF targetPoint = rc[rc.Length - 1];
                                PointF targetShift = new PointF(targetPoint.X - arc.targetNode.cX, targetPoint.Y - arc.targetNode.cY);
                                double shiftLength =
                                        Math.Sqrt(Math.Pow(targetShift.X, 2) + Math.Pow(targetShift.Y, 2));
                                if (shiftLength == 0.0)
                                        rc[rc.Length - 2] = targetPoint;
                                else
                                        rc[rc.Length - 2] = new PointF(targetPoint.X + (Convert.ToSingle(CurvePointDistance * targetShift.X / shiftLength)),
                                                targetPoint.Y + (Convert.ToSingle(CurvePointDistance * targetShift.Y / shiftLength)));
                        }
                        // Each point is adjusted against the previous point after that point's own
                        // adjustment. rc[0] never moves, but every later point, the target
                        // attachment point included, can shift by up to 2 pixels.
                        for (int i = 1; i <= rc.Length - 1; i++) {
                                // make lines straight
                                PointF ptThis = rc[i];
                                PointF ptPrev = rc[i - 1];
                                PointF delta = new PointF(ptThis.X - ptPrev.X, ptThis.Y - ptPrev.Y);
                                float diff = Math.Abs(delta.X) - Math.Abs(delta.Y);
                                if ((diff == -2) || (diff == -1)) {
                                        ptThis.Y -= (Math.Sign(delta.X) * Math.Sign(delta.Y)) * diff;
                                } else if ((diff == 2) || (diff == 1)) {
                                        ptThis.X -= (Math.Sign(delta.X) * Math.Sign(delta.Y)) * diff;
                                }
                                // A coordinate within 2 pixels of the previous point's is snapped
                                // to it. For example, (0,0) followed by (50,2) becomes (50,0),
                                // which gives an exactly horizontal segment.
                                if (Math.Abs(ptThis.X - ptPrev.X) <= 2)
                                        ptThis.X = ptPrev.X;
                                if (Math.Abs(ptThis.Y - ptPrev.Y) <= 2)
                                        ptThis.Y = ptPrev.Y;

                                rc[i] = ptThis;
                        }
                        return rc;
                }
                /// <summary>
                /// Always returns a 20 by 20 rectangle centred on h2. h2 is derived from the corner
                /// pThis and the lengths of its two legs.
                /// </summary>
                static RectangleF circleRectF(PointF pPrev, PointF pThis, PointF pNext) {
                        float lenPrev = MathByC.LengthF(MathByC.MinF(pPrev, pThis));
                        float lenNext = MathByC.LengthF(MathByC.MinF(pNext, pThis));
                        PointF pFrom = MathByC.PlusF(pThis, MathByC.TimesF(
                                                                   Convert.ToSingle(lenPrev / lenNext),
                                                                   MathByC.MinF(pNext, pThis)));
                        PointF pH = MathByC.Avg(pPrev, pFrom);
                        float lenPH = MathByC.LengthF(MathByC.MinF(pPrev, pH));
                        float zoom = (lenPrev / lenPH) * 10;
                        float lenH = MathByC.LengthF(MathByC.MinF(pH, pThis));
                        PointF h2 = MathByC.PlusF(pThis, MathByC.TimesF(
                                                                 zoom / lenH,
                                                                 MathByC.MinF(pH, pThis)));
                        return new RectangleF(h2.X - 10, h2.Y - 10, 20, 20);
                }
                /// <summary>
                /// Distance used in addRoundedBend to size the cut taken off each corner.
                /// </summary>
                const int bendRadius = 10;
                /// <summary>
                /// Replaces the corner at pThis with a straight cut. pD and pE lie on the incoming
                /// and outgoing legs, at a distance of bendRadius divided by the tangent of the
                /// angle between the legs. The method adds lines from presentEnd through pD to pE,
                /// and returns pE so the next bend or the final line continues from there.
                /// </summary>
                static PointF addRoundedBend(PointF pPrev, PointF pThis, PointF pNext, GraphicsPath path, PointF presentEnd) {
                        PointF HC = MathByC.MinF(pPrev, pThis);
                        float angleHC = MathByC.AngleF(HC);
                        PointF TC = MathByC.MinF(pNext, pThis);
                        float angleTC = MathByC.AngleF(TC);
                        float angleHT = angleTC - angleHC;
                        // A negative tangent gives a negative distance, which places pD and pE on
                        // the extensions of the legs beyond the corner instead of on the legs
                        // themselves.
                        float lengthToD = Convert.ToSingle(bendRadius / Math.Tan(angleHT));
                        PointF pD = MathByC.PlusF(pThis, MathByC.TimesF(
                                                                 lengthToD / MathByC.LengthF(HC),
                                                                 HC));
                        PointF pE = MathByC.PlusF(pThis, MathByC.TimesF(
                                                                 lengthToD / MathByC.LengthF(TC),
                                                                 TC));
                        path.AddLines(new PointF[] { presentEnd, pD, pE });
                        return pE;
                }
                /// <summary>
                /// Walks each interior point and cuts the corner only where the three points are
                /// not collinear. Collinear points are skipped, and the line continues from the
                /// last end. An empty array adds nothing; with two points, only the closing line is
                /// added.
                /// </summary>
                static void addPathWithBends(GraphicsPath gp, PointF[] pts) {
                        if (pts.Length == 0) return;
                        PointF presentEnd = pts[0];
                        for (int i = 1; i <= pts.Length - 2; i++) {
                                PointF pPrev = pts[i - 1];
                                PointF pThis = pts[i];
                                PointF pNext = pts[i + 1];
                                if (!MathByC.AreCollinear(pPrev, pThis, pNext)) {
                                        presentEnd = addRoundedBend(pPrev, pThis, pNext, gp, presentEnd);
                                }
                        }
                        // The closing line always ends exactly at the last point, which is the
                        // target attachment point.
                        gp.AddLine(presentEnd, pts[pts.Length - 1]);
                }

                /// <summary>
                /// Clones the arc style before setting caps, so the shared styles keep no caps.
                /// Caps are set only at ends whose node is visible, because an end at a hidden node
                /// falls back to that node's centre.
                /// </summary>
                ConnectorStyle cappedStyle(PNMLArc arc) {
                        ConnectorStyle rc = StyleToUse(arc).Clone();
                        // At the source end, inhibitor arcs get a circle. Biflows get an arrow
                        // only when some consumption is still shown after nrConsumedShown.
                        if (IsVisible(arc.sourceNode)) {
                                switch (arc.FullType) {
                                case "inhibitor":
                                        rc.BeginCap = ConnectorCapType.CircleCap;
                                        break;
                                case "biflow":
                                        if (nrConsumedShown(arc) > 0)
                                                rc.BeginCap = ConnectorCapType.ArrowCap;
                                        break;
                                }
                        }
                        // At the target end, reset arcs get an arrow-and-circle unless they are
                        // drawn dashed, in which case they get no cap. Inflow and outflow get an
                        // arrow, and biflows get an arrow only when some production is still
                        // shown.
                        if (IsVisible(arc.targetNode)) {
                                switch (arc.FullType) {
                                case "reset":
                                        if (!Features.DrawResetArcsDashed.Value) {
                                                rc.EndCap = ConnectorCapType.ArrowCircleCap;
                                        } else {
                                                rc.EndCap = ConnectorCapType.NoCap;
                                        }
                                        break;
                                case "inflow":
                                        rc.EndCap = ConnectorCapType.ArrowCap;
                                        break;
                                case "outflow":
                                        rc.EndCap = ConnectorCapType.ArrowCap;
                                        break;
                                case "biflow":
                                        if (nrProducedShown(arc) > 0)
                                                rc.EndCap = ConnectorCapType.ArrowCap;
                                        break;
                                }
                        }
                        return rc;
                }
                /// <summary>
                /// Hidden arcs are skipped completely. Support point dots are drawn before the
                /// line, so the line passes over them.
                /// </summary>
                public override void visitArc(PNMLArc arc) {
                        if (!IsVisible(arc)) {
                                return;
                        }
                        // Computes the attachment points of every arc at both end nodes, once per
                        // node per pass. The lookups in pointsToConnect then find cached points
                        // instead of node centres.
                        rememberAttachmentPoints(arc.sourceNode);
                        rememberAttachmentPoints(arc.targetNode);
                        int rad = ArcSupportPointRadius;
                        int dia = 2 * rad;
                        Color CurSPFillClr = Canvas.DefaultFillColor;
                        ConnectorStyle cs = cappedStyle(arc);
                        // Dots are centred on each support point, with a side of twice
                        // ArcSupportPointRadius, in the canvas default fill colour.
                        foreach (Point pt in arc.SupportPoints) {
                                Canvas.DrawFilledEllipse(CurSPFillClr, pt.X - rad, pt.Y - rad, dia, dia);
                        }
                        // Drawing always uses the plain polyline without the extra curve points,
                        // whether or not the spline flag is set.
                        Canvas.DrawLines(cs, pointsToConnect(arc, false));
                }
                /// <summary>
                /// Separate StringFormat with the same flag, used only for measuring arc labels.
                /// </summary>
                readonly System.Drawing.StringFormat _DrawArcName_sf = new System.Drawing.StringFormat(System.Drawing.StringFormatFlags.MeasureTrailingSpaces);
                /// <summary>
                /// Shared by all instances and used both to measure and to draw every label, so
                /// measured sizes match what is drawn.
                /// </summary>
                public static Font RegularFont = new Font("arial", 10, FontStyle.Regular);
                /// <summary>
                /// Draws nothing when labels are off or the element is hidden. Arcs and nodes each
                /// go to their own placement routine.
                /// </summary>
                protected void DrawName(PNMLElement elem) {
                        if (!DisplayTextLabels) return;
                        if (!IsVisible(elem)) return;
                        if (elem is PNMLArc) {
                                DrawArcName((PNMLArc) elem);
                        } else if (elem is PNMLNode) {
                                DrawNodeName((PNMLNode) elem);
                        }
                }
                /// <summary>
                /// Builds the label text and places it beside the middle of the arc's point list,
                /// rotated to the side indicated by the local arc direction.
                /// </summary>
                void DrawArcName(PNMLArc arc) {
                        string nameToDraw = Features.NameToDisplay(arc);
                        int nrOut = arc.NrTokensProduced;
                        int nrIn = arc.NrTokensConsumed;
                        // With DrawBiflows off, the shared part is removed from both counts, as in
                        // nrConsumedShown. For example, 3 produced and 1 consumed becomes 2 and 0.
                        if (!Features.DrawBiflows.Value) {
                                int nrCommon = Math.Min(nrOut, nrIn);
                                nrOut -= nrCommon;
                                nrIn -= nrCommon;
                        }
                        try {
                                // A count is added only when one side exceeds 1, and both are
                                // shown when the other is non-zero. For example, 3 produced and 0
                                // consumed gives "(3)", 1 produced and 2 consumed gives "(1,2)",
                                // and 1 and 1 adds nothing.
                                if (nrOut > 1) {
                                        if (nrIn > 0) {
                                                nameToDraw += Environment.NewLine + "(" + nrOut + "," + nrIn +
                                                              ")";
                                        } else
                                                nameToDraw += Environment.NewLine + "(" + nrOut + ")";
                                } else if (nrIn > 1) {
                                        if (nrOut > 0) {
                                                nameToDraw += Environment.NewLine + "(" + nrOut + "," + nrIn +
                                                              ")";
                                        } else
                                                nameToDraw += Environment.NewLine + "(" + nrIn + ")";
                                }
                                // Trimming newline characters removes the leading line break left
                                // when the display name is empty and only counts follow.
                                nameToDraw = nameToDraw.Trim(Environment.NewLine.ToCharArray());
                        } catch (Exception) {
                                // Fortify - do nothing
                        }
                        // Store-type arcs also show their type in parentheses on a new line, or on
                        // the first line when there is no other text.
                        if (PNMLTransPlaceArc.IsStoreType(arc.FullType)) {
                                if (nameToDraw != "") {
                                        nameToDraw += Environment.NewLine;
                                }
                                if (arc.FullType != "") {
                                        nameToDraw += "(" + arc.FullType + ")";
                                }
                        }
                        // Arcs with no text are not measured or drawn.
                        if (nameToDraw == "") return;
                        SizeF s = Canvas.MeasureString(nameToDraw, RegularFont, Int32.MaxValue, _DrawArcName_sf);
                        PointF[] ptsOnArc = pointsToConnect(arc, Features.DrawArcsAsSplines.Value);
                        // Integer division gives the middle index. For example, with 2 points
                        // middle is 1, and with 3 points middle is also 1.
                        int middle = Convert.ToInt32(ptsOnArc.Length / 2);
                        PointF pointOnArc;
                        double arcAngle;
                        // An even count means the middle falls between two points, so the label
                        // anchors at the midpoint of that segment and takes the segment's angle.
                        if (ptsOnArc.Length == middle * 2) {
                                pointOnArc = MathByC.Avg(ptsOnArc[middle - 1], ptsOnArc[middle]);
                                arcAngle = Math.Atan2(ptsOnArc[middle].Y - ptsOnArc[middle - 1].Y, ptsOnArc[middle].X - ptsOnArc[middle - 1].X);
                        } else {
                                pointOnArc = ptsOnArc[middle];
                                // For an odd count, the anchor is the middle point and the angle
                                // is the average of the angles of the incoming and outgoing
                                // segments.
                                double angle1 = Math.Atan2(ptsOnArc[middle].Y - ptsOnArc[middle - 1].Y, ptsOnArc[middle].X - ptsOnArc[middle - 1].X);
                                double angle2 = Math.Atan2(ptsOnArc[middle + 1].Y - ptsOnArc[middle].Y, ptsOnArc[middle + 1].X - ptsOnArc[middle].X);
                                arcAngle = angle2 / 2 + angle1 / 2;
                                // When the two angles are more than π apart, the plain average
                                // points the wrong way, so it is turned by π.
                                if (Math.Abs(angle2 - angle1) > Math.PI) {
                                        if (arcAngle > 0)
                                                arcAngle -= Math.PI;
                                        else
                                                arcAngle += Math.PI;
                                }
                                // fract is the turn between the two segments in units of π. For
                                // example, turning from π/2 to 0 gives -0.5 with floor -1, which
                                // flips the average π/4 to -3π/4. Turning from 0 to π/2 gives 0.5
                                // with floor 0, which keeps it.
                                double fract = (angle2 - angle1) / Math.PI;
                                double flr = Math.Floor(fract);
                                bool needsDegreesFlip;
                                if (flr == 0 || flr == -2)
                                        needsDegreesFlip = false;
                                else
                                        needsDegreesFlip = (fract != 1);
                                if (needsDegreesFlip) {
                                        if (arcAngle > 0)
                                                arcAngle -= Math.PI;
                                        else
                                                arcAngle += Math.PI;
                                }
                        }
                        // The label centre is pushed perpendicular to the arc by half the label
                        // size. For a horizontal arc with angle 0, rectAngle is 3π/2, so the frame
                        // sits directly above the line. For an arc pointing down with angle π/2,
                        // rectAngle is π, so the label sits to the right of the line.
                        double rectAngle = (Math.PI - arcAngle) + (Math.PI / 2);
                        PointF p = new PointF(pointOnArc.X - Convert.ToSingle(Math.Cos(rectAngle) * s.Width / 2), pointOnArc.Y + Convert.ToSingle(Math.Sin(rectAngle) * s.Height / 2));
                        RectangleF nameFrame = new RectangleF(p.X - (s.Width / 2), p.Y - (s.Height / 2), s.Width, s.Height);
                        Canvas.DrawName(nameToDraw, nameFrame, RegularFont);
                }

                /// <summary>
                /// Own StringFormat for node labels, also measuring trailing spaces.
                /// </summary>
                private readonly System.Drawing.StringFormat DrawNodeName_sf = new System.Drawing.StringFormat(System.Drawing.StringFormatFlags.MeasureTrailingSpaces);
                /// <summary>
                /// Tries four positions 3 pixels outside the node: below, above, left and right. It
                /// keeps the first one that overlaps the fewest visible connecting arcs, so below
                /// wins ties and is used when the node has no arcs.
                /// </summary>
                protected virtual void DrawNodeName(PNMLNode node) {
                        if (!IsVisible(node)) return;
                        string nameToDraw = Features.NameToDisplay(node);
                        if (nameToDraw == "") return;
                        // Text wider than three times the node width is wrapped, so the candidate
                        // rectangles grow taller rather than wider.
                        SizeF d = Canvas.MeasureString(nameToDraw, RegularFont, 3 * node.Width, DrawNodeName_sf);
                        int u = 3;
                        PointF pUpper = new PointF(node.cX - (d.Width / 2), node.Top - d.Height - u);
                        PointF pLower = new PointF(node.cX - (d.Width / 2), node.Bottom + u);
                        PointF pLeft = new PointF(node.Left - d.Width - u, node.cY - (d.Height / 2));
                        PointF pRight = new PointF(node.Right + u, node.cY - (d.Height / 2));
                        IPNMLsRO<PNMLArc> arcs = node.ConnectingArcsWithVirtual;
                        RectangleF rNm;
                        rNm = new RectangleF();
                        int minOverlap = Int32.MaxValue;
                        // The candidate rectangle uses the truncated measured size at the rounded
                        // position. The kept RectangleF uses the exact size.
                        foreach (PointF pt in new PointF[] { pLower, pUpper, pLeft, pRight }) {
                                int nrOverlap = 0;
                                Rectangle rect = new Rectangle(new Point(Convert.ToInt32(pt.X), Convert.ToInt32(pt.Y)), d.ToSize());
                                foreach (PNMLArc arc in arcs) {
                                        if (!IsVisible(arc))
                                                continue;
                                        if (Overlaps(arc, rect)) {
                                                nrOverlap++;
                                        }
                                }
                                // Only a strictly smaller count replaces the choice. For example,
                                // counts of 1, 0, 0 and 2 pick the position above.
                                if (nrOverlap < minOverlap) {
                                        minOverlap = nrOverlap;
                                        rNm = new RectangleF(pt, d);
                                }
                        }
                        Canvas.DrawName(nameToDraw, rNm, RegularFont);
                }
                /// <summary>
                /// Outline kinds that drive attachment geometry. NodeShape here never returns none.
                /// </summary>
                protected enum Shape {
                        none,
                        circle,
                        rectangle,
                        diamond
                }
                /// <summary>
                /// XOR transitions are diamonds and hatches are circles. Every other node is
                /// treated as a rectangle.
                /// </summary>
                protected virtual Shape NodeShape(PNMLNode node) {
                        if ((node is PNMLTransition) && (((PNMLTransition) node).IsXor)) {
                                return Shape.diamond;
                        } else if (node is PNMLHatch) {
                                return Shape.circle;
                        }
                        return Shape.rectangle;
                }
                /// <summary>
                /// Size used for attachment geometry. Subclasses can draw nodes at a size different
                /// from their stored Dimension.
                /// </summary>
                protected virtual Size NodeSize(PNMLNode node) {
                        return node.Dimension;
                }
                /// <summary>
                /// Rectangles use twelve sectors and diamonds and circles use eight.
                /// AttachmentPoint bypasses this for circles, though arcIsContainedBy still uses
                /// it.
                /// </summary>
                protected virtual string AttachmentOrientation(PNMLNode node, Point towards) {
                        Shape shp = NodeShape(node);
                        if (shp == Shape.rectangle)
                                return attachmentOrientationBy12(node, towards);
                        return attachmentOrientationBy8(node, towards);
                }

                /// <summary>
                /// Maps the direction from the node centre to the point onto eight compass names.
                /// Screen Y grows downward, so positive angles mean south. For example, a point
                /// straight below the centre gives angle π/2, 4 × 0.5 = 2, and "south".
                /// </summary>
                static string attachmentOrientationBy8(PNMLNode node, Point towards) {
                        double angle = Math.Atan2(towards.Y - node.Center.Y, towards.X - node.Center.X);
                        double detectFrom = angle / Math.PI;
                        // Convert.ToInt32 rounds halves to even. An angle of π/8 gives 0.5, which
                        // rounds to 0 and yields "east", while 3π/8 gives 1.5, which rounds to 2
                        // and yields "south". A horizontal point to the left gives π, so 4, and
                        // "west".
                        switch (Convert.ToInt32(4 * detectFrom)) {
                        case (0):
                                return "east";
                        case 1:
                                return "southEast";
                        case 2:
                                return "south";
                        case 3:
                                return "southWest";
                        case 4:
                        case -4:
                                return "west";
                        case -3:
                                return "northWest";
                        case -2:
                                return "north";
                        case -1:
                                return "northEast";
                        default:
                                return "east";
                        }
                }

                /// <summary>
                /// Twelve sectors with an offset of half a sector, so sides cover two codes each
                /// and diagonals cover one. A rectangle's edge midpoints are therefore chosen over
                /// its corners for most directions.
                /// </summary>
                static string attachmentOrientationBy12(PNMLNode node, Point towards) {
                        double angle = Math.Atan2(towards.Y - node.Center.Y, towards.X - node.Center.X);
                        double detectFrom = angle / Math.PI;
                        // For example, angle 0 gives 0.5, which rounds to 0, "east". π/2 gives
                        // 3.5, which rounds to 4, "south". -π/2 gives -2.5, which rounds to -2,
                        // "north". π gives 6.5, which rounds to 6, "west".
                        switch (Convert.ToInt32(6 * detectFrom + 0.5)) {
                        case (0):
                        case 1:
                                return "east";
                        case 2:
                                return "southEast";
                        case 3:
                        case 4:
                                return "south";
                        case 5:
                                return "southWest";
                        case -5:
                        case 6:
                                return "west";
                        case -4:
                                return "northWest";
                        case -3:
                        case -2:
                                return "north";
                        case -1:
                                return "northEast";
                        default:
                                return "east";
                        }
                }
                /// <summary>
                /// Runs at most once per node per pass. For each connecting arc it caches the end
                /// attached to this node, aimed at that end's adjacent point.
                /// </summary>
                protected void rememberAttachmentPoints(PNMLNode node) {
                        if (_nodesWithAttachmentPointsCalculated.Contains(node)) return;
                        _nodesWithAttachmentPointsCalculated.Add(node, 1);
                        foreach (PNMLArc arc in node.ConnectingArcsWithVirtual) {
                                // An arc whose source and target are both this node only gets its
                                // source point set here. Its target end then falls back to the
                                // node centre.
                                if (arc.sourceNode == node) {
                                        SetSourceAttachmentPoint(arc,
                                                                 AttachmentPoint(node,
                                                                                 arc.SourceAdjacentPoint));
                                } else {
                                        SetTargetAttachmentPoint(arc,
                                                                 AttachmentPoint(node,
                                                                                 arc.TargetAdjacentPoint));
                                }
                        }
                }
                /// <summary>
                /// Point on the ellipse inscribed in NodeSize, in the exact direction of the point.
                /// For a 20×20 node centred at (50,50) and a point at (100,50), the result is
                /// (60,50).
                /// </summary>
                Point attachmentPointOnCircle(PNMLNode node, Point towards) {
                        double angle = Math.Atan2(towards.Y - node.Center.Y, towards.X - node.Center.X);
                        return new Point(node.cX + Convert.ToInt32((Math.Cos(angle) * NodeSize(node).Width / 2)), node.cY + Convert.ToInt32((Math.Sin(angle) * NodeSize(node).Height / 2)));
                }
                /// <summary>
                /// Builds a rectangle of NodeSize around the node centre, using integer halves. For
                /// an odd width, the rectangle extends one pixel further right than left.
                /// </summary>
                Point attachmentPoint(PNMLNode node, string attachmentDirection) {
                        Size sz = NodeSize(node);
                        Size sHalf = new Size(Convert.ToInt32(sz.Width / 2), Convert.ToInt32(sz.Height / 2));
                        Rectangle rect = new Rectangle(node.cX - sHalf.Width, node.cY - sHalf.Height,
                                                       sz.Width, sz.Height);
                        return attachmentPointR(rect, NodeShape(node), attachmentDirection);
                }
                /// <summary>
                /// Circles attach in the exact direction of the point. Other shapes snap to one of
                /// the compass points of their outline.
                /// </summary>
                protected virtual Point AttachmentPoint(PNMLNode node, Point towards) {
                        Shape shp = NodeShape(node);
                        if (shp == Shape.circle) {
                                return attachmentPointOnCircle(node, towards);
                        }
                        return attachmentPoint(node, AttachmentOrientation(node, towards));
                }
                /// <summary>
                /// North, south, east and west are always edge midpoints. Diagonals use a
                /// shape-specific offset: for a rectangle the corner, for a diamond the midpoint of
                /// its slanted edge, and for a circle the point at 45° on it.
                /// </summary>
                static Point attachmentPointR(Rectangle rect, Shape shape, string attachmentDirection) {
                        Point pt;
                        pt = new Point();
                        int xHalf = Convert.ToInt32(rect.Width / 2);
                        int xExt = 0;
                        int xMid = rect.X + xHalf;
                        int yHalf = Convert.ToInt32(rect.Height / 2);
                        int yExt = 0;
                        int yMid = rect.Y + yHalf;
                        // For a 40×40 rectangle at (0,0), northEast gives (34,6) for a circle,
                        // using √2·40/4 rounded to 14, (30,10) for a diamond, and (40,0) for a
                        // rectangle.
                        if (shape == Shape.circle) {
                                xExt = Convert.ToInt32(Math.Sqrt(2) * rect.Width / 4);
                                yExt = Convert.ToInt32(Math.Sqrt(2) * rect.Height / 4);
                        } else if (shape == Shape.diamond) {
                                xExt = Convert.ToInt32(rect.Width / 4);
                                yExt = Convert.ToInt32(rect.Height / 4);
                        } else {
                                xExt = xHalf;
                                yExt = yHalf;
                        }
                        // A direction not listed leaves the point at (0,0).
                        switch (attachmentDirection) {
                        case "north":
                                pt.X = xMid;
                                pt.Y = yMid - yHalf;
                                break;
                        case "northEast":
                                pt.X = xMid + xExt;
                                pt.Y = yMid - yExt;
                                break;
                        case "east":
                                pt.X = xMid + xHalf;
                                pt.Y = yMid;
                                break;
                        case "southEast":
                                pt.X = xMid + xExt;
                                pt.Y = yMid + yExt;
                                break;
                        case "south":
                                pt.X = xMid;
                                pt.Y = yMid + yHalf;
                                break;
                        case "southWest":
                                pt.X = xMid - xExt;
                                pt.Y = yMid + yExt;
                                break;
                        case "west":
                                pt.X = xMid - xHalf;
                                pt.Y = yMid;
                                break;
                        case "northWest":
                                pt.X = xMid - xExt;
                                pt.Y = yMid - yExt;
                                break;
                        }
                        return pt;
                }
        }
}
