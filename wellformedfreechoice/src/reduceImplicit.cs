using System;
using PNMLModifiers;
using PNML;
using PNMLClassChecks; //Checks (Comparison Checks)
using PNMLProperties; //IPNMLProperty

namespace wellformedfreechoice
{
    /// <summary>
    /// This class reduces implicit components from a given PNML-net.
    /// </summary>
    /// 
    /// <remarks>
    /// Pls note the distinction. Implicit here refers to implicit places and transitions per the formal
    /// definition used in the scientific literature, and not with whether a place or transition is implicitly
    /// represented in the graph. 
    /// </remarks>
    public class reduceImplicit : PNMLModifier
    {
        /// <summary>
        /// Property applies if there are implicit places or transitions.
        /// </summary>
        public override bool Applies(IPNMLSelectionRO sel)
        {
            // Tries first the reduction for whichever kind of node is more numerous, and falls
            // back to the other only when the first finds nothing to remove.
            bool placesFirst;
            IPNMLModifier op;
            if (sel.Transitions.Count > sel.Places.Count)
            {
                op = new reduceImplicitTransitions();
                placesFirst = false;
            }
            else
            {
                op = new reduceImplicitPlaces();
                placesFirst = true;
            }
            if (op.Applies(sel))
            {
                return true;
            }
                
            else
            {
                // The first choice found nothing, so the answer rests on the other kind alone.
                if (placesFirst)
                    op = new reduceImplicitTransitions();
                else
                    op = new reduceImplicitPlaces();
                return op.Applies(sel);
            }
        }

        /// <summary>
        /// Applies reduction of implicit places and transitions.
        /// </summary>
        public override void Apply(IPNMLSelection sel)
        {
            // Makes the same choice as Applies, so that Apply performs the reduction Applies
            // reported.
            bool placesFirst;
            IPNMLModifier op;
            if (sel.Transitions.Count > sel.Places.Count)
            {
                op = new reduceImplicitTransitions();
                placesFirst = false;
            }
            else
            {
                op = new reduceImplicitPlaces();
                placesFirst = true;
            }
            // Each reducer removes one node per call, so a single call here removes one place or
            // one transition.
            if (op.Applies(sel))
                op.Apply(sel);
            else
            {
                if (placesFirst)
                    op = new reduceImplicitTransitions();
                else
                    op = new reduceImplicitPlaces();
                op.Apply(sel);
            }
        }
    }
}
