/*
 * Defines predicates over read-only net selections and ways to combine them. Every property
 * answers through Applies, and the static helpers run one property over the content selection of
 * each net that AllNets returns for a document. The concrete properties wrap a delegate, look for
 * a place with a marking and no postset, negate one member, or combine a list of members with
 * short-circuiting and or or. Local properties derive Applies from CounterExample and hold exactly
 * when no counterexample is returned.
 */
using PNML;
using PNML.Collections;

namespace PNMLProperties {
    public static class General {
        /// <summary>
        /// Returns false at the first net where prop fails; a document with no nets gives true.
        /// </summary>
        public static bool AppliesEverywhere(PNMLProperty prop, PNMLDocument doc) {
            foreach (IPNMLNet net in doc.AllNets()) {
                if (!prop.Applies(net.ContentAsSelection))
                    return false;
            }
            return true;
        }
        /// <summary>
        /// Returns true at the first net where prop holds; a document with no nets gives false.
        /// </summary>
        public static bool AppliesAnywhere(PNMLProperty prop, PNMLDocument doc) {
            foreach (IPNMLNet net in doc.AllNets()) {
                if (prop.Applies(net.ContentAsSelection))
                    return true;
            }
            return false;
        }
    }
    
    public abstract class PNMLProperty : IPNMLProperty {
        public abstract bool Applies(IPNMLSelectionRO sel);
    }
    
    public class PNMLPredAsProperty : PNMLProperty {
        public PNMLPredAsProperty(PNMLPredicate<IPNMLSelectionRO> selPred) {
            // A null predicate is replaced by one that always returns false, so Applies never
            // invokes a null delegate.
            _selPred = selPred ?? fails;
        }
        public override bool Applies(IPNMLSelectionRO sel) { return _selPred(sel); }
        
        private static PNMLPredicate<IPNMLSelectionRO> fails =
            (IPNMLSelectionRO sel) => false;
        private readonly PNMLPredicate<IPNMLSelectionRO> _selPred;
    }
    
    public class PNMLHasMarkedFinalPlace : PNMLProperty {
        public override bool Applies(IPNMLSelectionRO sel) {
            foreach (PNMLRefOrPlace refOrPl in sel.RefOrPlaces) {
                PNMLPlace pl = refOrPl.MyPlace;
                // Each place reference is resolved to its place, and one place with a non-empty
                // marking and an empty postset is enough to return true.
                if (!pl.Marking.IsEmpty && pl.Postset.IsEmpty)
                    return true;
            }
            return false;
        }
    }
    
    public abstract class PNMLCompositeProperty : PNMLProperty {
        public IPNMLsRO<IPNMLProperty> Members { get { return _members; } }
        
        protected PNMLCompositeProperty(IPNMLProperty[] members) {
            // The members are copied into a collection owned by this property, so later changes to
            // the caller's array do not affect it.
            foreach(IPNMLProperty member in members)
                _members.Add(member);
        }
        private readonly IPNMLs<IPNMLProperty> _members = new PNMLs<IPNMLProperty>();
    }
    
    public class PNMLConjunctiveProperty : PNMLCompositeProperty {
        public PNMLConjunctiveProperty(IPNMLProperty[] members) : base(members){}
        public override bool Applies(IPNMLSelectionRO sel) {
            // An empty member list gives true, and evaluation stops at the first member that
            // fails.
            foreach (IPNMLProperty member in Members) {
                if (!member.Applies(sel))
                    return false;
            }
            return true;
        }
    }
    
    public abstract class PNMLLocalProperty : PNMLProperty, IPNMLLocalProperty {
        public abstract IPNMLSelection CounterExample(IPNMLSelectionRO sel);
        public override bool Applies(IPNMLSelectionRO sel) {
            // The property holds exactly when CounterExample returns null for the selection.
            return CounterExample(sel) == null;
        }
    }
    
    public class PNMLNotProperty : PNMLProperty {
        public PNMLNotProperty(IPNMLProperty member) {
            _member = member;
        }
        public override bool Applies(IPNMLSelectionRO sel) {
            return !_member.Applies(sel);
        }
        private readonly IPNMLProperty _member;
    }
    
    public class PNMLDisjunctiveProperty : PNMLCompositeProperty {
        public PNMLDisjunctiveProperty(IPNMLProperty[] members) : base(members){}
        public override bool Applies(IPNMLSelectionRO sel) {
            // An empty member list gives false, and evaluation stops at the first member that
            // holds.
            foreach (IPNMLProperty member in Members) {
                if (member.Applies(sel))
                    return true;
            }
            return false;
        }
    }
}
