/*
 * Collects the transitions that break the free-choice shape, so an empty result means none was
 * found. Each transition is checked on its input places, on every transition that shares one of
 * those places, and on its output places. Any violation adds it to a new selection, which then
 * replaces the original contents, and Add can be reached several times for one transition.
 */
using System;
using System.Collections.Generic;
using PNMLModifiers;
using PNML;

namespace PNMLClassChecks
{
    public class FreeChoiceCheck : ReturningEmptySelection
    {
        public override void Apply(IPNMLSelection sel)
        {
            IPNMLSelection newSel = new PNMLSelection(sel.Net);
            foreach (PNMLTransition trans in sel.Transitions)
            {
                foreach (PNMLPlace place in trans.PreDerefBag)
                {
                    // An input place that is joined to this transition by more than one arc flags
                    // the transition.
                    if (trans.PreDerefBag.Count(place) > 1)
                        newSel.Add(trans);
                    else
                    {
                        foreach (PNMLTransition trans2 in place.PostDerefBag)
                        {
                            if (place.PostDerefBag.Count(trans2) > 1)
                                newSel.Add(trans);
                            else
                                foreach (PNMLPlace place2 in trans2.PreDerefBag)
                                {
                                    if (trans2.PostDerefBag.Count(place2) > 1)
                                    {
                                        newSel.Add(trans);
                                    }
                                    else
                                    {
                                        // trans2 shares an input place with trans, so each input
                                        // place of trans2 must also feed trans exactly once, and a
                                        // missing or repeated place flags trans.
                                        if (trans.PreDerefBag.Count(place2) != 1)
                                        {
                                            newSel.Add(trans);
                                        }
                                    }
                                }
                        }
                    }
                }
                foreach (PNMLPlace place in trans.PostDerefBag)
                    if (trans.PostDerefBag.Count(place) > 1)
                        newSel.Add(trans);
            }
            sel.Clear();
            sel.AddRange(newSel);
        }
    }
}
