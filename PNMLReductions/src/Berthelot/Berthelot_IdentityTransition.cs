/*
 * Wraps IdentityTransitionStep as the only modifier of a PNMLFixedPointModifier. The step looks
 * for a transition whose input places equal its output places with the same arc counts and only
 * flow arcs, and deletes it along with its arcs. Applies and Reduce share equalPrePostSet, and
 * both refuse a net with fewer than two transitions. Reduce deletes at most one transition per
 * call.
 */
using System;

using PNML;
using PNML.Collections;
using PNMLUtilities;
using PNMLModifiers;

namespace PNMLReductions.Berthelot
{
    public class IdentityTransition : PNMLFixedPointModifier
    {
        public IdentityTransition()
            : base(new PNMLModifier[] 
            { 
                new IdentityTransitionStep()
            })
        {
        }
    }

    /// <summary>
    /// Removes a transition whose input places and output places are the same set, each place
    /// losing as many tokens as it gains, meaning firing it changes nothing.
    /// </summary>
    public class IdentityTransitionStep : PNMLReduction
    {
        public override bool Applies(IPNMLSelectionRO sel)
        {
			// The count is taken from the whole net, not the selection, so a net with only one
			// transition is never reduced even when that transition matches.
			if (sel.Net.trans.Count < 2)
			{
				return false;
			}
			
			foreach (PNMLTransition t in sel.Transitions)
            {
                if (equalPrePostSet(t))
                {
                    return true;
                }
            }

            return false;
        }
		
	    private static bool equalPrePostSet(PNMLTransition t)
	    {
            // Checks each input place's count against the output side: pre bag {p,p} with post bag
            // {p,p} passes, while pre {p} with post {p,p} fails on the counts.
            foreach (PNMLPlace p in t.PreDerefSet)
            {
                if (!t.PostDerefSet.Contains(p) || t.PreDerefBag.Count(p) != t.PostDerefBag.Count(p))
                {
                    return false;
                }
            }

            // The first loop only covers input places, so this loop rejects an output place that
            // is not also an input.
            foreach (PNMLPlace p in t.PostDerefSet)
            {
                if (!t.PreDerefSet.Contains(p))
                {
                    return false;
                }
            }

            // Matching sets are not enough: any arc that is not a flow arc rejects the transition.
            return t.HasOnlyFlowArcs;
	    }

		public override StringToStringCollection Reduce(IPNMLSelection sel)
        {
			if (sel.Net.trans.Count < 2)
			{
				return null;
			}
				
            foreach (PNMLTransition t in sel.Transitions)
            {
                if (equalPrePostSet(t))
                {
                    sel.Remove(t);
                    // The arcs are read from t.ConnectingArcs before t.Delete() runs.
                    foreach (PNMLTransPlaceArc arc in t.ConnectingArcs)
                    {
                         sel.Remove(arc);
                    }
                    t.Delete();

                    // Returns after the first removal, so each call deletes at most one
                    // transition; null here differs from the empty collection returned when
                    // nothing matched.
                    return null;
                }
            }

            return new StringToStringCollection();
        }

    }
}
