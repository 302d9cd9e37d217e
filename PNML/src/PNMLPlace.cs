using System;
using PNML.Observation;
using PNMLUtilities;
using PNML.Collections;


namespace PNML
{
    /// <summary>
    /// PNML basic place.
    /// See Figure 1b.
    /// </summary>
    public sealed class PNMLPlace : PNMLRefOrPlace, IPNMLPlaceOrTransition
    {
        #region Attributes

        private bool _isStore;
        private bool _isCaseSensitive;

        #endregion

        #region Identifier keys

        public override string kind
        {
            get
            {
                // The kind key follows the current storedness, so it changes whenever IsStore is
                // set.
                if (IsStore)
                    return "store";
                return "place";
            }
        }

        public override string IdPrefix
        {
            get { return "pl"; }
        }

        #endregion

        #region PNMLPlace properties

        /// <summary>
        /// Whether this place stores tokens rather than counting them.
        /// Changing the storedness of a place may cause case-sensitivity to be reset,
        /// and also markings to be cleared if that makes sense given the new storedness.<para />
        /// Also, <see cref="PNMLTransPlaceArc"/>s adjacent to this place which are not
        /// <see cref="PNMLReferenceArc"/>s may have their type changed to comply with
        /// any new storedness.
        /// </summary>
        public bool IsStore
        {
            get
            {
                return _isStore;
            }
            set
            {
                // Returning early on an unchanged value keeps the marking and adjacent arcs
                // untouched when nothing changes.
                if (_isStore == value) return;
                _isStore = value;
                if (!CanHaveCase)
                    IsCaseSensitive = false;
                // A store cannot hold tokens, so turning a place into a store empties its marking;
                // turning it back leaves the marking empty.
                if (!CanHaveTokens)
                    Marking.Clear();
                // since any adjacent arc could have any case, we must respect their changed storedness
                foreach (PNMLTransPlaceArc arc in ConnectingArcsInclRefs)
                {
                    // Arcs through references are included because their type must also match the
                    // storedness of the underlying place.
                    arc.AdjustTypeToStoredness();
                }
            }
        }

        public bool CanHaveCase
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Sets or gets whether this place contains tokens partitioned into cases,
        /// if and only if and only if tokens are allowed and this action is allowed.
        /// If cases are not allowed, then yes all tokens in this place appear to be case-insensitive.<para />
        /// Also, <see cref="PNMLTransPlaceArc"/>s adjacent to this place which are not
        /// <see cref="PNMLReferenceArc"/>s will have their constraints changed to comply
        /// with any new case-sensitivity.
        /// </summary>
        public bool IsCaseSensitive
        {
            get { return _isCaseSensitive; }
            set
            {
                // The comparison uses the effective value, but the raw value is stored;
                // CanHaveCase is always true here, so both are the same.
                bool effective = value && CanHaveCase;
                if (effective == IsCaseSensitive)
                    return;
                _isCaseSensitive = value;
                // since any adjacent arc could have any case, we must respect their changed case-sensitivitty
                foreach (PNMLArc arc in ConnectingArcsWithVirtual)
                {
                    // Both ends are checked because a connecting arc may run from or to this
                    // place.
                    PNMLNode[] nodes = { arc.sourceNode, arc.targetNode };
                    foreach (PNMLNode node in nodes)
                    {
                        // Only transitions carry constraints that depend on case-sensitivity;
                        // places at the other end are skipped.
                        if (node is PNMLTransition)
                            ((PNMLTransition)node).EnforceConstraints();
                    }
                }
            }
        }

        public bool CanHaveTokens
        {
            get { return !IsStore; }
        }

        /// <summary>
        /// This place's set of tokens, in general a bag of bags.
        /// </summary>
        public IPNMLTokenBag Marking
        {
            // The marking lives in the document's game state, keyed by this place, so a place must
            // belong to a document before Marking is read.
            get { return Document.GameState.PlaceMarking[this]; }
        }

        #endregion 

        #region Constructors

        public PNMLPlace(bool isStore, bool isCaseSensitive, System.Drawing.Point center, System.Drawing.Size size, IPNMLNet parent)
            : base(center, size, parent)
        {
            // Case-sensitivity is set before storedness so that the IsStore setter sees the final
            // case setting when it adjusts arcs.
            IsCaseSensitive = isCaseSensitive;
            IsStore = isStore;
            Deleting += new DeletingEventHandler(onDelete);
        }

        public PNMLPlace(bool isStore, bool isCaseSensitive, 
            System.Drawing.Point center, System.Drawing.Size size, IPNMLNet parent, string id)
            : base(center, size, parent, id)
        {
            IsCaseSensitive = isCaseSensitive;
            IsStore = isStore;
            Deleting += new DeletingEventHandler(onDelete);
        }

        private void onDelete(IDeletable d)
        {
            // The handler unsubscribes itself so a second deletion event does not clear the
            // marking again.
            Deleting -= new DeletingEventHandler(onDelete);
            // A place already detached from its document has no marking to clear.
            if (Document != null)
                Document.GameState.PlaceMarking[this].Clear();
        }

        #endregion

        #region Visitable interface

        public override void Accept(IVisitEPNML visitor)
        {
            visitor.visitPlace(this);
        }

        public override void CopyToUsing(IPNMLNet net, PNMLBijection<PNMLElement, PNMLElement> old2new)
        {
            // An element already mapped, either as a source or as a copy, is skipped so repeated
            // or cyclic copying creates each place once.
            if (old2new.Of(this) != null || old2new.Original(this) != null) 
                return;
            PNMLPlace result = new PNMLPlace(IsStore, IsCaseSensitive, Center, Dimension, net);
            // The mapping is recorded before the remaining properties are copied, so later copies
            // can find this place.
            old2new.SetOf(this, result);
            result.Dimension = Dimension;
            result.Name = Name;
            result.Description = Description;
            // The copied place gets the tokens of this place added to its own marking, which is
            // empty when it is first created.
            result.Document.GameState.PlaceMarking[result].AddBag(Document.GameState.PlaceMarking[this]);
        }

        #endregion

        #region IPNMLPlaceOrTransition Members

        /// <summary>
        /// If this node has exactly one predecessor and one successor transition,
        /// that both are identical, then this function returns that transition,
        /// otherwise it returns null.  This requires this node to have no inhibitor
        /// or reset arcs and no reference (place or transition) pointing to it.
        /// </summary>
        public PNMLTransition CapacityFor
        {
            get
            {
            
                // Inhibitor and reset arcs depend on this place's exact content, so such a place
                // cannot be treated as a capacity.
                if (!ConnectingArcsFor("inhibitor").IsEmpty) return null;
                if (!ConnectingArcsFor("reset").IsEmpty) return null;
                // If this place is referenced in any manner, removing it will cause
                // trouble as to where to put its predecessors and successors.
                if (!ReferringRefs.IsEmpty) return null;
                PNMLTransition result = null;
                var predecessors = PreDerefBag;
                // A predecessor with multiplicity above one, or a second distinct predecessor,
                // disqualifies the place, as does any successor differing from it.
                foreach (PNMLTransition prede in predecessors)
                {
                    if (predecessors.Count(prede) != 1)
                        return null;
                    if (result != null)
                        return null;
                    IPNMLBagRO<PNMLTransition> successors = PostDerefBag;
                    foreach (PNMLTransition succe in successors)
                    {
                        if (!ReferenceEquals(succe, prede))
                            return null;
                        if (successors.Count(succe) != 1)
                            return null;
                        if (result != null)
                            return null;
                        result = succe;
                    }
                }
                // Null is returned when there are no predecessors or no successors, because result
                // is only set inside the inner loop.
                return result;
            }
        }

        #endregion

        #region Class-specific overriders

        public override PNMLPlace MyPlace
        {
            get { return this; }
        }

        /// <summary>
        /// A place has no recursive constructions.
        /// </summary>
        public override IPNMLsRO<PNMLRefOrPlace> RecRef
        {
            get { return new PNMLs<PNMLRefOrPlace>(); }
        }

        #endregion

        #region Abstract overriders

        /// <summary>
        /// Whether the arc of this type can be added to this place.
        /// Not garantuaneed to be the same as ReferencePlace.canChangeAdjacentArcTypeTo(IPNMLArcType arcType), because it
        /// depends on the current bind of a PNMLCapaRef, for instance.
        /// </summary>
        /// <param name="arcType">The arc type to check validity to add.</param>
        /// <returns>True iff an arc of this type can be added.</returns>
        public override bool CanChangeAdjacentArcTypeTo(string arcType)
        {
            // The arc type must agree with storedness: store arcs only on stores, and non-store
            // arcs only on ordinary places.
            return IsStore == PNMLTransPlaceArc.IsStoreType(arcType);
        }

        #endregion
    }
}
