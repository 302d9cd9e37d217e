using System.Collections;
using PNML;
using PNMLModifiers;
using PNML.Collections;

namespace wellformedfreechoice
{
    /// <summary>
    /// Removes an implicit place and its connecting arcs to the net.
    /// </summary>
    /// <remarks>
    /// How does the system check whether a place is implicit or not?
    /// (1) Construct an incidence matrix for the net.
    /// (2) Convert incidence matrix M into an echechelon form E for the net,
    ///     by basis reduction with the transition matrix T.
    /// (3) For a place row x in M, x is an implicit place iff:
    /// - go through all columns in E, to see if all cells are non-negative.
    /// If yes, continue below. If no, return false.
    /// - IF x has all-positive cells, then is x a positive linear combination
    ///     of other rows. If no, return false. If yes, continue below.
    /// - IF the coefficient in x in E is negative, multiply x by (-1).
    /// - IF there are no other negative cells in x, continue below.
    ///   if at least one other negative cell, return true -> x is implicit.
    /// </remarks>
    public class reduceImplicitPlaces : PNMLModifier
    {
        protected Hashtable placemapping = new Hashtable();
        protected Hashtable transmapping = new Hashtable();

        public override bool Applies(IPNMLSelectionRO sel)
        {
            // Works only on flat selections. Any page makes the rule inapplicable.
            if (!sel.Pages.IsEmpty)
                return false;
            // Every arc endpoint must lie in the selection, or the matrix would not cover the
            // whole neighbourhood of a node.
            foreach (PNMLArc A in sel.Arcs)
                if ((!sel.Contains(A.sourceNode)) ||
                    (!sel.Contains(A.targetNode)))
                    return false;
            // Begin check if implicit places exist.
            if (sel.Places.Count > 1)
            {   
                IncidenceMatrix incmat = new IncidenceMatrix(sel);
                if (incmat.giveDependentPlaces().IsEmpty)
                    return false;
                else
                    return true;
            } else
                return false;
        }

        public override void Apply(IPNMLSelection sel)
        {
            if (! sel.Pages.IsEmpty)
                return;
            if (sel.Places.Count < 2)
            {
                return;
            }
            IncidenceMatrix incmat = new IncidenceMatrix(sel);
            string ret = "";
            // Removes only the first dependent place and then stops. The matrix is stale after a
            // removal, so repeated calls from the outer loop handle the rest.
            foreach (PNMLPlace P in incmat.giveDependentPlaces())
            {
                ret = ret + P.Id + ", ";
                //Remove the place from the selection
                sel.Remove(P);
                //Remove the arc from the selection.
                foreach (PNMLArc A in P.ConnectingArcs)
                    sel.Remove(A);
                //Remove the place from the net.
                P.Delete();
                break;
            }
        }
        
    }
}
