/*
 * Represents an arc between a transition and a place or place reference, whose behaviour is set by
 * a type string. The flow types inflow, outflow and biflow carry counts of tokens consumed and
 * produced. Inhibitor, reset and every other string carry no counts; the other strings are read as
 * a store's set of the letters C, R, U and D. SetFullType keeps the counts consistent with the
 * type and then has the transition enforce its constraints, while the count setters may in turn
 * switch between flow types.
 */
using System;
using PNML.Collections;
using PNMLUtilities;

namespace PNML
{
    public sealed class PNMLTransPlaceArc : PNMLProcessHatchArc, IPNMLPlaceArc
    {
        #region Initialization

        private readonly PNMLTransition _transNode;
        private readonly PNMLRefOrPlace _placeNode;
        private int _nrTokensConsumed;
        private int _nrTokensProduced;
        private string _fullType;
        /// <summary>
        /// True while the type is inflow, outflow or biflow; the count setters do nothing while it
        /// is false.
        /// </summary>
        private bool _hasFlowType;

        public PNMLTransPlaceArc(string fullType,
                                 PNMLTransition transNode, PNMLRefOrPlace placeNode)
            : base(transNode, placeNode)
        {
            _transNode = transNode;
            _placeNode = placeNode;
            
            // Defaults depend on the place: a store place starts the arc with the empty type and
            // no counts, and any other place with an outflow producing one token. The requested
            // type replaces the default only if the place allows it.
            _hasFlowType = placeNode.MyPlace.IsStore ? false : true;
            _nrTokensConsumed = placeNode.MyPlace.IsStore ? 0 : 0;
            _nrTokensProduced = placeNode.MyPlace.IsStore ? 0 : 1;
            _fullType = placeNode.MyPlace.IsStore ? "" : "outflow";

            if (_transNode == null || _placeNode == null)
                return;

            if (CanSetFullType(fullType))
                SetFullType(fullType);

            // Registration comes after the type is settled, so both nodes see the arc with its
            // final type.
            this.placeNode.OnAddedArc(this);
            this.transNode.OnAddedArc(this);
        }
        public PNMLTransPlaceArc(string fullType, PNMLTransition transNode,
                                 PNMLRefOrPlace placeNode, string id)
                : base(transNode, placeNode, id)
        {
            _transNode = transNode;
            _placeNode = placeNode;

            _hasFlowType = placeNode.MyPlace.IsStore ? false : true;
            _nrTokensConsumed = placeNode.MyPlace.IsStore ? 0 : 0;
            _nrTokensProduced = placeNode.MyPlace.IsStore ? 0 : 1;
            _fullType = placeNode.MyPlace.IsStore ? "" : "outflow";

            if (_transNode == null || _placeNode == null)
                return;

            if (CanSetFullType(fullType))
                SetFullType(fullType);

            this.placeNode.OnAddedArc(this);
            this.transNode.OnAddedArc(this);
        }

        public PNMLTransition transNode { get { return _transNode; } }
        public PNMLRefOrPlace placeNode { get { return _placeNode; } }
        #endregion

        #region Overrides of PNMLProcessHatchArc

        public override string kind
        {
            // Store types read as "store arc" and the rest as the type plus " arc"; the empty type
            // counts as a store type here.
            get { return IsStoreType(FullType) ? "store arc" : FullType + " arc"; }
        }

        public override string IdPrefix
        {
            get { return "ar"; }
        }

        public void AdjustTypeToStoredness()
        {
            if (placeNode.MyPlace.IsStore)
            {
                SetFullType("");
                return;
            }
            SetFullType("outflow");
        }

        public override int NrTokensConsumed
        {
            get { return _nrTokensConsumed; }
        }

        public void SetNrTokensConsumed(int value)
        {
            if (_nrTokensConsumed == value)
                return;

            // Only flow-typed arcs have counts. A positive count on an outflow turns it into a
            // biflow if the place permits, a zero count on a biflow turns it back into an outflow,
            // and an inflow refuses zero. If the type switch is refused, the count is left
            // unchanged. For example, an outflow producing 2 that is set to consume 3 becomes a
            // biflow: SetFullType copies 2 into the consumed count and the last line raises it to
            // 3.
            if (!_hasFlowType) return;
            switch (FullType)
            {
                case "outflow":
                    if (value > 0)
                    {
                        if (!CanSetFullType("biflow")) return;
                        SetFullType("biflow");
                        if (FullType != "biflow") return;
                    }
                    break;

                case "biflow":
                    if (value == 0)
                    {
                        if (!CanSetFullType("outflow")) return;
                        SetFullType("outflow");
                        if (FullType != "outflow") return;
                    }
                    break;

                case "inflow":
                    if (value == 0)
                        return;
                    break;
            }
            _nrTokensConsumed = value;
        }
        public override int NrTokensProduced
        {
            get { return _nrTokensProduced; }
        }

        // analogous to SetNrTokensConsumed
        public void SetNrTokensProduced(int value)
        {
            if (_nrTokensProduced == value)
                return;

            // Mirrors SetNrTokensConsumed with inflow and outflow swapped; here the type switch
            // calls SetFullType without consulting CanSetFullType first.
            if (!_hasFlowType) return;
            switch (_fullType)
            {
                case "inflow":
                    if (value > 0)
                    {
                        SetFullType("biflow");
                        if (FullType != "biflow") return;
                    }
                    break;

                case "biflow":
                    if (value == 0)
                    {
                        SetFullType("inflow");
                        if (FullType != "inflow") return;
                    }
                    break;

                case "outflow":
                    if (value == 0)
                        return;
                    break;
            }
            _nrTokensProduced = value;
        }

        public override string FullType { get { return _fullType; } }

        #endregion

        #region IPNMLPlaceArc Members
        public static bool IsStoreType(string arcFullType)
        {
            // Any string other than the five named flow, inhibitor or reset types counts as a
            // store type, including the empty string.
            switch (arcFullType)
            {
                case "inflow":
                case "outflow":
                case "biflow":
                case "inhibitor":
                case "reset":
                    return false;
            }
            return true;
        }
        public static bool IsDirectedChannelType(string arcFullType)
        {
            switch (arcFullType)
            {
                case "inflow":
                case "outflow":
                case "biflow":
                    return true;
            }
            return false;
        }

        // returns the opposite flow direction if applicable
        public static string OppositeFullType(string arcFullType)
        {
            // Swaps inflow and outflow; biflow and every other type come back unchanged.
            switch (arcFullType)
            {
                case "inflow":
                    return "outflow";
                case "outflow":
                    return "inflow";
            }
            return arcFullType;
        }
        public static string WithAspect(string arcType, char arcTypeAspect, bool wanted)
        {
            // Rebuilds a store type in C, R, U, D order with one letter set or cleared, so ("RU",
            // 'C', true) gives "CRU" and ("CRU", 'R', false) gives "CU". Letters outside these
            // four are dropped, and non-store types are returned untouched.
            if (!IsStoreType(arcType)) { return arcType; }

            var result = new System.Text.StringBuilder("");
            foreach (char c in "CRUD")
            {
                if (c == arcTypeAspect)
                {
                    if (wanted) { result.Append(c); }
                    continue;
                }
                if (arcType.IndexOf(c) > -1) { result.Append(c); }
            }
            return result.ToString();
        }
        private static bool isConsumptiveType(string arcFullType)
        {
            // Reset counts as consuming alongside inflow and biflow, so combining reset with
            // outflow yields biflow.
            switch (arcFullType)
            {
                case "inflow":
                case "biflow":
                case "reset":
                    return true;
            }
            return false;
        }
        private static bool isProductiveType(string arcFullType)
        {
            switch (arcFullType)
            {
                case "outflow":
                case "biflow":
                    return true;
            }
            return false;
        }

        public static string CombinedTypes(string arcFullType1, string arcFullType2)
        {
            // can something be combined with erased nothing?
            if (arcFullType1 == "none") { return arcFullType2; }
            if (arcFullType2 == "none") { return arcFullType1; }

            // store semantises
            // should be CRUD set union so it should be commutative
            if (IsStoreType(arcFullType1) && IsStoreType(arcFullType2))
            {
                // The union is built in fixed CRUD order, so "CR" with "RD" gives "CRD" in either
                // argument order.
                var result = new System.Text.StringBuilder("");
                foreach (char c in "CRUD")
                {
                    if (arcFullType1.IndexOf(c) > -1 || arcFullType2.IndexOf(c) > -1)
                    {
                        result.Append(c);
                    }
                }
                return result.ToString();
            }
            // if not identical stringwise then at least one contains an 1-input adjacent arc
            bool isConsumptive = isConsumptiveType(arcFullType1) ||
                                 isConsumptiveType(arcFullType2);
            // Inflow with outflow gives biflow, and a store type with inflow gives inflow. When
            // neither side consumes or produces, as with two inhibitors or a store type with an
            // inhibitor, the first argument is returned.
            bool isProductive = isProductiveType(arcFullType1) |
                                isProductiveType(arcFullType2);
            if (isConsumptive && isProductive) return "biflow";
            if (isConsumptive) return "inflow";
            if (isProductive) return "outflow";
            return arcFullType1;
        }


        public bool CanSetFullType(string arcType)
        {
            // The decision rests entirely with the place node, and SetFullType does not check it,
            // so callers ask here first.
            return placeNode.CanChangeAdjacentArcTypeTo(arcType);
        }

        public void SetFullType(string newType)
        {
            if (_fullType == newType)
                return;

            // The flag is set before the switch, so the inflow and outflow cases raise the count
            // to 1 only when it is below 1: a biflow consuming 3 that becomes an inflow keeps 3
            // and drops its produced count to 0.
            _hasFlowType = true;
            switch (newType)
            {
                case "inflow":
                    _nrTokensProduced = 0;
                    if (!_hasFlowType || _nrTokensConsumed < 1)
                        _nrTokensConsumed = 1;
                    break;
                case "outflow":
                    _nrTokensConsumed = 0;
                    if (!_hasFlowType || _nrTokensProduced < 1)
                        _nrTokensProduced = 1;
                    break;
                case "biflow":
                    // Converting to biflow carries the existing count to both sides, so an inflow
                    // consuming 3 becomes a biflow consuming and producing 3, and a non-flow arc
                    // starts at 1 and 1.
                    switch (_fullType)
                    {
                        case "inflow":
                            _nrTokensProduced = _nrTokensConsumed;
                            break;
                        case "outflow":
                            _nrTokensConsumed = _nrTokensProduced;
                            break;
                        default:
                            _nrTokensConsumed = 1;
                            _nrTokensProduced = 1;
                            break;

                    }
                    break;

                default:
                    // A non-flow type clears the flag and both counts, so the count setters ignore
                    // the arc from then on.
                    _hasFlowType = false;
                    _nrTokensConsumed = 0;
                    _nrTokensProduced = 0;
                    _fullType = newType;
                    break;
            }
            _fullType = newType;
            transNode.EnforceConstraints();
        }
        #endregion

        #region Implementation of IDocumentCopyable

        public override void CopyToUsing(IPNMLNet net,
                                         PNMLBijection<PNMLElement, PNMLElement> old2new)
        {
            if (old2new.Of(this) != null || old2new.Original(this) != null)
                return;

            // Both end nodes are copied first so their images exist in old2new; if either has
            // none, no arc is created.
            transNode.CopyToUsing(net, old2new);
            var transition = old2new.Of(_transNode) as PNMLTransition;
            if (transition == null)
                return;

            placeNode.CopyToUsing(net, old2new);
            var placeOrRef = old2new.Of(_placeNode) as PNMLRefOrPlace;
            if (placeOrRef == null)
                return;
            // warning this is really a place here, overriding higher-level
            // CopyNameCommentTo and CopyToUsing:      

            var copy = new PNMLTransPlaceArc(FullType, transition, placeOrRef);
            old2new.SetOf(this, copy);
            copy.Name = Name;
            copy.Description = Description;

            // Counts are written straight to the fields, bypassing the setters and their type
            // switching, so they match the original even if the constructor kept the place's
            // default type.
            copy._nrTokensConsumed = _nrTokensConsumed;
            copy._nrTokensProduced = _nrTokensProduced;
            copy.SupportPoints.AddRange(SupportPoints);
        }
        #endregion
    }
}
