using System;
using System.Collections.Generic;
using PNML;
using PNML.Collections;
using PNMLModifiers;

namespace wellformedfreechoice
{
    /// <summary>
    /// Removes an implicit transition and its connecting arcs from the net.
    /// 
    /// <remarks>
    /// How does the system check whether a transition is implicit or not?
    /// (1) Construct an incidence matrix for the net.
    /// (2) Convert incidence matrix M into an echechelon form E for the net,
    ///     by basis reduction with the transition matrix T.
    /// (3) For a transition column y in M, y is an implicit transition iff:
    /// * go through all rows in E, to see if all cells are non-negative.
    /// If yes, continue below. If no, return false.
    /// * IF y has all-positive cells, then is y a positive linear combination
    ///     of other columns. If no, return false. If yes, continue below.
    /// * IF the coefficient in y in E is negative, multiply y by (-1).
    /// * IF there are no other negative cells in y, continue below.
    ///   if at least one other negative cell, return true -> y is implicit.
    /// </remarks>
    /// </summary>
    public class reduceImplicitTransitions : PNMLModifier
    {

        public override bool Applies(IPNMLSelectionRO sel)
        {
            if (!sel.Pages.IsEmpty)
                return false;
            foreach (PNMLArc A in sel.Arcs)
                if ((!sel.Contains(A.sourceNode))
                    || (!sel.Contains(A.targetNode)))
                    return false;
            // Begin check if implicit transitions exist.
            if (sel.Transitions.Count > 1)
            {
                IncidenceMatrix incmat = new IncidenceMatrix(sel);
                if (incmat.giveDependentTransitions().IsEmpty)
                    return false;
                else
                {
                    return true;
                }
            }
            else
                return false;
        }

        public override void Apply(IPNMLSelection sel)
        {
            if (!sel.Pages.IsEmpty)
                return;
            // Ends early when any arc has an endpoint outside the selection, which matches the
            // check in Applies.
            foreach (PNMLTransPlaceArc A in sel.Arcs)
                if ((!sel.Contains(A.transNode))
                    || (!sel.Contains(A.placeNode)))
                    return;
            if ((sel.Transitions.IsEmpty) 
              || (sel.Transitions.IsSingleton))
                return;
            IncidenceMatrix incmat = new IncidenceMatrix(sel);
            string ret = "";
            foreach (PNMLTransition T in incmat.giveDependentTransitions())
            {
                ret = ret + T.Id + ", ";
                //Remove the transition from the selection
                sel.Remove(T);
                //Remove the arc from the selection.
                foreach (PNMLArc A in T.ConnectingArcs)
                    sel.Remove(A);
                //Remove the transition from the net.
                T.Delete();
                // Removes one transition and then stops, because the incidence matrix no longer
                // matches the net after a removal.
                break;
            }
        }
    }
}
