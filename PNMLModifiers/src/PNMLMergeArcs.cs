using System.Collections;
using System.Collections.Generic;
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    /// <summary>
    /// Merges each selected transition-place arc into another arc on the same transition-place pair
    /// that coincides with it.
    /// </summary>
    public class PNMLMergeArcs : PNMLModifier
    {
        private static PNMLTransPlaceArc arcToMergeWith(PNMLTransPlaceArc arc)
        {
            // Returns the first coinciding arc found, which may be the arc itself; callers must
            // reject that case.
            foreach (PNMLTransPlaceArc arcCand in arc.placeNode.ConnectingArcs)
                if (arc.transNode == arcCand.transNode && 
                    arc.CoincidesWith(arcCand))
                    return arcCand;

            return null;
        }

        public override bool Applies(IPNMLSelectionRO sel)
        {
            foreach (PNMLElement el in sel)
                if (el is PNMLTransPlaceArc)
                {
                    PNMLTransPlaceArc arc = (PNMLTransPlaceArc)el;

                    PNMLTransPlaceArc arccand = arcToMergeWith(arc);

                    if (arccand != null && arccand != arc)
                        return true;
                }

            return false;
        }

        public override void Apply(IPNMLSelection sel)
        {
            // This could not be a PNMLSequence, because you could be merging the second arc with the first,
            // turning the first arc the source/target of many of the same, and we do not wan to merge the same more than once.
            // Not even with the remove count, which is not allowed in Sequences.
            // This we have for both the compare candidate and the destination, irrespective of whether the destination becomes a source implicitly.
            // Thus, there cannot be a fixpoint.

            Hashtable mergeMap = new Hashtable(); // source -> destination mapping

            // All pairs are found before any change, because merging changes the token counts and
            // types that later matches depend on.
            foreach (PNMLElement el in sel)
                if (el is PNMLTransPlaceArc)
                {
                    PNMLTransPlaceArc arc = (PNMLTransPlaceArc)el;

                    PNMLTransPlaceArc arccand = arcToMergeWith(arc);

                    if (arccand != null && arccand != arc)
                        mergeMap[el] = arccand;
                }

            foreach (PNMLTransPlaceArc src in mergeMap.Keys)
            {
                PNMLTransPlaceArc tgt = (PNMLTransPlaceArc)mergeMap[src];

                // Arcs with a direction have their token weights added; for example, consuming 1
                // plus consuming 2 gives 3. Other arcs have their types combined instead.
                if (PNMLTransPlaceArc.IsDirectedChannelType(src.FullType))
                {
                    tgt.SetNrTokensConsumed(src.NrTokensConsumed + tgt.NrTokensConsumed);
                    tgt.SetNrTokensProduced(src.NrTokensProduced + tgt.NrTokensProduced);
                }
                else
                    tgt.SetFullType(PNMLTransPlaceArc.CombinedTypes(src.FullType, tgt.FullType));

                // The target replaces the source in the selection before the source is deleted, so
                // no deleted arc is left selected.
                sel.Remove(src);
                sel.Add(tgt);

                src.Delete();
            }
        }
    }
}
