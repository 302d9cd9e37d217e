/*
 * Finds two distinct transitions with equal input and output multisets and deletes one of them
 * with its arcs. Candidates are reached through places: for each transition, the transitions that
 * consume from each of its input and output places are compared with it. seqplaces is shared by
 * both loops and by all transitions, so in one call each place's consumers are examined only from
 * the first transition that reaches that place. TestIdentical compares counts in both directions,
 * so a place that appears in only one of the two bags fails the test.
 */
using System;

using PNML;
using PNML.Collections;
using PNMLUtilities;
using PNMLModifiers;

namespace PNMLReductions.Berthelot
{
    public class IdenticalTransition : PNMLReduction
    {
        public override bool Applies(IPNMLSelectionRO sel)
        {
            // Marks places whose consuming transitions have already been compared. It lives for
            // the whole call, not per transition.
            var seqplaces = new PNMLs<PNMLPlace>();
            foreach (PNMLTransition transition in sel.Transitions)
            {
                foreach (PNMLPlace place in transition.PreDerefSet)
                {
                    if (!seqplaces.Contains(place))
                    {
                        // If t and u both consume from p, u is found here while p is scanned as an
                        // input of t.
                        foreach (PNMLTransition transition2 in place.PostDerefSet)
                        {
                            if (transition2.Id != transition.Id && TestIdentical(transition2, transition)
                                && transition2.HasOnlyFlowArcs && transition.HasOnlyFlowArcs)
                            {
								return true;
                            }
                        }

                        seqplaces.Add(place);
                    }
                }

                foreach (PNMLPlace place in transition.PostDerefSet)
                {
                    if (!seqplaces.Contains(place))
                    {
                        // For an output place, the candidates are the transitions that consume
                        // from it, not the ones that produce into it.
                        foreach (PNMLTransition transition2 in place.PostDerefSet)
                        {
                            if (transition2.Id != transition.Id && TestIdentical(transition2, transition))
                            {
								return true;
                            }
                        }

                        seqplaces.Add(place);
                    }
                }
            }

            return false;
        }

        public override StringToStringCollection Reduce(IPNMLSelection sel)
        {
            var seqplaces = new PNMLs<PNMLPlace>();
            foreach (PNMLTransition transition in sel.Transitions)
            {
                foreach (PNMLPlace place in transition.PreDerefSet)
                {
                    if (!seqplaces.Contains(place))
                    {
                        foreach (PNMLTransition transition2 in place.PostDerefSet)
                        {
                            // In Reduce this input-place branch also requires flow-only arcs.
                            if (transition2.Id != transition.Id && TestIdentical(transition2, transition)
                                && transition2.HasOnlyFlowArcs && transition.HasOnlyFlowArcs)
                            {
                                // The outer transition is deleted and transition2 is kept. No
                                // break follows, so scanning goes on through the remaining places
                                // and later transitions in the same call.
                                sel.Remove(transition);
                                foreach (PNMLTransPlaceArc arc in transition.ConnectingArcs)
                                {
                                    sel.Remove(arc);
                                }
                                transition.Delete();
                            }
                        }

                        seqplaces.Add(place);
                    }
                }

                foreach (PNMLPlace place in transition.PostDerefSet)
                {
                    if (!seqplaces.Contains(place))
                    {
                        foreach (PNMLTransition transition2 in place.PostDerefSet)
                        {
                            if (transition2.Id != transition.Id && TestIdentical(transition2, transition)
                                && transition2.HasOnlyFlowArcs && transition.HasOnlyFlowArcs
                            )
                            {
                                sel.Remove(transition);
                                foreach (PNMLTransPlaceArc arc in transition.ConnectingArcs)
                                {
                                    sel.Remove(arc);
                                }
                                transition.Delete();
                            }
                        }

                        seqplaces.Add(place);
                    }
                }
            }

            return new StringToStringCollection();
        }

        /// <summary>
        /// The input side reads counts from PreRefBag while iterating PreDerefBag; the output side
        /// uses PostDerefBag throughout. Example: t consuming p twice and u consuming p once gives
        /// counts 1 and 2, so the result is false.
        /// </summary>
        private static bool TestIdentical(PNMLTransition t, PNMLTransition u)
        {
            foreach (PNMLPlace s in t.PreDerefBag)
            {
                // Convert.ToBoolean on a bool returns the same value, so this is a plain count
                // comparison.
                if (!Convert.ToBoolean(u.PreRefBag.Count(s) == t.PreRefBag.Count(s)))
                {
                    return false;
                }
            }

            // The reverse pass catches a place that only u consumes: its count in t is 0 against
            // at least 1 in u.
            foreach (PNMLPlace s in u.PreDerefBag)
            {
                if (!Convert.ToBoolean(t.PreRefBag.Count(s) == u.PreRefBag.Count(s)))
                {
                    return false;
                }
            }

            // Output multiplicities must match as well: t producing r twice and u producing r once
            // fails here.
            foreach (PNMLPlace s in t.PostDerefBag)
            {
                if (!Convert.ToBoolean(u.PostDerefBag.Count(s) == t.PostDerefBag.Count(s)))
                {
                    return false;
                }
            }

            foreach (PNMLPlace s in u.PostDerefBag)
            {
                if (!Convert.ToBoolean(t.PostDerefBag.Count(s) == u.PostDerefBag.Count(s)))
                {
                    return false;
                }
            }

            return true;
        }
    }
}
