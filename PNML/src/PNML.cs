using System;
using System.Collections.Generic;
using System.Xml.XPath;
using System.Drawing;

using PNML.Collections;

using Drawing;

namespace PNML {
   #region Nodes...

   public abstract class PNMLNode : PNMLElement {

      private RectangleByC _extent;

      #region Mandatory methods...

      /// <summary>
      /// Method to be invoked immediately after an arc is added to the container of the node (never recusively, not even for a page,
      /// in which case the arc will not know that it is added to an incoming arc to the page).
      /// If the client needs to be informed when arcs are added, he should override the method and take actions; in such case it should remember
      /// to call the help method at the first position, i.e. base.OnAddedArc(arc), in each such override.
      /// </summary>
      /// <param name="arc">The arc that has been added to the node.</param>
      public virtual void OnAddedArc(PNMLTransPlaceArc arc) {
         // Each adjacency list is updated together with the combined lists, so the combined count
         // always equals the arc count plus the page arc count.
         _adjacentArcs.Add(arc);
         //Invariant to hold: _adjacentAndPageArcs.count equals _adjacentArcs.count + _adjacentPageArcs.count
         _adjacentAndPageArcs.Add(arc);
         _adjacentAndPageArcsAsElements.Add(arc);
      }

      /// <summary>
      /// Method to be invoked immediately after an page-inclusion-arc is added to the container of the node.
      /// If the client needs to be informed when such page-inclusion-arcs are added, he should override the method and take actions; in such case it should remember
      /// to call the help method at the first position, i.e. base.OnAddedPageArc(arc), in each such override.
      /// </summary>
      /// <param name="arc">The page-inclusion-arc that has been added to the node.</param>
      public virtual void OnAddedPageArc(PNMLPageHatchArc arc) {
         _adjacentPageArcs.Add(arc);
         //Invariant to hold: _adjacentAndPageArcs.count equals _adjacentArcs.count + _adjacentPageArcs.count
         _adjacentAndPageArcs.Add(arc);
         _adjacentAndPageArcsAsElements.Add(arc);
      }

      #endregion

      #region Respecting interface: IPNMLNode...

      /// <summary>
      /// The direct input arcs if any.
      /// </summary>
      /// <returns>Enumerable of input arcs of the node.</returns>
      public abstract IPNMLsRO<PNMLArc> InputArcsWithVirtual { get; }

      /// <summary>
      /// The direct output arcs if any.
      /// </summary>
      /// <returns>Enumerable of output arcs of the node.</returns>
      public abstract IPNMLsRO<PNMLArc> OutputArcsWithVirtual { get; }

      /// <summary>
      /// The other nodes than this that are targets of input arcs (including across virtual nodes).
      /// </summary>
      public IPNMLsRO<PNMLNode> PresetNodes {
         get {
            // Both ends of each arc are added, so whichever end is the other node is caught, and
            // then this node is removed. The set is assumed to hold each node once, so a self-loop
            // yields nothing.
            var result = new PNMLs<PNMLNode>();
            foreach (PNMLArc arc in InputArcsWithVirtual) {
               result.Add(arc.sourceNode);
               result.Add(arc.targetNode);
            }
            result.Remove(this);
            return result;
         }
      }

      /// <summary>
      /// The other nodes than this that are targets of output arcs (including across virtual nodes).
      /// </summary>
      public IPNMLsRO<PNMLNode> PostsetNodes {
         get {
            var result = new PNMLs<PNMLNode>();
            foreach (PNMLArc arc in OutputArcsWithVirtual) {
               result.Add(arc.sourceNode);
               result.Add(arc.targetNode);
            }
            result.Remove(this);
            return result;
         }
      }

      /// <summary>
      /// Test if the node has at most flow-arcs tied to it.
      /// </summary>
      public bool HasOnlyFlowArcs {
         get {
            foreach (PNMLArc arc in ConnectingArcsWithVirtual) {
               if (!PNMLTransPlaceArc.IsDirectedChannelType(arc.FullType))
                  return false;
            }
            return true;
         }
      }

      #endregion

      #region Overriding...

      public override bool HasPosition { get { return true; } }

      #endregion

      #region Major geometric properties...

      /// <summary>
      /// The default size of a node.
      /// </summary>
      static public Size DefaultSize { get { return new Size(32, 32); } }

      /// <summary>
      /// Width in units.
      /// </summary>
      public int Width { get { return Bounds.Width; } }
      /// <summary>
      /// Height in units.
      /// </summary>
      public int Height { get { return Bounds.Height; } }

      /// <summary>
      /// The dimension by reference.
      /// </summary>
      public Size Dimension {
         get { return Bounds.Size; }
         // Dimension is kept as a half-size radius, so odd sizes round down. Example: 21 becomes
         // radius 10, and Width reads back the size of the rectangle built from that radius.
         set { Radius = new Size(value.Width >> 1, value.Height >> 1); }
      }

      /// <summary>
      /// The true center.
      /// </summary>
      public override Point Center {
         get { return _extent.Center; }
         set { _extent.Center = value; }
      }

      /// <summary>
      /// The radius.
      /// </summary>
      public Size Radius {
         get { return _extent.Radius; }
         set {
            // The radius is kept at least 1 in each direction, so a zero or negative size never
            // makes an empty extent.
            Size v = new Size(System.Math.Max(value.Width, 1), System.Math.Max(value.Height, 1));
            _extent.Radius = v;
         }
      }

      /// <summary>
      /// Negation of West boundary.
      /// </summary>
      public int Left { get { return _extent.Left; } }

      /// <summary>
      /// Negation of North boundary.
      /// </summary>
      public int Top { get { return _extent.Top; } }

      /// <summary>
      /// The bounding rectangle.
      /// </summary>
      public Rectangle Bounds {
         get { return _extent.ToRectangle; }
         set {
            _extent = new RectangleByC(value);
            // Assigning Radius to itself runs the setter's minimum of 1 on the rectangle just
            // given.
            Radius = Radius;
         }
      }

      public int cX { get { return Center.X; } } //returning coord only
      public int cY { get { return Center.Y; } } //returning coord only
      /// <summary>
      /// Left is mirrored through the center: Right = 2*cX - Left. Example: cX 50 and Left 40 give
      /// 60.
      /// </summary>
      public int Right { get { return cX - Left + cX; } }
      public int Bottom { get { return cY - Top + cY; } }

      /// <summary>
      /// Strict comparisons mean a point lying on the edge does not count as inside.
      /// </summary>
      private bool BBoxProperlyIncludes(Point p) { return p.X > Left && p.X < Right && p.Y > Top && p.Y < Bottom; }

      /// <summary>
      /// Only the preshifted center of this node is tested, so nodes that overlap by less than half
      /// of this node are left alone. When the center falls strictly inside the other node's box,
      /// the shift pushes it onto that box's right and bottom edges. Example: center 50 against a
      /// node spanning 40 to 60 gives an extra shift of 10.
      /// </summary>
      public Point ShiftFurtherDownRightRequiredToAvoidMoreThanHalfOverlapping(PNMLNode node, Point preShift) {
         Point p = new Point(cX + preShift.X, cY + preShift.Y); //preshifted center of this
         // A center on the border or outside the box needs no further shift, and the preshift is
         // returned as it is.
         if (!node.BBoxProperlyIncludes(p)) return preShift;
         int x;
         if (p.X < node.Left) //left of node (<node.left)
            x = 0;
         else if (p.X > node.Right) //right of node (>node.right)
            x = 0;
         else
            x = node.Right - p.X; //within node's x-range
         int y;
         if (p.Y < node.Top) //north of node (<node.top)
            y = 0;
         else if (p.Y > node.Bottom) //south of node (>node.bottom)
            y = 0;
         else
            y = node.Bottom - p.Y; //within node's y-range
         return new Point(preShift.X + x, preShift.Y + y);
      }

      /// <summary>
      /// Repeats the single-node shift against every other node until a pass changes nothing or no
      /// node is left that the shifted box may still reach. A node stays in play only while this
      /// node's shifted right or bottom edge is still short of that node's edge. Shifts only ever
      /// grow down and right, so the loop ends.
      /// </summary>
      public Point ShiftFurtherDownRightRequiredToAvoidMoreThanHalfOverlapping(IPNMLsRO<PNMLNode> nodes, Point preShift) {
         PNMLs<PNMLNode> rem = new PNMLs<PNMLNode>();
         rem.AddRange(nodes);
         rem.Remove(this);
         Boolean changes; Point p; Point s;
         p = preShift;
         while (true) {
            var r2 = new PNMLs<PNMLNode>();
            changes = false;
            foreach (var v in rem) {
               s = ShiftFurtherDownRightRequiredToAvoidMoreThanHalfOverlapping(v, p);
               if (s.X != p.X || s.Y != p.Y) {
                  changes = true;
                  p = s;
               }
               // A node whose right and bottom edges are already passed by the shifted box can no
               // longer be hit by a further down-right shift, so it is dropped from the next pass.
               if (Right + p.X < v.Right || Bottom + p.Y < v.Bottom) //don't remember, if ray will intersect it anyway
                  r2.Add(v);
            }
            // Stops when a full pass made no shift or when no node remains to test.
            if (!changes || r2.IsEmpty)
               break;
            rem = r2;
         }
         return p;
      }

      #endregion

      #region Construction, destruction, other instantiation...

      private readonly IPNMLs<PNMLTransPlaceArc> _adjacentArcs = new AutoDeletingCollection<PNMLTransPlaceArc>();
      private readonly IPNMLs<PNMLPageHatchArc> _adjacentPageArcs = new AutoDeletingCollection<PNMLPageHatchArc>();

      //Invariant to hold: _adjacentAndPageArcs.count equals _adjacentArcs.count + _adjacentPageArcs.count
      private readonly IPNMLs<PNMLArc> _adjacentAndPageArcs = new AutoDeletingCollection<PNMLArc>();
      private readonly IPNMLsCountable<PNMLElement> _adjacentAndPageArcsAsElements = new AutoDeletingCollection<PNMLElement>();

      /// <summary>
      /// Help constructor but DON'T use it, except for help being called from derived-from-derived classes (because that won't ensure the uniqueness of the id).
      /// </summary>
      /// <param name="center"></param>
      /// <param name="dimension"></param>
      /// <param name="parent"></param>
      protected PNMLNode(Point center, Size dimension, IPNMLNet parent)
         : base(parent) {
         // The extent is set to the origin first so that Center and Dimension have a rectangle to
         // update. Center is set before Dimension, the same order in both constructors.
         _extent = RectangleByC.Origin;
         Center = center;
         Dimension = dimension;
         Deleting += onDelete;
      }

      /// <summary>
      /// Help constructor to be called by derived-from-derived classes.
      /// </summary>
      /// <param name="center"></param>
      /// <param name="dimension"></param>
      /// <param name="parent"></param>
      /// <param name="id"></param>
      protected PNMLNode(Point center, Size dimension, IPNMLNet parent, string id)
         : base(parent, id) {
         _extent = RectangleByC.Origin;
         Center = center;
         Dimension = dimension;
         Deleting += onDelete;
      }

      /// <summary>
      /// Deleting a node also deletes its arcs. The loop walks a clone because each Delete removes
      /// the arc from the auto-deleting collection under iteration. The handler unhooks itself
      /// first so it runs once.
      /// </summary>
      void onDelete(IDeletable d) {
         Deleting -= onDelete;
         //Deleting all connecting arcs. ---> In the case of referring referenceplaces - that may have many arcs - this may be a heavy task
         if (ConnectingArcs != null) {
            foreach (PNMLTransPlaceArc am in ConnectingArcs.Clone()) {
               am.Delete();
            }
         }
      }


      #endregion

      #region Supplementing part for interface: IPNMLNode...

      public IPNMLsRO<PNMLTransPlaceArc> ConnectingArcs { get { return _adjacentArcs; } }

      public virtual IPNMLsRO<PNMLPageHatchArc> ConnectingPageArcs { get { return _adjacentPageArcs; } }

      public virtual IPNMLsRO<PNMLArc> ConnectingArcsWithVirtual { get { return _adjacentAndPageArcs; } }

      public override IPNMLsRO<PNMLElement> ConnectedElements { get { return _adjacentAndPageArcsAsElements; } }

      /// <summary>
      /// Returning all directly connecting arcs for the specific arc type.
      /// </summary>
      /// <param name="arcType">The arc type to get.</param>
      public IPNMLsRO<PNMLTransPlaceArc> ConnectingArcsFor(string arcType) {
         var res = new PNMLs<PNMLTransPlaceArc>();
         foreach (PNMLTransPlaceArc arc in ConnectingArcs) {
            if (arc.FullType == arcType)
               res.Add(arc);
         }
         return res;
      }

      /// <summary>
      /// Returning all connecting arcs (allowing via virtual nodes) for the specific arc type.
      /// </summary>
      /// <param name="arcType">The arc type to get.</param>
      public IPNMLsRO<PNMLArc> ConnectingArcsWithVirtualFor(string arcType) {
         var res = new PNMLs<PNMLArc>();
         foreach (PNMLArc arc in ConnectingArcsWithVirtual) {
            if (arc.FullType == arcType)
               res.Add(arc);
         }
         return res;
      }

      public PNMLArc AnArcBetween(PNMLNode endNode) {
         // Nodes in different containers are never reported as joined, even when an arc would join
         // them.
         if (endNode.Container != Container) //different containers
            return null;
         // Direction is ignored, and the first arc found either way is returned.
         foreach (PNMLArc arc in ConnectingArcsWithVirtual) {
            if (arc.sourceNode == this && arc.targetNode == endNode)
               return arc;
            if (arc.sourceNode == endNode && arc.targetNode == this)
               return arc;
         }
         return null;
      }

      public bool AnArcExistsBetween(PNMLNode endNode) {
         return AnArcBetween(endNode) != null;
      }

      /// <summary>
      /// A selection of just this node.
      /// </summary>
      public IPNMLSelection AsSelection {
         get {
            IPNMLSelection s = new PNMLSelection(Container);
            ((IPNMLsWO<PNMLElement>)s).Add(this);
            return s;
         }
      }

      #endregion

   }

   /// <summary>
   /// Fixed widths and heights !
   /// </summary>
   public abstract class PNMLHatch : PNMLNode {

      #region Construction, destruction, other instantiation...

      protected PNMLHatch(Point center, Size dimension, IPNMLNet parent)
         : base(center, dimension, parent) { }

      protected PNMLHatch(Point center, Size dimension, IPNMLNet parent, string id)
         : base(center, dimension, parent, id) { }

      #endregion

      #region Overriding...

      /// <summary>
      /// These are read from inside of the page, thus enabled for all specialized types!
      /// </summary>
      public override IPNMLsRO<PNMLArc> InputArcsWithVirtual {
         get {
            var s = new PNMLs<PNMLArc>();
            // On a hatch the flow names are read from inside the page, so input is made of outflow
            // and biflow arcs and output of inflow and biflow arcs. Biflow arcs show up in both.
            s.AddRange(ConnectingArcsWithVirtualFor("outflow"));
            s.AddRange(ConnectingArcsWithVirtualFor("biflow"));
            return s;
         }
      }

      /// <summary>
      /// These are read from inside of the page, thus enabled for all specialized types!
      /// </summary>
      public override IPNMLsRO<PNMLArc> OutputArcsWithVirtual {
         get {
            var s = new PNMLs<PNMLArc>();
            s.AddRange(ConnectingArcsWithVirtualFor("inflow"));
            s.AddRange(ConnectingArcsWithVirtualFor("biflow"));
            return s;
         }
      }
      #endregion

   }

   #endregion

      /// <summary>
      /// A special root node to play the role of abstract supertype of places and transitionReferences.
      /// </summary>
   public abstract class PNMLRefOrPlace : PNMLHatch {

      #region Mandatory methods...

      public abstract PNMLPlace MyPlace { get; }

      public abstract IPNMLsRO<PNMLRefOrPlace> RecRef { get; }

      public abstract bool CanChangeAdjacentArcTypeTo(String arcType);

      #endregion

      #region Construction, destruction, other instantiation...

      /// <summary>
      /// Default size of places as well as default ref places.
      /// </summary>
      static public Size DefaultSize { get { return new Size(21, 21); } }

      /// <summary>
      /// The default for case-sensitive reference pointer and thus id referencing (default false).
      /// </summary>
      static public bool DefaultCaseSensitivity {
         get { return s_defaultCaseSensitivity; }
         set { s_defaultCaseSensitivity = value; }
      }
      /// <summary>
      /// This is shared by all instances, so changing it affects every reference made afterwards.
      /// </summary>
      private static bool s_defaultCaseSensitivity = false;

      private readonly IPNMLs<PNMLReferencePlace> _antiRef = new AutoDeletingCollection<PNMLReferencePlace>();
      private readonly IPNMLs<PNMLReferencePlace> _antiRefRec = new AutoDeletingCollection<PNMLReferencePlace>();

      private readonly IPNMLs<PNMLTransPlaceArc> _connectingArcsInclRefs = new AutoDeletingCollection<PNMLTransPlaceArc>();

      /// <summary>
      /// Help constructor but don't use it, except for help being called from derived-from-derived classes (because that won't ensure the uniqueness -- of the id).
      /// </summary>
      protected PNMLRefOrPlace(Point center, Size dimension, IPNMLNet parent)
         : base(center, dimension, parent) {
         Deleting += onDelete;
      }

      /// <summary>
      /// Help constructor to be called by derived-from-derived classes.
      /// </summary>
      protected PNMLRefOrPlace(Point center, Size dimension, IPNMLNet parent, string id)
         : base(center, dimension, parent, id) {
         Deleting += onDelete;
      }

      /// <summary>
      /// Deleting a place or reference also deletes every reference place pointing at it. It walks
      /// a clone because each Delete changes ReferringRefs.
      /// </summary>
      private void onDelete(IDeletable d) {
         Deleting -= onDelete;
         //Deleting all referring reference places. ---> In the case of referring referenceplaces - that may have many arcs - this may be a heavy task
         if (ReferringRefs != null) {
            foreach (PNMLReferencePlace am in ReferringRefs.Clone()) {
               am.Delete();
            }
         }
      }

      /// <summary>
      /// Method to be invoked immediately after an ref place is added to the subnet of the receiver.
      /// </summary>
      /// <param name="refPlace">The reference place that has been added.</param>
      public void OnAddedRef(PNMLReferencePlace refPlace) {
         // Both expansions are read from refPlace before any collection here changes, so the same
         // snapshots feed this node and every node in RecRef. Only a reference place passes the
         // additions on to the places it refers to, recursively, so each one's recursive set holds
         // the whole chain of referrers.
         IPNMLsRO<PNMLReferencePlace> expandedRecRef = refPlace.RecReferringRefs;
         IPNMLsRO<PNMLTransPlaceArc> expandedConnectingArcsInclRefs = refPlace.ConnectingArcsInclRefs;
         _antiRef.Add(refPlace);
         _antiRefRec.Add(refPlace);
         _antiRefRec.AddRange(expandedRecRef);
         _connectingArcsInclRefs.AddRange(refPlace.ConnectingArcsInclRefs);
         if (!(this is PNMLReferencePlace))
            return;
         foreach (PNMLRefOrPlace refOrPl in RecRef) {
            refOrPl._antiRefRec.Add(refPlace);
            refOrPl._antiRefRec.AddRange(expandedRecRef);
            refOrPl._connectingArcsInclRefs.AddRange(expandedConnectingArcsInclRefs);
         }
      }

      /// <summary>
      /// Handled deletion of a referring place.
      /// </summary>
      public void OnDeleteRef(PNMLReferencePlace refPlace) {
         // Mirrors OnAddedRef: the expansions are read first and then removed here and from every
         // node in RecRef. A remove that does not match an entry is harmless for the sets, so the
         // order of removals does not matter.
         IPNMLsRO<PNMLReferencePlace> expandedRecRef = refPlace.RecReferringRefs;
         IPNMLsRO<PNMLTransPlaceArc> expandedConnectingArcsInclRefs = refPlace.ConnectingArcsInclRefs;
         _antiRef.Remove(refPlace);
         _antiRefRec.Remove(refPlace);
         foreach (PNMLReferencePlace refPl in expandedRecRef) {
            _antiRefRec.Remove(refPl);
         }
         foreach (PNMLTransPlaceArc arc in expandedConnectingArcsInclRefs) {
            _connectingArcsInclRefs.Remove(arc);
         }
         if (!(this is PNMLReferencePlace))
            return;
         foreach (PNMLRefOrPlace refOrPl in RecRef) {
            refOrPl._antiRefRec.Remove(refPlace);
            foreach (PNMLReferencePlace refPl in expandedRecRef) {
               refOrPl._antiRefRec.Remove(refPl);
            }
            foreach (PNMLTransPlaceArc arc in expandedConnectingArcsInclRefs) {
               refOrPl._connectingArcsInclRefs.Remove(arc);
            }
         }
      }

      #endregion

      #region Overriding...

      /// <summary>
      /// Method to be invoked immediately after an arc is added to the container of the node (never recusively, not even for a page,
      /// in which case the arc will not know that it is added to an incoming arc to the page).
      /// If the client needs to be informed when arcs are added, he should override the method and take actions; in such case it should remember
      /// to call the help method at the first position, i.e. base.OnAddedArc(arc), in each such override.
      /// </summary>
      /// <param name="arc">The arc that has been added to the node.</param>
      public override void OnAddedArc(PNMLTransPlaceArc arc) {
         // The base call comes first so the arc sits in the node's own adjacency collections
         // before it is spread into the reference-inclusive ones. Only reference places forward
         // the arc to the nodes they refer to, so a place's ConnectingArcsInclRefs gathers the
         // arcs of all its referrers.
         base.OnAddedArc(arc);
         _connectingArcsInclRefs.Add(arc);
         if (!(this is PNMLReferencePlace))
            return;
         foreach (PNMLRefOrPlace refOrPl in RecRef) {
            refOrPl._connectingArcsInclRefs.Add(arc);
         }
      }

      #endregion

      #region Additional (supplementing part for) interface: IPNMLRefOrPlace...

      public IPNMLsRO<PNMLReferencePlace> ReferringRefs { get { return _antiRef; } }
      public IPNMLsRO<PNMLReferencePlace> RecReferringRefs { get { return _antiRefRec; } }

      /// <summary>
      /// Test if this reference place is actually refferred to by at least one reference place.
      /// </summary>
      /// <returns></returns>
      public Boolean IsReferredTo() { return !ReferringRefs.IsEmpty; }

      public IPNMLsRO<PNMLPage> AdjacentSubnets {
         get {
            var s = new PNMLs<PNMLPage>();
            // Each reference place gives the page node that holds its subnet. The set merges
            // reference places that sit on the same page.
            foreach (PNMLReferencePlace p in ReferringRefs) {
               s.Add(p.ContainerSubnet.ContainerNode);
            }
            return s;
         }
      }

      public IPNMLsRO<PNMLTransition> AdjacentTransitions {
         get {
            var s = new PNMLs<PNMLTransition>();
            PNMLTransition t;
            foreach (PNMLTransPlaceArc arc in ConnectingArcs) {
               // Arcs without a transition end yield null here and are skipped.
               t = arc.transNode;
               if (t != null) s.Add(t);
            }
            return s;
         }
      }

      public IPNMLsRO<PNMLTransition> AdjacentTransitionsFor(String arcType) {
         var s = new PNMLs<PNMLTransition>();
         PNMLTransition t;
         foreach (PNMLTransPlaceArc arc in ConnectingArcsFor(arcType)) {
            t = arc.transNode;
            if (t != null) s.Add(t);
         }
         return s;
      }

      public IPNMLsCountableRO<PNMLTransition> Preset {
         get {
            var s = new PNMLs<PNMLTransition>();
            s.AddRange(AdjacentTransitionsFor("outflow"));
            s.AddRange(AdjacentTransitionsFor("biflow"));
            return s;
         }
      }

      public IPNMLsCountableRO<PNMLTransition> Postset {
         get {
            var s = new PNMLs<PNMLTransition>();
            s.AddRange(AdjacentTransitionsFor("inflow"));
            s.AddRange(AdjacentTransitionsFor("biflow"));
            return s;
         }
      }

      /// <summary>
      /// Unlike Preset, this takes in the arcs of reference places that point here, so it shows the
      /// effective preset of the place behind them.
      /// </summary>
      public IPNMLsRO<PNMLTransition> PreDerefSet {
         get {
            var s = new PNMLs<PNMLTransition>();
            foreach (PNMLTransPlaceArc arc in ConnectingArcsInclRefs) {
               switch (arc.FullType) {
                  case "outflow":
                  case "biflow":
                     s.Add(arc.transNode);
                     break;
               }
            }
            return s;
         }
      }

      public IPNMLsRO<PNMLTransition> PostDerefSet {
         get {
            var s = new PNMLs<PNMLTransition>();
            foreach (PNMLTransPlaceArc arc in ConnectingArcsInclRefs) {
               switch (arc.FullType) {
                  case "inflow":
                  case "biflow":
                     s.Add(arc.transNode);
                     break;
               }
            }
            return s;
         }
      }

      public IPNMLBagRO<PNMLTransition> PreDerefBag {
         get {
            var s = new PNMLBag<PNMLTransition>();
            foreach (PNMLTransPlaceArc arc in ConnectingArcsInclRefs) {
               switch (arc.FullType) {
                  case "outflow":
                  case "biflow":
                     // Weights add up per transition, so two outflow arcs from the same transition
                     // producing 2 and 3 tokens give a count of 5.
                     s.SetCount(arc.transNode, s.Count(arc.transNode) + arc.NrTokensProduced);
                     break;
               }
            }
            return s;
         }
      }

      public IPNMLBagRO<PNMLTransition> PostDerefBag {
         get {
            var s = new PNMLBag<PNMLTransition>();
            foreach (PNMLTransPlaceArc arc in ConnectingArcsInclRefs) {
               switch (arc.FullType) {
                  case "inflow":
                  case "biflow":
                     s.SetCount(arc.transNode, s.Count(arc.transNode) + arc.NrTokensConsumed);
                     break;
               }
            }
            return s;
         }
      }

      public IPNMLBagRO<PNMLTransition> InhibitorBag {
         get {
            var s = new PNMLBag<PNMLTransition>();
            // Each inhibitor arc counts 1 whatever its weight. Referring reference places add
            // their own bags recursively through ReferringRefs.
            foreach (PNMLTransition tr in AdjacentTransitionsFor("inhibitor"))
               s.SetCount(tr, s.Count(tr) + 1);
            foreach (PNMLReferencePlace refPl in ReferringRefs)
               s.AddBag(refPl.InhibitorBag);
            return s;
         }
      }

      public IPNMLBagRO<PNMLTransition> ResetBag {
         get {
            var s = new PNMLBag<PNMLTransition>();
            foreach (PNMLTransition tr in AdjacentTransitionsFor("reset"))
               s.SetCount(tr, s.Count(tr) + 1);
            foreach (PNMLReferencePlace refPl in ReferringRefs)
               s.AddBag(refPl.ResetBag);
            return s;
         }
      }

      public IPNMLsRO<PNMLTransPlaceArc> InputArcs {
         get {
            var s = new PNMLs<PNMLTransPlaceArc>();
            s.AddRange(ConnectingArcsFor("outflow"));
            s.AddRange(ConnectingArcsFor("biflow"));
            return s;
         }
      }

      public IPNMLsRO<PNMLTransPlaceArc> OutputArcs {
         get {
            var s = new PNMLs<PNMLTransPlaceArc>();
            s.AddRange(ConnectingArcsFor("inflow"));
            s.AddRange(ConnectingArcsFor("biflow"));
            return s;
         }
      }

      /// <summary>
      /// Returning the arcs incl. arcs pointing for this and referring refplaces for this place reference place.
      /// </summary>
      public IPNMLsRO<PNMLTransPlaceArc> ConnectingArcsInclRefs { get { return _connectingArcsInclRefs; } }

      #endregion


   }
}
