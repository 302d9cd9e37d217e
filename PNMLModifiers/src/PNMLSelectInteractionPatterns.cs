/*
 * Finds groups of blocks that interact through shared places and selects them. Blocks holding a
 * selected transition are reduced to a non-overlapping set, and each remaining block is mapped to
 * the places where its arcs cross its boundary. Blocks are then pruned until each one left has
 * both shared and private boundary places. Applies reports whether such a group exists; Apply
 * replaces the selection with the shared places, the blocks and their boundary places.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using PNML;
using PNML.Collections;
using PNMLUtilities;

namespace PNMLModifiers
{
    public class PNMLSelectInteractionPatterns : PNMLModifier
    {
        [PNMLFactoryParameter(1)]
        public PNMLSelectInteractionPatterns()
        {
        }

        protected static IPNMLMapping<IPNMLs<PNMLPlace>, IPNMLMapping<PNMLBlock, IPNMLs<PNMLPlace>>>
            interactionPatternsDirectlyIn(IPNMLSelectionRO sel)
        {
            var ret = new PNMLMapping<IPNMLs<PNMLPlace>, IPNMLMapping<PNMLBlock, IPNMLs<PNMLPlace>>>();
            // Candidate blocks are those containing a selected transition; the non-overlapping
            // selector thins this set before the other selected elements are added back.
            IPNMLSelection blocksGE1TR = new PNMLSelection(sel.Net);
            foreach
                (var b in sel.Blocks)
                if
                    (!b.Members.Only(sel).Transitions
                     .IsEmpty)
                    blocksGE1TR.Add(b);
            maxNonOverlapSelector.Apply(blocksGE1TR);
            foreach (var n in sel) if (!(n is PNMLBlock)) blocksGE1TR.Add(n);
            //.................................................................
            {
                var patterns = interactionPatternBlocks(blocksGE1TR);
                if (patterns.Domain.IsEmpty) return ret;
                //---------------------------------------------------------
                IPNMLs<PNMLPlace> sharedPlaces;
                // Pruning repeats because dropping a block can turn a shared place into a private
                // one. Example: A{p,q}, B{q,r}, C{s} share only q; C has no shared place and is
                // dropped, the next pass drops nothing, and A and B remain.
                for (;;)
                {
                    var blocksByPlace = patterns.Converse();
                    sharedPlaces = new PNMLs<PNMLPlace>();
                    var toberemoved = new PNMLs<PNMLBlock>();
                    foreach (var i in blocksByPlace.Domain)
                        if (!blocksByPlace.Of(i).IsSingleton)
                            sharedPlaces.Add(i);
                    foreach (var b in patterns.Domain)
                    {
                        int c1 = 0, c2 = 0;
                        foreach (var p in patterns.Of(b))
                            if (sharedPlaces.Contains(p)) c1++;
                            else c2++;
                        // A block is dropped when all or none of its boundary places are shared.
                        if (c1 == 0 || c2 == 0) toberemoved.Add(b);
                    }
                    if (toberemoved.IsEmpty) break;
                    foreach (var b in toberemoved) patterns.SetOf(b, null);
                }
                // The result holds at most one entry, and only when at least two blocks survive.
                if (!patterns.Domain.IsEmpty && !patterns.Domain.IsSingleton)
                    ret.SetOf(sharedPlaces, (IPNMLMapping<PNMLBlock, IPNMLs<PNMLPlace>>) patterns);
                return ret;
            }
        }

        private static IPNMLMapping<PNMLBlock, IPNMLs<PNMLPlace>>
            interactionPatternBlocks(IPNMLSelectionRO sel)
        {
            var ret = new PNMLMapping<PNMLBlock, IPNMLs<PNMLPlace>>();
            foreach (var n in sel.Nodes)
            {
                var b = n as PNMLBlock;
                if (b == null) continue;
                var s = interfacePlaces(b.Members);
                if (!s.IsEmpty) ret.SetOf(b, s);
            }
            return ret;
        }

        private static IPNMLs<PNMLPlace> interfacePlaces(IPNMLSelectionRO sel)
        {
            var ret = new PNMLs<PNMLPlace>();
            // Looks at the trans-place arcs on the contour of the members and keeps the place end
            // of each arc whose transition or place lies outside the members.
            foreach
                (PNMLTransPlaceArc a in
                     PNML.From<PNMLNode>.ToSelection(sel.Nodes).Contour.Arcs)
                if (!sel.Contains(a.transNode) ||
                    !sel.Contains(a.placeNode)) {
                var p = a.placeNode as PNMLPlace;
                if (p != null) ret.Add(p);
            }
            return ret;
        }

        public override bool Applies(IPNMLSelectionRO sel)
        {
            return !interactionPatternsDirectlyIn(sel).Domain.IsEmpty;
        }

        public override void Apply(IPNMLSelection sel)
        {
            var ni = interactionPatternsDirectlyIn(sel);
            // Shared places are added first, then each block followed by its boundary places.
            sel.Clear();
            foreach (var p in ni.Domain.Unnest()) sel.Add(p);
            foreach (var niofI in ni.Range)
            foreach (var b in niofI.Domain)
            {
                sel.Add(b);
                foreach (var p in niofI.Of(b)) sel.Add(p);
            }
        }

        /// <summary>
        /// One selector instance is shared by all instances of this class.
        /// </summary>
        private static IPNMLModifier maxNonOverlapSelector
            = new PNMLSelectMaximalNonOverlapping();
    } // class PNMLSelectInteractionPatterns
}
