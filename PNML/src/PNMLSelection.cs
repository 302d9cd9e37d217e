/*
 * Holds a set of elements from a single net and derives new sets from it: neighbours, pre- and
 * post-sets, closures, weakly connected components, type-filtered views, spatial filters and set
 * operations such as Only, Except and With. Most derived selections are fresh PNMLSelection
 * instances on the same Net, and this one is left untouched. Closure and WeaklyConnectedComponents
 * call Map, Contour, Only and Except repeatedly until nothing new appears. The geometry members
 * compute bounding boxes from node bounds and arc support points, and move or scale the members in
 * place. Delete and RemoveDeleted change membership.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Drawing;
using PNML.Collections;

namespace PNML
{
    public class PNMLSelection : PNMLSingleNetElements, IPNMLSelection
    {
        public PNMLSelection(IPNMLNet net)
            : base(net)
        {
        }

        /// <summary>
        /// Binds the selection to the element's container and makes the element its first member;
        /// elem must not be null, since its Container is read before anything else.
        /// </summary>
        public PNMLSelection(PNMLElement elem)
            : base(elem.Container)
        {
            Add(elem);
        }

        /// <summary>
        /// Elements connected to any member that are not members themselves, collected into a new
        /// selection, so this one is not changed.
        /// </summary>
        public IPNMLSelection Contour
        {
            get
            {
                PNMLSelection s = new PNMLSelection(Net);
                foreach (PNMLElement elem in this)
                {
                    foreach (PNMLElement e in elem.ConnectedElements)
                        if (!Contains(e))
                            s.Add(e);
                }

                return s;
            }
        }

        /// <summary>
        /// closure of nodes connected to graph, ignoring arc direction
        /// </summary>
        public IPNMLSelection WeaklyConnectedClosure
        {
            get
            {
                return Closure((PNMLElement elem) => elem.ConnectedElements);
            }
        }

        /// <summary>
        /// Grows a copy of this selection to a fixed point: each round maps every member through
        /// moreNodes and adds whatever is new, stopping when a round adds nothing. For a chain
        /// a–b–c with neighbours as moreNodes, starting from {a}, round one adds b, round two adds
        /// c and round three finds nothing new.
        /// </summary>
        public IPNMLSelection Closure(PNMLConverter<PNMLElement, IPNMLEnumerable<PNMLElement>> moreNodes)
        {
            IPNMLSelection s = Clone();
            IPNMLSelection more = s.Map(moreNodes).Except(s);

            for (; !more.IsEmpty; more = s.Map(moreNodes).Except(s))
                s.AddRange(more);

            return s;
        }


        /// <summary>
        /// Union of perElement's results over all members, as a new selection on the same Net; a
        /// member itself is included only if perElement returns it for some element.
        /// </summary>
        public IPNMLSelection Map(PNMLConverter<PNMLElement, IPNMLEnumerable<PNMLElement>> perElement)
        {
            IPNMLSelection s = new PNMLSelection(Net);
            foreach (PNMLElement elem in this)
                s.AddRange(perElement(elem));

            return s;
        }

        /// <summary>
        /// Union of the preset nodes of every node member; arcs and other non-nodes contribute
        /// nothing. An empty preset comes back from From&lt;PNMLNode&gt;.ToSelection as an empty
        /// selection on a new document, which adds nothing here.
        /// </summary>
        public IPNMLSelection PreSet
        {
            get
            {
                return Map(
                    delegate(PNMLElement elem)
                    {
                        return elem is PNMLNode ? From<PNMLNode>.ToSelection(((PNMLNode)elem).PresetNodes)
                                                : new PNMLSelection(Net);
                    }
                );
            }
        }


        /// <summary>
        /// Same as PreSet but built from each node's postset.
        /// </summary>
        public IPNMLSelection PostSet
        {
            get
            {
                return Map(
                    delegate(PNMLElement elem)
                    {
                        return elem is PNMLNode ? From<PNMLNode>.ToSelection(((PNMLNode)elem).PostsetNodes)
                                                : new PNMLSelection(Net);
                    }
                );
            }
        }

        /// <summary>
        /// determine the weakly connected components of this selection
        /// </summary>
        /// <returns>set of selections, each being a weakly connected component</returns>
        public IPNMLsRO<IPNMLSelection> WeaklyConnectedComponents
        {
            // Each unvisited member seeds a component, which grows by its contour restricted to
            // this selection until that contour holds no further members. Links through elements
            // outside this selection do not join components: with members A, B, C where A touches
            // B and C touches only an outside element D that touches B, the result is {A, B} and
            // {C}.
            get
            {
                PNMLs<IPNMLSelection> components = new PNMLs<IPNMLSelection>();

                IPNMLSelection visited = new PNMLSelection(Net);
                foreach (PNMLElement start in this)
                {
                    if (!visited.Contains(start))
                    {
                        visited.Add(start);
                        IPNMLSelection component = new PNMLSelection(start);

                        IPNMLSelection more = component.Contour.Only(this).Except(component);
                        for (; !more.IsEmpty; more = component.Contour.Only(this).Except(component))
                        {
                            // Marking grown elements as visited keeps them from seeding a second
                            // component later in the outer loop.
                            foreach (PNMLElement elem in more)
                            {
                                visited.Add(elem);
                                if (Contains(elem))
                                    component.Add(elem);
                            }
                        }

                        components.Add(component);
                    }
                }

                return components;
            }
        }

        /// <summary>
        /// Members that also appear in elems; an empty elems gives an empty result.
        /// </summary>
        public IPNMLSelection OnlyFrom<T>(IPNMLEnumerable<T> elems)
            where T : PNMLElement
        {
            return Only(From<T>.ToSelection(elems));
        }
        /// <summary>
        /// Lists member ids separated by commas, e.g. PNMLSelection {p1,t2}; the trailing comma is
        /// trimmed, and an empty selection gives PNMLSelection {}.
        /// </summary>
        public override string ToString()
        {
            string s = "PNMLSelection {";
            foreach (PNMLElement elem in this)
                s = s + elem.Id + ",";
            if (s.EndsWith(","))
                s = s.Substring(0, s.Length - 1);
            s = s + "}";
            return s;
        }

        /// <summary>
        /// Padding used by BoundingBoxMargined, equal to the default node size on each side.
        /// </summary>
        private static Size margin
        {
            get
            {
                return PNMLNode.DefaultSize;
            }
        }

        /// <summary>
        /// Member bounding box padded by margin; for an empty selection, a box at the origin as
        /// large as the padding alone, twice the default node size in each dimension.
        /// </summary>
        public Rectangle BoundingBoxMargined
        {
            get
            {
                return IsEmpty ? new Rectangle(Point.Empty, new Size(2 * margin.Width, 2 * margin.Height))
                               : membersBoundingBox(margin);
            }
        }

        /// <summary>
        /// Port members followed by page members, each group in enumeration order.
        /// </summary>
        public IPNMLsCountableRO<IPNMLSubnetContainer> PortsThenPages
        {
            get
            {
                PNMLs<IPNMLSubnetContainer> subnets = new PNMLs<IPNMLSubnetContainer>();
                foreach (PNMLPort elem in Ports)
                    subnets.Add(elem);
                foreach (PNMLPage elem in Pages)
                    subnets.Add(elem);
                return subnets;
            }
        }
        public IPNMLsCountableRO<PNMLNode> Nodes
        {
            get
            {
                PNMLs<PNMLNode> nodes = new PNMLs<PNMLNode>();
                foreach (PNMLElement elem in this)
                    if (elem is PNMLNode)
                        nodes.Add((PNMLNode)elem);

                return nodes;
            }
        }
        public IPNMLsCountableRO<PNMLTransition> Transitions
        {
            get
            {
                PNMLs<PNMLTransition> a = new PNMLs<PNMLTransition>();
                foreach (PNMLElement elem in this)
                    if (elem is PNMLTransition)
                        a.Add((PNMLTransition)elem);

                return a;
            }
        }
        public IPNMLsCountableRO<PNMLRefOrPlace> RefOrPlaces
        {
            get
            {
                PNMLs<PNMLRefOrPlace> rp = new PNMLs<PNMLRefOrPlace>();
                foreach (PNMLElement elem in this)
                    if (elem is PNMLRefOrPlace)
                        rp.Add((PNMLRefOrPlace)elem);

                return rp;
            }
        }
        public IPNMLsCountableRO<PNMLPlace> Places
        {
            get
            {
                PNMLs<PNMLPlace> p = new PNMLs<PNMLPlace>();
                foreach (PNMLElement elem in this)
                    if (elem is PNMLPlace)
                        p.Add((PNMLPlace)elem);

                return p;
            }
        }
        public IPNMLsCountableRO<PNMLPage> Pages
        {
            get
            {
                PNMLs<PNMLPage> p = new PNMLs<PNMLPage>();
                foreach (PNMLElement elem in this)
                    if (elem is PNMLPage)
                        p.Add((PNMLPage)elem);

                return p;
            }
        }
        public IPNMLsCountableRO<PNMLPort> Ports
        {
            get
            {
                PNMLs<PNMLPort> p = new PNMLs<PNMLPort>();
                foreach (PNMLElement elem in this)
                    if (elem is PNMLPort)
                        p.Add((PNMLPort)elem);

                return p;
            }
        }
        public IPNMLsCountableRO<PNMLBlock> Blocks
        {
            get
            {
                PNMLs<PNMLBlock> b = new PNMLs<PNMLBlock>();
                foreach (PNMLElement elem in this)
                    if (elem is PNMLBlock)
                        b.Add((PNMLBlock)elem);

                return b;
            }
        }
        /// <summary>
        /// without virtual arcs
        /// </summary>
        public IPNMLsCountableRO<PNMLTransPlaceArc> Arcs
        {
            get
            {
                PNMLs<PNMLTransPlaceArc> a = new PNMLs<PNMLTransPlaceArc>();
                foreach (PNMLElement elem in this)
                    if (elem is PNMLTransPlaceArc)
                        a.Add((PNMLTransPlaceArc)elem);

                return a;
            }
        }
        public IPNMLsCountableRO<PNMLArc> ArcsWithVirtual
        {
            get
            {
                PNMLs<PNMLArc> a = new PNMLs<PNMLArc>();
                foreach (PNMLElement elem in this)
                    if (elem is PNMLArc)
                        a.Add((PNMLArc)elem);

                return a;
            }
        }
        /// <summary>
        /// sorted, nodes before arcs including virtual ones
        /// </summary>
        public IPNMLsCountableRO<PNMLElement> NodesThenArcsWithVirtual
        {
            // Two passes keep the enumeration order within each group; members that are neither
            // nodes nor arcs are left out.
            get
            {
                PNMLs<PNMLElement> ordered = new PNMLs<PNMLElement>();
                foreach (PNMLElement elem in this)
                    if (elem is PNMLNode)
                        ordered.Add(elem);
                foreach (PNMLElement elem in this)
                    if (elem is PNMLArc)
                        ordered.Add(elem);

                return ordered;
            }
        }

        private Rectangle nodeEnclosingBox(Point pt, Rectangle within, Size margin)
        {
            Rectangle rect = within;
            foreach (PNMLNode node in Nodes)
            {
                Rectangle r = node.Bounds;
                r.Inflate(margin);

                if (r.Contains(pt))
                    return Rectangle.Empty;

                r.Intersect(rect);
                if (pt.X < r.Left)
                    rect.Width = r.Left - rect.Left;
                else if (pt.X > r.Right)
                    rect.Width = rect.Right - r.Right;
                if (pt.Y < r.Top)
                    rect.Width = r.Top - rect.Top;
                else if (pt.Y > r.Bottom)
                    rect.Width = rect.Bottom - r.Bottom;
            }
            return rect;

        }
        private Rectangle arcEnclosingBox(Point pt, Rectangle within, Size margin)
        {
            Rectangle rect = within;

            foreach (PNMLArc arc in ArcsWithVirtual)
            {
                foreach (Point p in arc.SupportPoints)
                {
                    Rectangle r = new Rectangle(p.X, p.Y, 0, 0);
                    r.Inflate(margin);

                    if (r.Contains(pt))
                        return Rectangle.Empty;

                    if (pt.X < r.Left)
                        rect.Width = r.Left - rect.Left;
                    else if (pt.X > r.Right)
                        rect.Width = rect.Right - r.Right;
                    if (pt.Y < r.Top)
                        rect.Width = r.Top - rect.Top;
                    else if (pt.Y > r.Bottom)
                        rect.Width = rect.Bottom - r.Bottom;
                }
            }
            return rect;

        }

        /// <summary>
        /// Union of every node's bounds inflated by margin on each side. Rectangle is a value type,
        /// so inflating r leaves the node's own bounds unchanged. With no nodes, the all-zero
        /// rectangle is returned, which membersBoundingBox treats as empty.
        /// </summary>
        private Rectangle nodeBoundingBox(Size margin)
        {
            Rectangle b = new Rectangle();
            bool nonEmpty = false;
            foreach (PNMLNode node in Nodes)
            {
                Rectangle r = node.Bounds;
                r.Inflate(margin);

                if (!nonEmpty)
                {
                    b = r;
                    nonEmpty = true;
                }
                else
                    b = Rectangle.Union(b, r);
            }
            return b;
        }
        /// <summary>
        /// Each support point becomes a zero-size rectangle grown by margin: point (50,40) with
        /// margin 10x10 gives (40,30,20,20). The union of these over all arcs is returned, or
        /// Rectangle.Empty when there are no support points.
        /// </summary>
        private Rectangle arcBoundingBox(Size margin)
        {
            Rectangle b = Rectangle.Empty;
            bool nonEmpty = false;
            foreach (PNMLArc arc in ArcsWithVirtual)
            {
                if (arc.SupportPoints.Count > 0)
                {
                    foreach (Point p in arc.SupportPoints)
                    {
                        Rectangle r = new Rectangle(p.X, p.Y, 0, 0);
                        r.Inflate(margin);

                        if (!nonEmpty)
                        {
                            b = r;
                            nonEmpty = true;
                        }
                        else
                            b = Rectangle.Union(b, r);
                    }
                }
            }
            return b;
        }

        /// <summary>
        /// Tight box around nodes and arc support points, with no padding.
        /// </summary>
        public Rectangle BoundingBox
        {
            get
            {
                return membersBoundingBox(Size.Empty);
            }
        }

        /// <summary>
        /// An empty part is returned around rather than passed to Rectangle.Union, which would
        /// stretch the box to the origin: a node box (100,100,20,20) joined with an empty arc box
        /// would become (0,0,120,120).
        /// </summary>
        private Rectangle membersBoundingBox(Size margin)
        {
            Rectangle nb = nodeBoundingBox(margin);
            Rectangle ab = arcBoundingBox(margin);
            if (nb.IsEmpty)
                return ab;
            else
                if (ab.IsEmpty)
                return nb;
            else
                return Rectangle.Union(nb, ab);
        }

        #region IPNMLSelection Members

        public IPNMLNet Net
        {
            get { return Container; }
        }

        /// <summary>
        /// False when the bounding box is empty, e.g. for a selection without nodes or arc support
        /// points.
        /// </summary>
        public bool IsResizable
        {
            get
            {
                return !BoundingBox.IsEmpty;
            }
        }
        /// <summary>
        /// Maps members into another net by id, looked up in that net's document; members with no
        /// element of the same id there are dropped.
        /// </summary>
        public IPNMLSelection CloneTo(IPNMLNet net)
        {
            IPNMLSelection s = new PNMLSelection(net);
            foreach (PNMLElement elem in this)
            {
                PNMLElement e = net.Document.NetElementByID(elem.Id);

                if (e != null)
                    s.Add(e);
            }

            return s;
        }
        /// <summary>
        /// New selection on the same Net holding the same element objects as this one.
        /// </summary>
        public IPNMLSelection Clone()
        {
            IPNMLSelection s = new PNMLSelection(Net);
            s.AddRange(this);

            return s;
        }
        /// <summary>
        /// Members contained in sel, kept in this selection's order.
        /// </summary>
        public IPNMLSelection Only(IPNMLsRO<PNMLElement> sel)
        {
            IPNMLSelection s = new PNMLSelection(Net);
            foreach (PNMLElement elem in this)
                if (sel.Contains(elem))
                    s.Add(elem);
            return s;
        }

        /// <summary>
        /// Members not contained in sel.
        /// </summary>
        public IPNMLSelection Except(IPNMLsRO<PNMLElement> sel)
        {
            IPNMLSelection s = new PNMLSelection(Net);
            foreach (PNMLElement elem in this)
                if (!sel.Contains(elem))
                    s.Add(elem);
            return s;
        }

        /// <summary>
        /// Copy of this selection with every element of sel added.
        /// </summary>
        public IPNMLSelection With(IPNMLsRO<PNMLElement> sel)
        {
            IPNMLSelection s = Clone();
            s.AddRange(sel);

            return s;
        }

        /// <summary>
        /// Builds a new standalone document and fills it from this selection through CopyFrom.
        /// </summary>
        public PNMLDocument AsDocument
        {
            get
            {
                PNMLDocument doc = new PNMLDocument();
                doc.CopyFrom(this);
                
                return doc;
            }
        }

        /// <summary>
        /// Scales coordinate p about centre c: 110 about 100 by factor 2 gives 100 + 20 = 120.
        /// Convert.ToInt32 rounds to the nearest integer and sends halves to the even one, so 2.5
        /// becomes 2.
        /// </summary>
        private static int scaled1d(int p, int c, float factor)
        {
            return Convert.ToInt32((float)(p - c) * factor) + c;
        }
        private static Point scaled2d(Point p, Point c, PointF factor)
        {
            return new Point(scaled1d(p.X, c.X, factor.X), scaled1d(p.Y, c.Y, factor.Y));
        }
        private static Rectangle scaled2d(Rectangle rect, Point c, PointF factor)
        {
            Point p1 = scaled2d(rect.Location, c, factor);
            Point p2 = scaled2d(new Point(rect.Right, rect.Bottom), c, factor);
            return new Rectangle(new Point(Math.Min(p2.X, p1.X),
                                           Math.Max(p2.Y, p1.Y)),
                                 new Size(Math.Abs(p2.X - p1.X),
                                          Math.Abs(p2.Y - p1.Y)));
        }
        /// <summary>
        /// Moves node centres and arc support points about center by factor; this method sets only
        /// those positions.
        /// </summary>
        public void Scale(Point center, PointF factor)
        {
            foreach (PNMLNode node in Nodes)
                node.Center = scaled2d(node.Center, center, factor);
            foreach (PNMLArc arc in ArcsWithVirtual)
                for (int i = 1; i <= arc.SupportPoints.Count; i++)
                    arc.SupportPoints[i] = scaled2d(arc.SupportPoints[i], center, factor);
        }

        /// <summary>
        /// Deletes each member through its own Delete, iterating over a copy so that any change to
        /// this selection during deletion does not disturb the loop, then empties the selection.
        /// </summary>
        public void Delete()
        {
            foreach (PNMLElement elem in Clone())
                elem.Delete();
            Clear();
        }

        /// <summary>
        /// Flagged members are collected first and removed afterwards, so the selection is not
        /// modified while it is being enumerated.
        /// </summary>
        public void RemoveDeleted()
        {
            PNMLs<PNMLElement> dels = new PNMLs<PNMLElement>();
            foreach (PNMLElement elem in this)
                if (elem.Deleted)
                    dels.Add(elem);
            RemoveRange(dels);
        }

        #endregion


        #region IPNMLSelection Members

        /// <summary>
        /// Centre of the unpadded bounding box. Setting it moves every member by the difference:
        /// moving from (100,50) to (120,40) offsets by (20,-10).
        /// </summary>
        public Point Center
        {
            get
            {
                return new RectangleByC(BoundingBox).Center;
            }
            set
            {
                Point c = Center;
                Point d = new Point(value.X - c.X, value.Y - c.Y);
                Offset(d);
            }
        }

        /// <summary>
        /// Nearest positioned node to xy, skipping hollow ones. Returns null when no node
        /// qualifies; on equal distances the first one found wins, because the comparison is
        /// strict.
        /// </summary>
        public PNMLNode NearestNode(Point xy)
        {
            PNMLNode nearest = null;
            float dist = float.PositiveInfinity;
            foreach (PNMLNode n in Nodes)
                if (n.HasPosition && !(n is IPNMLHollow))
                {
                    float d = Drawing.MathByC.DistanceBetween(xy, n.Center);
                    if (nearest == null || d < dist)
                    {
                        nearest = n;
                        dist = d;
                    }
                }
            return nearest;
        }

        /// <summary>
        /// True as soon as any member has a position; false for an empty selection.
        /// </summary>
        public bool HasPosition
        {
            get
            {
                foreach (PNMLElement elem in this)
                    if (elem.HasPosition)
                        return true;
                return false;
            }
        }

        /// <summary>
        /// A zero offset returns at once without touching any member.
        /// </summary>
        public void Offset(Point dxy)
        {
            if (dxy.X == 0 && dxy.Y == 0)
                return;

            foreach (PNMLElement elem in this)
                elem.Offset(dxy);
        }

        /// <summary>
        /// Members whose centre Y is less than d. The comparisons are strict, so elements exactly
        /// on d are excluded by Above, Below, LeftOf and RightOf alike.
        /// </summary>
        public IPNMLSelection Above(int d)
        {
            PNMLSelection s = new PNMLSelection(Net);
            foreach (PNMLElement elem in this)
                if (elem.Center.Y < d)
                    s.Add(elem);
            return s;
        }

        public IPNMLSelection Below(int d)
        {
            PNMLSelection s = new PNMLSelection(Net);
            foreach (PNMLElement elem in this)
                if (elem.Center.Y > d)
                    s.Add(elem);
            return s;
        }

        public IPNMLSelection LeftOf(int d)
        {
            PNMLSelection s = new PNMLSelection(Net);
            foreach (PNMLElement elem in this)
                if (elem.Center.X < d)
                    s.Add(elem);
            return s;
        }

        public IPNMLSelection RightOf(int d)
        {
            PNMLSelection s = new PNMLSelection(Net);
            foreach (PNMLElement elem in this)
                if (elem.Center.X > d)
                    s.Add(elem);
            return s;
        }

        /// <summary>
        /// Copy of this selection plus the source and target node of each arc member, so the arcs
        /// come with the nodes they attach to.
        /// </summary>
        public IPNMLSelection WithEndPoints
        {
            get
            {
                IPNMLSelection sel = Clone();
                foreach (PNMLElement elem in this)
                    if (elem is PNMLArc)
                    {
                        sel.Add(((PNMLArc)elem).sourceNode);
                        sel.Add(((PNMLArc)elem).targetNode);
                    }

                return sel;
            }
        }

        /// <summary>
        /// Copy of this selection plus every arc, virtual ones included, that any node member
        /// reports as connecting.
        /// </summary>
        public IPNMLSelection ConnectingArcsWithVirtual
        {
            get
            {
                IPNMLSelection sel = Clone();
                foreach (PNMLNode n in Nodes)
                    foreach (PNMLArc elem in n.ConnectingArcsWithVirtual)
                        sel.Add(elem);

                return sel;
            }
        }

        #endregion

        #region IPNMLSelection Members

        /// <summary>
        /// Members matching crit, filtered by the base class and copied into a new selection on the
        /// same Net.
        /// </summary>
        public IPNMLSelection Satisfying(PNMLPredicate<PNMLElement> crit)
        {
            IPNMLSelection sel = new PNMLSelection(Net);
            sel.AddRange(base.Only(crit));

            return sel;
        }

        #endregion
    }
}
