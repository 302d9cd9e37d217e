/*
 * Fuses an unmarked place with the one transition that consumes it. The place must have a single
 * producer and a single consumer t, each with total count 1. t must consume only from this place,
 * must produce something but not back into the place, and everything involved must use flow arcs.
 * Reduce removes the place and t, connects each producer directly to each of t's output places,
 * and records that firing the producer now stands for firing it and then t. It stops after the
 * first fusion.
 */
using System;
using System.Linq;
using System.Collections.Specialized;
using PNML;
using PNML.Collections;
using PNMLModifiers;
using PNMLProperties;
using PNMLUtilities;

namespace PNMLReductions.Murata
{
    public class FusionOfSeriesTransitionsStep : PNMLReduction
    {
        public override bool Applies(IPNMLSelectionRO sel)
        {
            foreach (var place in sel.Places)
            {
                // A TotalCount of 1 on each side means one producing transition with one token and
                // one consuming transition with one token.
                if (place.PreDerefBag.TotalCount == 1 && place.PostDerefBag.TotalCount == 1)
                {
                    // The postset holds exactly one transition here, so One returns the consumer.
                    PNMLTransition t = place.PostDerefSet.One;

                    // Reduce applies the same flow-arc tests, so it fuses only a pair that this
                    // check accepts.
                    if (
                            t.PreDerefBag.TotalCount == 1
                            && !t.PostDerefBag.IsEmpty
                            && !t.PostDerefSet.Contains(place)
                            && place.HasOnlyFlowArcs
                            && t.HasOnlyFlowArcs
                            && place.Marking.Count == 0
                    )
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        public override StringToStringCollection Reduce(IPNMLSelection sel)
        {
            // Maps a producer's Id to the Ids it expands into; ReductionExecuter.Expand later uses
            // this map.
            var reductions = new StringToStringCollection();
            foreach(var place in sel.Places)
            {
                if (
                        place.PreDerefBag.TotalCount == 1 
                        && place.PostDerefBag.TotalCount == 1
                        && place.Marking.Count == 0
                )
                {

                    PNMLTransition t = place.PostDerefSet.One;

                    if (
                            t.PreDerefBag.TotalCount == 1
                            && !t.PostDerefBag.IsEmpty
                            && !t.PostDerefSet.Contains(place)
                            && place.HasOnlyFlowArcs
                            && t.HasOnlyFlowArcs
                    )
                    {

                        // Arcs are read from ConnectingArcs before Delete runs, and the place and
                        // t leave the selection before their arcs do.
                        sel.Remove(place);
                        foreach (PNMLTransPlaceArc arc in place.ConnectingArcs)
                        {
                            sel.Remove(arc);
                        }

                        sel.Remove(t);
                        foreach (PNMLTransPlaceArc arc in t.ConnectingArcs)
                        {
                            sel.Remove(arc);
                        }

                        foreach (var p in place.PreDerefSet)
                        {
                            foreach (var r in t.PostDerefSet)
                            {
                                // Example: the place is fed by p, and t outputs r1 and r2; this
                                // makes arcs p→r1 and p→r2, with one Connect call for each pair
                                // whatever t's output multiplicity.
                                var a = PNMLConnectHereWithType.Connect(p, r, "outflow").Arcs.One;
                                sel.Add(a);
                            }

                            var strings = new StringCollection();
                            strings.Add(p.Id);
                            strings.Add(t.Id);
                            // Expand will replace p.Id with p.Id followed by t.Id, so a firing of
                            // p in the reduced net maps back to p and then t.
                            reductions[p.Id] = strings;
                        }

                        foreach(var i in t.PostDerefBag)
                        {
                             // The place's marking is added to each output once per arc from t.
                             // Only places whose Marking.Count is 0 reach this point.
                             for(int j = 1; j <= t.PostDerefBag.Count(i); j++)
                                i.Marking.AddBag(place.Marking);
                        }

                        place.Delete();
                        t.Delete();
                        // Stops after one fusion, leaving further fusions to the fixed-point base.
                        break;
                    }
                }
            }
            return reductions;
        }

    }
}
