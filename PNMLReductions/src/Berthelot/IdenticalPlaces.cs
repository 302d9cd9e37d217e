/*
 * Finds two distinct places that have the same set of input transitions and the same set of output
 * transitions, both with only flow arcs, and deletes one of them with its arcs. The test compares
 * sets, so arc weights and markings are not considered. Applies scans ordered pairs of places and
 * stops at the first match. Reduce runs the same test for every place and keeps the other member
 * of each pair.
 */
using System;
using PNML;
using PNML.Collections;
using PNMLUtilities;
using PNMLModifiers;
using PNMLReductions;

namespace PNMLReductions.Berthelot
{
    public class IdenticalPlaces : PNMLReduction
    {
        public override bool Applies(IPNMLSelectionRO sel)
        {
            foreach (PNMLPlace place1 in sel.Places)
            {
                foreach (PNMLPlace place2 in sel.Places)
                {
                    // Ids keep a place from matching itself, and each pair is seen twice, once as
                    // (a,b) and once as (b,a).
                    if (place2.Id != place1.Id && TestIdentical(place1, place2)
                        && place1.HasOnlyFlowArcs && place2.HasOnlyFlowArcs)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        public override StringToStringCollection Reduce(IPNMLSelection sel)
        {
            // The inner loop stops once place1 is deleted, so each place is removed at most once.
            foreach (PNMLPlace place1 in sel.Places)
            {
                foreach (PNMLPlace place2 in sel.Places)
                {
                    if (place2.Id != place1.Id && TestIdentical(place1, place2)
                        && place1.HasOnlyFlowArcs && place2.HasOnlyFlowArcs)
                    {
                        // Only place1 is removed. For a matching pair (a,b), a is deleted when it
                        // is visited, and b survives together with the shared transitions.
                        sel.Remove(place1);
                        foreach (PNMLTransPlaceArc arc in place1.ConnectingArcs)
                        {
                            sel.Remove(arc);
                        }
                        place1.Delete();
                        break;
                    }
                }
            }

            return new StringToStringCollection();
        }

        /// <summary>
        /// Set equality is checked in both directions for presets and postsets. A place fed by t
        /// with weight 2 and another fed by t with weight 1 still count as identical.
        /// </summary>
        private static bool TestIdentical(PNMLPlace s, PNMLPlace r)
        {
            foreach (PNMLTransition t in s.PreDerefSet)
            {
                if (!r.PreDerefSet.Contains(t))
                {
                    return false;
                }
            }

            foreach (PNMLTransition t in r.PreDerefSet)
            {
                if (!s.PreDerefSet.Contains(t))
                {
                    return false;
                }
            }
            
            foreach (PNMLTransition t in s.PostDerefSet)
            {
                if (!r.PostDerefSet.Contains(t))
                {
                    return false;
                }
            }

            foreach (PNMLTransition t in r.PostDerefSet)
            {
                if (!s.PostDerefSet.Contains(t))
                {
                    return false;
                }
            }

            return true;
        }
    }
}
