/*
 * Holds the contents of a Petri net: one list of all nodes, plus per-kind lists of transitions,
 * places, pages, ports and three kinds of arc. Elements join through the internal Add, usually
 * from their own constructors, and each registration hooks the element's Deleting event so that
 * deleting it removes it from those lists. Deleting the net clears it by deleting every node. On
 * top of these lists the class builds fresh ordered views, recursive walks into page and port
 * subnets, selection-based copying and ID-preserving cloning into another net.
 */
using System;
using System.Drawing;
using PNML.Collections;

namespace PNML {
  
  /// <summary>
  ///   <para>A PNML net: the container of nodes and arcs.</para>
  /// </summary>
  public abstract class PNMLNet
    : PNMLObject, IPNMLNet
  {
    /// <summary>
    ///   Clones itself.
    /// </summary>
    public abstract IPNMLNet Clone();

    #region PNML.Net conveniance
 
    /// <summary>
    ///   Returns true if it is recursively contained in the given net.
    /// </summary>
    public abstract bool IsRecursivelyIn(IPNMLNet net);

    /// <summary>
    ///   The nodes.
    /// </summary>
    protected PNMLs<PNMLNode> _nodes = new PNMLs<PNMLNode>();

    /// <summary>
    /// Per-kind lists, filled only by Add and emptied by the Deleting handlers it registers; the
    /// public properties below expose them read-only.
    /// </summary>
    private readonly PNMLs<PNMLPlace> _place = new PNMLs<PNMLPlace>();
    private readonly PNMLs<PNMLTransition> _trans = new PNMLs<PNMLTransition>();
    private readonly PNMLs<PNMLPage> _page = new PNMLs<PNMLPage>();
    private readonly PNMLs<PNMLPort> _port = new PNMLs<PNMLPort>();
    private readonly PNMLs<PNMLTransPlaceArc> _arc = new PNMLs<PNMLTransPlaceArc>();
    private readonly PNMLs<PNMLPagePlaceArc> _pagePlaceArc = new PNMLs<PNMLPagePlaceArc>();
    private readonly PNMLs<PNMLPagePortArc> _pagePortArc = new PNMLs<PNMLPagePortArc>();

    protected PNMLNet()
      : base()
    {
      // The net listens to its own deletion so that deleting it also deletes everything it
      // contains.
      Deleting += onDelete;
    }

    private void onDelete(IDeletable d)
    {
      // Unsubscribes before clearing, so the handler runs at most once per net.
      Deleting -= onDelete;
      Clear();
    }

    /// <summary>
    ///   True if it does not contain anything.
    /// </summary>
    public virtual bool IsEmpty { get { return _nodes.IsEmpty; } }

    public IPNMLsCountableRO<PNMLNode> Nodes { get { return _nodes; } }

    /// <summary>
    /// Builds a new list on every read, with all ports before all pages; the recursive walks below
    /// rely on this order.
    /// </summary>
    public IPNMLsCountableRO<IPNMLSubnetContainer> PortsThenPages {
      get {
        PNMLs<IPNMLSubnetContainer> res = new PNMLs<IPNMLSubnetContainer>();
        foreach (PNMLPort port in this.port) res.Add(port);
        foreach (PNMLPage page in this.page) res.Add(page);
        return res;
      }
    }

    /// <summary>
    /// Fresh list on every read: transition-place arcs, then page-place arcs, then page-port arcs.
    /// </summary>
    public IPNMLsCountableRO<PNMLArc> ArcsWithVirtual {
      get {
        PNMLs<PNMLArc> res = new PNMLs<PNMLArc>();
        foreach (PNMLTransPlaceArc a in arc) res.Add(a);
        foreach (PNMLPagePlaceArc a in _pagePlaceArc) res.Add(a);
        foreach (PNMLPagePortArc a in _pagePortArc) res.Add(a);
        return res;
      }
    }

    /// <summary>
    ///   The nodes: First the other nodes, then ports, pages and
    ///   references.
    /// </summary>
    private PNMLs<PNMLElement> nonPagesThenPages {
      get {
        PNMLs<PNMLElement> pages = new PNMLs<PNMLElement>();
        PNMLs<PNMLElement> ports = new PNMLs<PNMLElement>();
        PNMLs<PNMLElement> refs = new PNMLs<PNMLElement>();
        PNMLs<PNMLElement> res = new PNMLs<PNMLElement>();
        // Pages, ports and reference places are sorted into their own buckets; any other node goes
        // straight into the result list.
        foreach (PNMLNode node in Nodes) {
          if (node is PNMLPage) pages.Add(node);
          else if (node is PNMLPort) ports.Add(node);
          else if (node is PNMLReferencePlace) refs.Add(node);
          else res.Add(node);
        }
        res.AddRange(ports); res.AddRange(pages); res.AddRange(refs);
        res.AddRange(pages);
        return res;
      }
    }
    
    /// <summary>
    ///   The nodes, then the arcs between transitions and places.
    /// </summary>
    public IPNMLsCountableRO<PNMLElement> ReferredThenRefs {
      get {
        // Only transition-place arcs are appended after the nodes, so the page arcs in the other
        // two lists are left out.
        PNMLs<PNMLElement> pages = nonPagesThenPages;
        foreach (PNMLArc a in arc) pages.Add(a);
        return pages;
      }
    }

    /// <summary>
    /// Same node order as ReferredThenRefs, followed by all three arc kinds from ArcsWithVirtual.
    /// </summary>
    public PNMLEnumerable<PNMLElement> ReferredThenRefsWithVirtual {
      get {
        PNMLs<PNMLElement> pages = nonPagesThenPages;
        foreach (PNMLArc arc in ArcsWithVirtual) pages.Add(arc);
        return pages;
      }
    }

    public IPNMLsCountableRO<PNMLPlace> place { get { return _place; } }
    public IPNMLsCountableRO<PNMLTransition> trans { get { return _trans; } }
    public IPNMLsCountableRO<PNMLPage> page { get { return _page; } }
    public IPNMLsCountableRO<PNMLPort> port { get { return _port; } }
    public IPNMLsCountableRO<PNMLTransPlaceArc> arc {
      get { return _arc; }
    }
    public IPNMLsCountableRO<PNMLPagePlaceArc> pagePlaceArc {
      get { return _pagePlaceArc; }
    }
    public IPNMLsCountableRO<PNMLPagePortArc> pagePortArc {
      get { return _pagePortArc; }
    }

    #region Adding and removing
    // These are internal because nodes and transitions must be added
    // with their constructor where they are added to the proper net.
    // So it does not make sense calling Add elsewhere and expect them
    // to be accepted.

    internal virtual void Add(PNMLElement elem)
    {
      // Nodes go into _nodes and then fall through to the kind checks below. A node of none of
      // those kinds (a block, say) stays only in _nodes, and arcs skip this step.
      if (elem is PNMLNode) {
         {
          _nodes.Add(elem as PNMLNode);
           {
            PNMLElement toDelete = elem;
            // Each removal handler captures elem, so the element removes itself from the list when
            // its Deleting event fires.
            toDelete.Deleting += b => _nodes.Remove((PNMLNode)elem); } } }
 
      if (elem is PNMLTransition) {
        _trans.Add(elem as PNMLTransition);
         {
          PNMLElement toDelete = elem;
          toDelete.Deleting += b => _trans.Remove((PNMLTransition)elem); }
        return; }
 
      if (elem is PNMLPlace)  {
        _place.Add(elem as PNMLPlace);
         {
          PNMLElement toDelete = elem;
          toDelete.Deleting += b => _place.Remove((PNMLPlace)elem); }
        return; }
      if (elem is PNMLPage)  {
        _page.Add(elem as PNMLPage);
         {
          PNMLElement toDelete = elem;
          toDelete.Deleting += b => _page.Remove((PNMLPage)elem); }
        return; }
      if (elem is PNMLPort)  {
        _port.Add(elem as PNMLPort);
         {
          PNMLElement toDelete = elem;
          toDelete.Deleting += b => _port.Remove((PNMLPort)elem); }
        return; }
      if (elem is PNMLTransPlaceArc) {
        _arc.Add(elem as PNMLTransPlaceArc);
        {
          PNMLElement toDelete = elem;
          toDelete.Deleting += b => _arc.Remove((PNMLTransPlaceArc)elem); }
        return; }
      if (elem is PNMLPagePlaceArc) {
        _pagePlaceArc.Add(elem as PNMLPagePlaceArc);
        {
          PNMLElement toDelete = elem;
          toDelete.Deleting += b =>
            _pagePlaceArc.Remove((PNMLPagePlaceArc)elem); }
        return; }
      if (elem is PNMLPagePortArc) {
        _pagePortArc.Add(elem as PNMLPagePortArc);
         {
          PNMLElement toDelete = elem;
          toDelete.Deleting += b =>
            _pagePortArc.Remove((PNMLPagePortArc)elem); }
        return; }
      if (elem is PNMLRole) {
        // Roles are not stored in the net; they are registered with the owning document and
        // removed from it again when deleted.
        Document.Roles.Add(elem as PNMLRole);
         {
          PNMLElement toDelete = elem;
          toDelete.Deleting += b => Document.Roles.Remove((PNMLRole)elem); } }
    }
    #endregion

    /// <summary>
    /// Size of the net; Height and Width read from it.
    /// </summary>
    private Size _dimension;
   
    public Size Dimension { get { return _dimension; }
                          set { _dimension = value; } }

    public int Height { get { return _dimension.Height; } }
    public int Width { get { return _dimension.Width; } }

    /// <summary>
    ///   Copy the all the elements from the given set to this net.
    /// </summary>
    /// <remarks>
    ///   It uses <see cref="CopyToUsing"/> several times. It could not work
    ///   as expected if the selection references elements not copied.
    /// </remarks>
    /// <param name="elems">Elements to copy.</param>
    /// <returns>
    ///  A bijection from the copied elements to the new ones.
    /// </returns>
    public virtual PNMLBijection<PNMLElement, PNMLElement> CopyFrom(IPNMLsRO<PNMLElement> elems)
    {
      // Maps each source element to the element that stands for it in this net.
      PNMLBijection<PNMLElement, PNMLElement> old2new =
        new PNMLBijection<PNMLElement, PNMLElement>();
      PNMLs<PNMLNode> nodesC = new PNMLs<PNMLNode>();
      // Gathers the source and target nodes of every selected arc, so that arc endpoints are
      // resolved before any arc is copied.
      foreach (PNMLElement elem in elems) {
        if (elem is PNMLArc) {
          PNMLArc arc = (PNMLArc)elem; nodesC.Add(arc.sourceNode);
          nodesC.Add(arc.targetNode); } }
      foreach (PNMLNode elem in nodesC) {
        // Hatch endpoints are handled before other endpoints, so their entries in old2new already
        // exist when the other nodes are copied.
        if (elem is PNMLHatch) {
          // An endpoint that already lives in this net but is not selected maps to itself. For
          // example, copying an arc into its own net without its source place reconnects the copy
          // to the original place.
          if (elem.Container == this && !elems.Contains(elem))
            old2new.SetOf(elem, elem);
          else elem.CopyToUsing(this, old2new); } }
      foreach (PNMLNode elem in nodesC) {
        if (!(elem is PNMLHatch)) {
          if (elem.Container == this && !elems.Contains(elem))
            old2new.SetOf(elem, elem);
          else elem.CopyToUsing(this, old2new); } }
      // Next the selected elements themselves are copied, hatches first and then everything else.
      foreach (PNMLElement elem in elems)
        if (elem is PNMLHatch) elem.CopyToUsing(this, old2new);
      foreach (PNMLElement elem in elems)
        if (!(elem is PNMLHatch)) elem.CopyToUsing(this, old2new);
      // Output weights are copied last, once every copied element has an entry in old2new.
      foreach (PNMLElement elem in elems)
        if (elem is PNMLTransition) {
          ((PNMLTransition)elem).CopyOutputWeightsTo(old2new); }
      return old2new;
    }

    /// <summary>
    ///   Clones the contents of this net into another net, keeping the IDs.
    /// </summary>
    protected virtual void CloneKeepingIDs(IPNMLNet newNet)
    {
       {
        // New transitions keep the source IDs. Roles are looked up by ID in the target document,
        // so they must already exist there.
        foreach (PNMLTransition trans1 in trans) {
          var trans2 = new PNMLTransition(
            trans1.IsXor, trans1.Center, trans1.Dimension, newNet, trans1.Id);
          trans2.Name = trans1.Name;
          trans2.Description = trans1.Description;
          trans2.Form = trans1.Form;
          trans2.Weight = trans1.Weight;
          trans2.ProcessingCostFixed = trans1.ProcessingCostFixed;
          trans2.ProcessingCostPerTimeUnit = trans1.ProcessingCostPerTimeUnit;
          trans2.ProcessingTimeMean = trans1.ProcessingTimeMean;
          trans2.ProcessingTimeDeviation = trans1.ProcessingTimeDeviation;
          foreach (PNMLRole role in trans1.PossibleRoles)
            trans2.AddRole((PNMLRole)newNet.Document.NetElementByID(role.Id)); } }
       {
        foreach (PNMLPlace node1 in place) {
          var node2 = new PNMLPlace(
            node1.IsStore, node1.IsCaseSensitive, node1.Center, node1.Dimension, newNet, node1.Id);
          node2.Name = node1.Name;
          node2.Description = node1.Description; } }
       {
        // Each port's subnet is cloned recursively right after the port, before reference places
        // are made, because a pin can target a place inside a sibling port's subnet.
        foreach (PNMLPort page1 in port) {
          var page2 = new PNMLPort(page1.Center, page1.Dimension, newNet, page1.Id, page1.net.Id);
          page2.Name = page1.Name;
          page2.Description = page1.Description;
          page1.net.CloneKeepingIDs(page2.net); } }
      // Reference places come after places and ports because cloneRefsKeepingIDs looks up their
      // targets by ID in the new document.
      cloneRefsKeepingIDs(newNet);
       {
        // Page subnets are cloned after this net's places, ports and pins exist, so pins inside
        // those pages can find their targets.
        foreach (PNMLPage page1 in page) {
          var page2 = new PNMLPage(page1.Center, page1.Dimension, newNet, page1.Id, page1.net.Id);
          page2.Name = page1.Name;
          page2.Description = page1.Description;
          page1.net.CloneKeepingIDs(page2.net); } }
       {
          foreach (var node1 in Nodes) {
            // Blocks and comments take extra passes over Nodes, since they have no per-kind list.
            if (node1 is PNMLBlock) { var node2 = (PNMLBlock)node1;
            var node3 = new PNMLBlock(node2.Center, node2.Dimension, newNet, node2.Id);
            node3.Name = node2.Name;
            node3.Description = node2.Description; } } }
       {
          foreach (var node1 in Nodes) {
            if (node1 is PNMLComment) { var node2 = (PNMLComment)node1;
            var node3 = new PNMLComment(node2.Center, node2.Dimension, newNet, node2.Id);
            node3.Name = node2.Name;
            node3.Description = node2.Description; } } }
       {
        // Arcs come after every node, because both endpoints are looked up by ID in the new
        // document.
        foreach (PNMLTransPlaceArc arc1 in arc) {
          var transNode = (PNMLTransition)newNet.Document.NetElementByID(arc1.transNode.Id);
          var placeNode = (PNMLRefOrPlace)newNet.Document.NetElementByID(arc1.placeNode.Id);
          var arc2 = new PNMLTransPlaceArc(arc1.FullType, transNode, placeNode, arc1.Id);
          arc2.Name = arc1.Name;
          arc2.Description = arc1.Description;
          arc2.SetNrTokensConsumed(arc1.NrTokensConsumed);
          arc2.SetNrTokensProduced(arc1.NrTokensProduced);
          // The support points are cleared first, so the copy holds exactly the source's points
          // whatever the constructor set.
          arc2.SupportPoints.Clear();
          arc2.SupportPoints.AddRange(arc1.SupportPoints); } }
       {
        {
                    // XOR output weights are copied after the arcs, so each postset node of the
                    // source transition has a counterpart with the same ID.
                    foreach (var aTrans1 in trans)
          if (aTrans1.IsXor) {
            var aTrans2 = (PNMLTransition)newNet.Document.NetElementByID(aTrans1.Id);
            foreach (var node2 in aTrans1.Postset)
              aTrans2.SetOutputWeight(
                (PNMLRefOrPlace)newNet.Document.NetElementByID(node2.Id),
                aTrans1.OutputWeight(node2)); } } }
    }

    /// <summary>
    /// Does nothing here; a page subnet overrides it to clone its reference places.
    /// </summary>
    protected virtual void cloneRefsKeepingIDs(IPNMLNet newNet) { }
    /// <summary>
    ///   Deletes all the contained elements.
    /// </summary>
    public virtual void Clear()
    {
      // Iterates over a clone because each Delete fires handlers that remove the node from _nodes
      // during the loop.
      foreach (PNMLNode node in _nodes.Clone()) node.Delete();
    }

    /// <summary>
    ///   Visits the element.
    /// </summary>
    /// <param name="visitor">The visitor.</param>
    public override void Accept(IVisitEPNML visitor) { visitor.visitNet(this); }

    public override void CopyToUsing(IPNMLNet net, PNMLBijection<PNMLElement,PNMLElement> old2new) {
      // Copies from a snapshot, since copying into this same net adds elements while the loop
      // runs. Nodes come before arcs, so endpoints are mapped first.
      foreach (PNMLElement elem in ReferredThenRefs.Clone())
        elem.CopyToUsing(net, old2new); }

    #endregion

    #region Navigation

    /// <summary>
    ///   My self and all the subnets (pages or ports) recursively contained in me,
    ///   depth first.
    /// </summary>
    public IPNMLsCountableRO<IPNMLNet> AllNets()
    {
      // Preorder: a net, then each port subnet and then each page subnet, each fully explored
      // before the next. A net with one port P holding page Q gives [net, P's subnet, Q's subnet].
      PNMLs<IPNMLNet> result = new PNMLs<IPNMLNet>();
      addAllNets(result, this);
      return result;
    }
    
    private void addAllNets(PNMLs<IPNMLNet> result, IPNMLNet net)
    {
      result.Add(net);
      foreach (IPNMLSubnetContainer subNode in net.PortsThenPages)
        addAllNets(result, subNode.Subnet);
    }

    public bool RecursivelyContainsATransition { get {
        // The loop returns on its first item, so this is just a non-empty test.
        foreach (PNMLTransition t in trans) return true;
        foreach (IPNMLSubnetContainer subNode in PortsThenPages)
          if (subNode.Subnet.RecursivelyContainsATransition) return true;
        // default(bool) is false: no transition here or in any subnet.
        return default(bool); } }
        
    public bool IsCaseSensitive { get {
        // True as soon as any place here or in any nested subnet is case sensitive; false
        // otherwise.
        foreach (PNMLPlace p in place) if (p.IsCaseSensitive) return true;
        foreach (IPNMLSubnetContainer subNode in PortsThenPages)
          if (subNode.Subnet.IsCaseSensitive) return true;
        return default(bool); } }

    /// <summary>
    ///   My transitions and the transitions in the subnets recursively contained in me,
    ///   depth first.
    /// </summary>
    public IPNMLsRO <PNMLTransition> AllTransitions()
    {
      PNMLs<PNMLTransition> result = new PNMLs<PNMLTransition>();
      addAllTransitions(result, this);
      return result;
    }

    private void addAllTransitions(PNMLs<PNMLTransition> result,
                                          IPNMLNet net)
    {
      // Same depth-first order as AllNets, with each net's own transitions added before those of
      // its subnets.
      result.AddRange(net.trans);
      foreach (IPNMLSubnetContainer subNode in net.PortsThenPages)
        addAllTransitions(result, subNode.Subnet);
    }

    /// <summary>
    ///   My places and the places in the subnets recursively contained in me,
    ///   depth first.
    /// </summary>
    public IPNMLsRO<PNMLPlace> AllPlaces()
    {
      PNMLs<PNMLPlace> result = new PNMLs<PNMLPlace>();
      addAllPlaces(result, this);
      return result;
    }

    private void addAllPlaces(PNMLs<PNMLPlace> result, IPNMLNet net)
    {
      foreach (PNMLPlace place in net.place) result.Add(place);
      foreach (IPNMLSubnetContainer subNode in net.PortsThenPages)
        addAllPlaces(result, subNode.Subnet);
    }
    
    /// <summary>
    ///   My nodes and the nodes in the subnets recursively contained in me,
    ///   depth first.
    /// </summary>
    public IPNMLsRO<PNMLNode> AllNodes()
    {
      PNMLs<PNMLNode> result = new PNMLs<PNMLNode>();
      addAllNodes(result, this);
      return result;
    }

    private void addAllNodes(PNMLs<PNMLNode> result, IPNMLNet net)
    {
      foreach (PNMLNode node in net.Nodes) result.Add(node);
      foreach (IPNMLSubnetContainer subNode in net.PortsThenPages)
        addAllNodes(result, subNode.Subnet);
    }

    #endregion

    #region IPNMLSelectable
    /// <summary>
    /// A new selection over all nodes and all three arc kinds is built on every access.
    /// </summary>
    public IPNMLSelection ContentAsSelection {
      get {
        IPNMLSelection res = new PNMLSelection(this);
        res.AddRange(ReferredThenRefsWithVirtual);
        return res; } }

    /// <summary>
    /// Both get and set work through a fresh content selection, so the center comes from what the
    /// net contains rather than from a stored field.
    /// </summary>
    public override Point Center {
      get { return ContentAsSelection.Center; }
      set { ContentAsSelection.Center = value; } }
    #endregion
  }
}
