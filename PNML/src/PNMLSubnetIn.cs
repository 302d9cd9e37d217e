/*
 * A net nested inside a container node, either a page or a port, from which it takes its document,
 * name and description. Its ID comes from the document when it is built. It also keeps its own
 * list of reference places (pins). PageArcTo and CanHaveRefTo decide which targets a page's subnet
 * may connect to: places in the net holding the page, or places inside a sibling port's subnet.
 * Cloning copies the whole document and finds this subnet again by ID.
 */
using System;
using PNML.Collections;

namespace PNML {
  /// <summary>
  ///   <para>A subnet: either in a page or a port.</para>
  /// </summary>
  public abstract class PNMLSubnetIn<P>
    : PNMLNet, IPNMLSubnet
    where P : IPNMLSubnetContainer<P>
  {
    private readonly P _container;
    
    public override string kind { get { return "subnet"; } }
    public override string IdPrefix { get { return "sn"; } }
    public override PNMLDocument Document {
      get { return Container.Document; } }

    public override string Name {
      get { return Container.Name; }
      set { Container.Name = value; } }

    public override string Description {
      get { return Container.Description; }
      set { Container.Description = value; } }

    public P ContainerNode { get { return _container; } }
    public IPNMLSubnetContainer Container { get { return ContainerNode; } }

    private readonly string _id;
    public override string Id {
      get { return _id; }
    }

    private readonly PNMLs<PNMLReferencePlace>
      _pins = new PNMLs<PNMLReferencePlace>();
    
    protected PNMLSubnetIn(P page) : this(page, "") {}
    protected PNMLSubnetIn(P page, string id) : base() {
      // _container must be set before the ID is requested, because Document is read through
      // Container.
      _container = page; _id = Document.DocIDFor(this, id); }

    public override bool IsRecursivelyIn(IPNMLNet net) {
      // Walks upward: this subnet's container node lives in net p; the test succeeds there or is
      // repeated from p.
      IPNMLNet p = Container.Container;
      if (p == net) return true;
      return p.IsRecursivelyIn(net); }

    internal override void Add(PNMLElement elem) {
      // Reference places go only into _pins and _nodes, not through the base per-kind lists, and
      // leave both when deleted.
      if (elem is PNMLReferencePlace) {
        PNMLReferencePlace pin = (PNMLReferencePlace)elem;
        _pins.Add(pin); _nodes.Add(pin);
        {
          PNMLReferencePlace toDelete = pin;
          toDelete.Deleting += 
            b => {_pins.Remove(pin); _nodes.Remove(pin); }; }
        return; }
      base.Add(elem); }

    public override IPNMLNet Clone() {
      IPNMLNet tmp = Document.Clone(); return tmp.Document.NetByID(Id); }
        
    protected override void cloneRefsKeepingIDs(IPNMLNet newNet) {
      // Only page subnets clone pins; for a port subnet the cast gives null and nothing happens.
      PNMLSubnetIn<PNMLPage> container = newNet as PNMLSubnetIn<PNMLPage>;
      if (container == null) return;
      foreach (PNMLReferencePlace r1 in _pins) {
        // The pin's target must already exist in the new document; CloneKeepingIDs calls this
        // after places and ports.
        var target = (PNMLRefOrPlace)newNet.Document.NetElementByID(r1.Ref.Id);
        var r2 = new PNMLReferencePlace(
          r1.Center, r1.Dimension, target, container, r1.Id);
        r2.Name = r1.Name;
        r2.Description = r1.Description;
        r2.Arc.SupportPoints.Clear();
        r2.Arc.SupportPoints.AddRange(r1.Arc.SupportPoints); }
    }

    public PNMLPageHatchArc PageArcTo(PNMLRefOrPlace target) {
      PNMLSubnetIn<PNMLPage> @this = this as PNMLSubnetIn<PNMLPage>;
      // A port subnet gets null; only page subnets have page arcs.
      if (@this == null) return null;
      // Target in the net that holds the page: a direct page-place arc.
      if (canHavePinUpTo(target)) 
        return new PNMLPagePlaceArc(@this.ContainerNode, target);
      if (canHavePinThroughTo(target)) {
        // Target inside a sibling port's subnet: an existing pin whose reference lies in that same
        // subnet is reused through its arc; otherwise a page-port arc to that port is made.
        foreach (PNMLReferencePlace pin in _pins)
          if (pin.Ref != null && pin.Ref.Container == target.Container)
            return pin.Arc;
        return new PNMLPagePortArc(@this.ContainerNode, targetPortIfAny(target)); }
      throw new ArgumentException("Page arcs between the given source " +
                                  "and target are not supported."); }

    private bool canHavePinUpTo(PNMLRefOrPlace to) {
      return to.Container == this.Container.Container; }
    
    private bool canHavePinThroughTo(PNMLRefOrPlace target) {
      PNMLPort targetPort = targetPortIfAny(target);
      return targetPort != null
        && targetPort.Container == this.Container.Container; }

    private static PNMLPort targetPortIfAny(PNMLRefOrPlace target) {
      // Gives the port owning the target's subnet, or null when the target is not inside a port.
      var candidate = target.Container as PNMLSubnetIn<PNMLPort>;
      return candidate == null ? null : candidate.ContainerNode;
    }

    /// <summary>
    /// Accepts exactly the two target cases for which PageArcTo makes or reuses an arc.
    /// </summary>
    public bool CanHaveRefTo(PNMLRefOrPlace target) {
      return canHavePinUpTo(target) || canHavePinThroughTo(target); }
  }
}
