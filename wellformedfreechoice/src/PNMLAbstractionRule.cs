using System;
using System.Collections.Generic;
using PNMLModifiers;
using PNML;
using PNML.Collections;

namespace wellformedfreechoice
{
    /// <summary>
    /// The Abstraction rule, applied on free-choice nets.
    ///
    /// <para>
    /// A transition t1 with only one pre-place p of which p has only t1 as post.
    /// </para>
    /// <para>
    /// For all transitions in the pre of p,
    /// Add the post-arcs of t1 to the transition.
    /// (and also add initial markings of p to each post-place).
    /// Remove the (p, t1) arcs and t1.
    /// </para>
    /// </summary>
    public class PNMLAbstractionRule : PNMLIfPropertyHolds
    {
        /// <summary>
        /// Applies the step only to free-choice nets, and repeats it until a fixed point.
        /// </summary>
        public PNMLAbstractionRule() : base(
            new PNMLClassChecks.FreeChoiceCheck(),
            new PNMLFixedPointModifier(new wellformedfreechoice.PNMLAbstractionRuleStep()))
            {
            }
    }

    /// <summary>
    /// The abstraction rule modifier.
    /// </summary> 
    public class PNMLAbstractionRuleStep : PNMLModifier
    {
        public override void Apply(IPNMLSelection sel)
        {
            if (!sel.Pages.IsEmpty)
                return;
            PNMLs<PNMLTransition> transDeleted =
                new PNMLs<PNMLTransition>();
            foreach (PNMLTransition tran in sel.Transitions)
            {
                PNMLPlace preP = giveSinglePrePlace(tran);
                if (preP != null)
                {
                    
                    // Every producer of p is connected directly to every output place of t, and
                    // p's marking is added to each output place once.
                    foreach (PNMLTransPlaceArc inArc in preP.InputArcs)
                    {
                        foreach (PNMLTransPlaceArc outArc in tran.OutputArcs)
                        {
                            sel.Add( PNMLConnectHereWithType.Connect(outArc.placeNode, inArc.transNode, "outflow").Arcs.One );
                        }
                    }
                    foreach (PNMLTransPlaceArc outArc in tran.OutputArcs)
                        outArc.placeNode.MyPlace.Marking.AddBag(preP.Marking);
                    //delete inarcs.
                    foreach (PNMLArc arc in preP.ConnectingArcs)
                        sel.Remove(arc);
                    //delete preplace.
                    sel.Remove(preP);
                    preP.Delete();
                    foreach (PNMLArc arc in tran.ConnectingArcs)
                        sel.Remove(arc);
                    transDeleted.Add(tran);
                    // Handles one transition per call, because the removals change the sets being
                    // enumerated.
                    break;
                }                
            }
            string ret = "";
            foreach (PNMLTransition T in transDeleted)
            {
                ret = ret + T.Id + ", ";
                //Remove the transition from the selection
                sel.Remove(T);
                //Remove the transition from the net.
                T.Delete();
            }
        }

        public override bool Applies(IPNMLSelectionRO sel)
        {
            if (!sel.Pages.IsEmpty)
                return false;
            foreach (PNMLTransition t in sel.Transitions)
                if (giveSinglePrePlace(t) != null)
                    return true;
            return false;
        }
        /// <summary>
        /// Tests for the premises of the abstraction rule and 
        /// gives the single pre-place shared by the transition.
        /// </summary>
        private PNMLPlace giveSinglePrePlace(PNMLTransition t)
        {
            // The premises are: t has outputs, t has one input place p, p has only t after it, p
            // has at least one producer, and only flow arcs are involved.
            if (t.PostDerefSet.IsEmpty) return null; // post(t) != 0 condition
            if (! t.HasOnlyFlowArcs) return null;
            IPNMLsRO<PNMLPlace> preSet = t.PreDerefSet;
            if (!preSet.IsSingleton) return null; // p, |p| = {t1} condition
            PNMLPlace P = preSet.One.MyPlace;
            if (! P.HasOnlyFlowArcs) return null;
            int preCountP = P.PreDerefBag.TotalCount;
            int postCountP = P.PostDerefBag.TotalCount;
            if (preCountP <= 0 || postCountP != 1) return null;  // P(place) has no pre. P(place) has more than one post.
            // *p -> p
            IPNMLsRO<PNMLTransition> preP = P.PreDerefSet;
            IPNMLsRO<PNMLPlace> postT = t.PostDerefSet;
            // for every t1 in *p, t1* !ic p*
            foreach (PNMLTransition t1 in preP)
            {
                // Refuses when a producer of p already feeds an output place of t, since the new
                // arc would duplicate it.
                foreach (PNMLPlace pNeq in t1.PostDerefSet)
                    // if post-t1 includes any of the posts of t than fail.
                    if (postT.Contains(pNeq)) return null;
            }
            // (p t)^w condition over (p t) ic C implicitly exists
            // since t and p are connected.
            return P;
        }
    }
}
