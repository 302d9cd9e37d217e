/*
 * Declares the contracts of a Petri net model: named, deletable objects that grow into elements,
 * arcs, nets and subnets, plus selections, token bags, actors and a visitor. Most collection-like
 * contracts come in pairs, a read-only RO side and a WO side for changes, joined by an empty
 * interface that extends both. Objects reach a visitor through Accept, and whole structures are
 * copied with CopyToUsing or CopyFrom, which share a bijection between originals and copies.
 * Random choices among tokens take an IUniform01RandomGenerator from the caller rather than
 * holding one.
 */
using System.Drawing;
using PNML.Collections;

namespace PNML
  {
  /// <summary>
  /// Raised when a deletable object is deleted; the argument is the object itself.
  /// </summary>
  public delegate void DeletingEventHandler(IDeletable obj);

  public interface IDeletable
    { void Delete();
      bool Deleted { get; }
      /// <summary>
      /// Handlers receive the object itself, so one handler can be attached to many objects and
      /// still tell them apart.
      /// </summary>
      event DeletingEventHandler Deleting;
    }

  public interface INamed
    { string Name { get; set; }
    }

  public interface IRecursivelyClearable
    { void RecursivelyClear();
    }

  /// <summary>
  /// CloneTo gives the actor's counterpart in another document, matching the CloneTo methods of the
  /// place and timed markings that copy state between documents.
  /// </summary>
  public interface IPNMLActor
    { PNMLRole Role { get; }
      string Name { get; }
      IPNMLActor CloneTo(PNMLDocument doc);
    }

  /// <summary>
  /// Current, MoveNext and Reset, together with GetEnumerator on the enumerable, satisfy the C#
  /// foreach pattern without implementing IEnumerable.
  /// </summary>
  public interface IPNMLActorEnumerator
    { IPNMLActor Current { get; }
      bool MoveNext();
      void Reset();
    }

  public interface IPNMLActorEnumerable
    { IPNMLActorEnumerator GetEnumerator();
    }

  /// <summary>
  /// Acts as the predicate that RemoveSomeMatchIfNext in the timed marking uses to choose which
  /// pending job to remove.
  /// </summary>
  public interface IPNMLJobSpec
    { bool Matches(PNMLJob job);
    }

  /// <summary>
  /// Combines deletion and naming with layout and copying, so every model object can be moved,
  /// visited and copied the same way.
  /// </summary>
  public interface IPNMLObject : IDeletable, INamed
    { string kind { get; }
      string Id { get; }
      string Description { get; set; }
      PNMLDocument Document { get; }
      Point Center { get; set; }
      /// <summary>
      /// Offset takes a displacement, while the Center setter places the object at an absolute
      /// point.
      /// </summary>
      void Offset(Point dxy);
      /// <summary>
      /// IVisitEPNML has one method per kind, so Accept lets a visitor be reached by the object's
      /// own kind rather than by the static type of the reference.
      /// </summary>
      void Accept(IVisitEPNML visitor);
      /// <summary>
      /// CopyTo copies into net without a shared bijection; CopyToUsing is the form to use when
      /// several objects are copied together and their references must point to the copies.
      /// </summary>
      void CopyTo(IPNMLNet net);
      /// <summary>
      /// old2new collects original-to-copy pairs so that each element is copied once and references
      /// can be resolved to the copies.
      /// </summary>
      void CopyToUsing(IPNMLNet net, PNMLBijection<PNMLElement,PNMLElement> old2new);
      string ToString();
    }

  /// <summary>
  /// Container is the net that holds the element, and ConnectedElements is read-only, so changes to
  /// connections go through the net or the element itself.
  /// </summary>
  public interface IPNMLElement : IPNMLObject
    { string IdPrefix { get; }
      IPNMLNet Container { get; }
      bool HasPosition { get; }
      IPNMLsRO<PNMLElement> ConnectedElements { get; }
    }

  /// <summary>
  /// Token counts are given separately for consumption and production; SupportPoints and the two
  /// adjacent points describe the drawn path between sourceNode and targetNode.
  /// </summary>
  public interface IPNMLArc : IPNMLElement
    { string FullType { get; }
      PNMLNode sourceNode { get; }
      PNMLNode targetNode { get; }
      int NrTokensConsumed { get; }
      int NrTokensProduced { get; }
      Points SupportPoints { get; }
      Point SourceAdjacentPoint { get; }
      Point TargetAdjacentPoint { get; }
      bool CoincidesWith(IPNMLArc arc);
    }

  /// <summary>
  /// Each of these three arc kinds exposes its non-transition end typed to its own kind, so callers
  /// need no cast.
  /// </summary>
  public interface IPNMLPageArc : IPNMLArc
    { PNMLPage pageNode { get; }
    }

  public interface IPNMLPlaceArc : IPNMLArc
    { PNMLRefOrPlace placeNode { get; }
    }

  public interface IPNMLPortArc : IPNMLArc
    { PNMLPort portNode { get; }
    }

  public interface IPNMLHollow
    { IPNMLSelectionRO Members { get; }
    }

  /// <summary>
  /// The All... methods return IPNMLsRO, while the lowercase members such as place and trans are
  /// countable.
  /// </summary>
  public interface IPNMLNet : IPNMLObject
    { IPNMLsCountableRO<IPNMLNet> AllNets();
      IPNMLsRO<PNMLNode> AllNodes();
      IPNMLsRO<PNMLPlace> AllPlaces();
      IPNMLsRO<PNMLTransition> AllTransitions();
      /// <summary>
      /// Only arcs between transitions and places; ArcsWithVirtual gives every arc.
      /// </summary>
      IPNMLsCountableRO<PNMLTransPlaceArc> arc { get; }
      IPNMLsCountableRO<PNMLArc> ArcsWithVirtual { get; }
      void Clear();
      IPNMLNet Clone();
      IPNMLSelection ContentAsSelection { get; }
      /// <summary>
      /// Returns the same kind of bijection that CopyToUsing fills, so callers can map each
      /// original element in elems to its copy.
      /// </summary>
      PNMLBijection<PNMLElement,PNMLElement> CopyFrom(IPNMLsRO<PNMLElement> elems);
      Size Dimension { get; set; }
      int Height { get; }
      bool IsCaseSensitive { get; }
      bool IsEmpty { get; }
      bool IsRecursivelyIn(IPNMLNet net);
      IPNMLsCountableRO<PNMLNode> Nodes { get; }
      /// <summary>
      /// Ports come before pages in this sequence.
      /// </summary>
      IPNMLsCountableRO<IPNMLSubnetContainer> PortsThenPages { get; }
      PNMLEnumerable<PNMLElement> ReferredThenRefsWithVirtual { get; }
      IPNMLsCountableRO<PNMLPage> page { get; }
      IPNMLsCountableRO<PNMLPlace> place { get; }
      IPNMLsCountableRO<PNMLPort> port { get; }
      bool RecursivelyContainsATransition { get; }
      IPNMLsCountableRO<PNMLElement> ReferredThenRefs { get; }
      IPNMLsCountableRO<PNMLTransition> trans { get; }
      IPNMLsCountableRO<PNMLPagePlaceArc> pagePlaceArc { get; }
      IPNMLsCountableRO<PNMLPagePortArc> pagePortArc { get; }
      int Width { get; }
    }

  public interface IPNMLSubnet : IPNMLNet
    { IPNMLSubnetContainer Container { get; }
    }

  public interface IPNMLSubnetContainer : IPNMLElement
    { IPNMLSubnet Subnet { get; }
    }

  /// <summary>
  /// P is the container type itself, so net is typed to the concrete container.
  /// </summary>
  public interface IPNMLSubnetContainer<P> : IPNMLSubnetContainer
    where P : IPNMLSubnetContainer<P>
    { PNMLSubnetIn<P> net { get; }
    }

  /// <summary>
  /// Lets a caller hand over a way to get a selection on demand instead of a fixed selection.
  /// </summary>
  public delegate IPNMLSelection IPNMLSelectionProvider();

  /// <summary>
  /// Every query here that returns IPNMLSelection gives a new selection; Only, Except and With
  /// combine it with another set, and Above, Below, LeftOf and RightOf take a distance d.
  /// </summary>
  public interface IPNMLSelectionRO : IPNMLsRO<PNMLElement>, IPNMLEnumerable<PNMLElement>
    { IPNMLNet Net { get; }
      IPNMLSelection CloneTo(IPNMLNet net);
      IPNMLSelection Clone();
      IPNMLSelection Only(IPNMLsRO<PNMLElement> sel);
      IPNMLSelection Except(IPNMLsRO<PNMLElement> sel);
      IPNMLSelection With(IPNMLsRO<PNMLElement> sel);
      IPNMLSelection Satisfying(PNMLPredicate<PNMLElement> crit);
      PNMLDocument AsDocument { get; }
      Point Center { get; set; }
      PNMLNode NearestNode(Point xy);
      bool HasPosition { get; }
      Rectangle BoundingBox { get; }
      Rectangle BoundingBoxMargined { get; }
      IPNMLSelection Above(int d);
      IPNMLSelection Below(int d);
      IPNMLSelection LeftOf(int d);
      IPNMLSelection RightOf(int d);
      IPNMLSelection WithEndPoints { get; }
      IPNMLSelection ConnectingArcsWithVirtual { get; }
      bool IsResizable { get; }
      IPNMLsCountableRO<PNMLNode> Nodes { get; }
      IPNMLsCountableRO<PNMLArc> ArcsWithVirtual { get; }
      IPNMLsCountableRO<PNMLElement> NodesThenArcsWithVirtual { get; }
      IPNMLsCountableRO<PNMLTransition> Transitions { get; }
      IPNMLsCountableRO<PNMLRefOrPlace> RefOrPlaces { get; }
      IPNMLsCountableRO<PNMLPlace> Places { get; }
      IPNMLsCountableRO<PNMLPage> Pages { get; }
      IPNMLsCountableRO<PNMLPort> Ports { get; }
      IPNMLsCountableRO<PNMLBlock> Blocks { get; }
      IPNMLsCountableRO<IPNMLSubnetContainer> PortsThenPages { get; }
      IPNMLsCountableRO<PNMLTransPlaceArc> Arcs { get; }
      IPNMLSelection Contour { get; }
      IPNMLSelection Closure(PNMLConverter<PNMLElement,IPNMLEnumerable<PNMLElement>> newNodes);
      IPNMLSelection WeaklyConnectedClosure { get; }
      IPNMLsRO<IPNMLSelection> WeaklyConnectedComponents { get; }
      IPNMLSelection Map(PNMLConverter<PNMLElement,IPNMLEnumerable<PNMLElement>> perElement);
      IPNMLSelection PreSet { get; }
      IPNMLSelection PostSet { get; }
    }

  /// <summary>
  /// Changes the selection and its members in place, unlike the RO queries, which return new
  /// selections.
  /// </summary>
  public interface IPNMLSelectionWO : IPNMLsWO<PNMLElement>
    { void Offset(Point dxy);
      /// <summary>
      /// factor is a PointF, so the horizontal and vertical scales can differ.
      /// </summary>
      void Scale(Point center, PointF factor);
      void Delete();
      void RemoveDeleted();
    }

  public interface IPNMLSelection : IPNMLSelectionRO, IPNMLSelectionWO
    {
    }

  public interface IPNMLTokenEnumerator
    { PNMLTokenContent Current { get; }
      bool MoveNext();
      void Reset();
    }

  public interface IPNMLTokenEnumerable
    { IPNMLTokenEnumerator GetEnumerator();
      /// <summary>
      /// gen supplies the randomness when several tokens are combined into one.
      /// </summary>
      PNMLTokenContent Merged(PNMLUtilities.IUniform01RandomGenerator gen);
    }

  /// <summary>
  /// Any takes a random generator, while One takes none; Cased narrows the bag to tokens of a
  /// single case.
  /// </summary>
  public interface IPNMLTokenBagRO : IPNMLTokenEnumerable
    { int Count { get; }
      bool IsEmpty { get; }
      IPNMLTokenBagRO Cased(PNMLCase tokenCase);
      PNMLTokenContent Any(PNMLUtilities.IUniform01RandomGenerator gen);
      PNMLTokenContent One();
      PNMLTokenContent SomeTokenWithCase(PNMLCase tokenCase);
      IPNMLTokenBag Clone();
    }

  /// <summary>
  /// The removal methods mirror the RO picks: RemoveAny and RemoveAnyWithCase draw with a
  /// generator, RemoveOne does not.
  /// </summary>
  public interface IPNMLTokenBagWO
    { void Clear();
      void ClearCased();
      void Add(PNMLTokenContent token);
      void AddBag(IPNMLTokenBag b);
      PNMLTokenContent RemoveAny(PNMLUtilities.IUniform01RandomGenerator gen);
      PNMLTokenContent RemoveOne();
      PNMLTokenContent RemoveAnyWithCase(PNMLCase tokenCase, PNMLUtilities.IUniform01RandomGenerator gen);
      /// <summary>
      /// Returns whether the token was found and removed.
      /// </summary>
      bool RemoveIfPresent(PNMLTokenContent token);
      void RemoveBag(IPNMLTokenBag b);
    }

  public interface IPNMLTokenBag : IPNMLTokenBagRO, IPNMLTokenBagWO
    {
    }

  /// <summary>
  /// Marks the nodes that can stand for either kind in a workflow: places and transitions.
  /// </summary>
  public interface IPNMLPlaceOrTransition
    {
    }

  /// <summary>
  /// Offers one method per concrete kind, plus visit for any PNMLObject and visitNet for nets
  /// reached through IPNMLNet.
  /// </summary>
  public interface IVisitEPNML
    { void visit(PNMLObject obj);
      void visitNet(IPNMLNet net);
      void visitArc(PNMLArc arc);
      void visitPlace(PNMLPlace place);
      void visitReferencePlace(PNMLReferencePlace refplace);
      void visitTransition(PNMLTransition trans);
      void visitPage(PNMLPage page);
      void visitPort(PNMLPort page);
      void visitBlock(PNMLBlock page);
      void visitInPage(PNMLInPage inPage);
      void visitComment(PNMLComment comment);
      void visitRole(PNMLRole role);
    }

  /// <summary>
  /// The return value signals whether the half firing was applied.
  /// </summary>
  public delegate bool PNMLHalfFiringApplier(PNMLHalfFiring hf);
  }
