/*
 * Exercises the editing modifiers of PNMLModifiers on small nets built with the shared helpers:
 * deleting, duplicating, connecting, extending, changing arc kinds, flags, tokens, support points,
 * merging and wrapping in blocks. Modifiers are combined through wrappers: PNMLEachElementModifier
 * for every selected element, the primary-element wrappers for one provided element, and the
 * conditional And and Or modifiers. Many tests also check Applies, including that it turns false
 * once the work is done or the input does not fit.
 */
using System.Drawing;
using System.Linq;
using PNML;
using PNML.Collections;
using PNMLModifiers;
using Xunit;
using static Modifiers.Tests.TestHelpers;

namespace Modifiers.Tests
{
    public class EditingTests
    {
        [Fact]
        public void DeleteTakesTheArcsAlongAndEmptiesTheSelection()
        {
            // Deleting t removes both of its arcs, p1 and p2 stay, and the selection passed in
            // ends up empty.
            var doc = Chain(out var p1, out var t, out var p2);
            var sel = Sel(t);
            new PNMLDelete().Apply(sel);
            Assert.True(sel.IsEmpty);
            Assert.Equal(new[] { "p1", "p2" }, doc.ContentAsSelection.Nodes.L().Select(n => n.Name));
            Assert.True(doc.ContentAsSelection.Arcs.IsEmpty);
        }

        [Fact]
        public void DuplicateSelectsTheCopies()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            var sel = doc.ContentAsSelection;
            // Duplicating the whole net doubles places to 4 and arcs to 4. The selection then
            // holds only the copies, 2 places and 2 arcs, and none of the originals.
            new PNMLDuplicate().Apply(sel);
            Assert.Equal(4, doc.place.Count);
            Assert.Equal(4, doc.ContentAsSelection.Arcs.Count);
            Assert.False(sel.Contains(p1) || sel.Contains(t));
            Assert.Equal(2, sel.Places.Count);
            Assert.Equal(2, sel.Arcs.Count);
        }

        static IPNMLModifier ConnectHere(PNMLElement primary)
        {
            PNMLProvider<PNMLElement> prim = () => primary;
            // The combination must leave only the primary selected after connecting, as the next
            // test asserts.
            return new PNMLConditionalAndModifier(new PNMLWithDeselectedPrimaryModifier(new PNMLConnectHere(prim)), new PNMLSelectPrimary(prim));
        }

        [Fact]
        public void ConnectHereLinksTheSelectionToThePrimaryAndSelectsIt()
        {
            var doc = new PNMLDocument();
            var p = doc.P(0, 0); var t = doc.T(100, 0); var q = doc.P(0, 100);
            var sel = Sel(p, q, t);
            // p and q become the preset of t, and the selection ends up as t alone.
            ConnectHere(t).Apply(sel);
            Assert.Equal(new PNMLElement[] { t }, sel.L());
            Assert.Equal(new PNMLNode[] { p, q }, t.PresetNodes.L());
            // A selection of p with t is refused once p is already connected to t.
            Assert.False(ConnectHere(t).Applies(Sel(p, t)));
            // two places are joined through a new transition
            var r = doc.P(200, 100);
            // Connecting place q to place r puts a new transition between them, with q before it
            // and r after it.
            ConnectHere(r).Apply(Sel(q, r));
            var between = doc.ContentAsSelection.Transitions.L().Single(x => x != t);
            Assert.Equal(new PNMLNode[] { q }, between.PresetNodes.L());
            Assert.Equal(new PNMLNode[] { r }, between.PostsetNodes.L());
        }

        [Fact]
        public void ExtendAddsTheDualNodeBehindEachNode()
        {
            var doc = new PNMLDocument();
            var t = doc.T(0, 0); var p = doc.P(0, 100);
            var sel = Sel(t, p);
            // Each selected node gets one new node of the other kind after it: t gets a place and
            // p gets a transition. Neither gains a preset, and the selection moves to the new
            // nodes.
            new PNMLExtendWithDuals().Apply(sel);
            var newPlace = t.PostsetNodes.L().Single();
            var newTrans = p.PostsetNodes.L().Single();
            Assert.IsType<PNMLPlace>(newPlace);
            Assert.IsType<PNMLTransition>(newTrans);
            Assert.True(t.PresetNodes.IsEmpty && p.PresetNodes.IsEmpty);
            Assert.True(sel.Contains(newPlace) && sel.Contains(newTrans) && !sel.Contains(t));
        }

        [Fact]
        public void InvertFlowAndArcKindsChangeTheArcType()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            var inArc = p1.ConnectingArcs.L().Single(); var outArc = p2.ConnectingArcs.L().Single();
            // Inverting turns p1's inflow arc into outflow and p2's outflow arc into inflow, so p2
            // becomes t's preset.
            new PNMLEachElementModifier(new PNMLInvertArcFlow()).Apply(doc.ContentAsSelection);
            Assert.Equal(new[] { "outflow", "inflow" }, new[] { inArc.FullType, outArc.FullType });
            Assert.Equal(new PNMLNode[] { p2 }, t.PresetNodes.L());

            var toInhibitor = new PNMLTestedOnPrimaryModifier(new PNMLEachElementModifier(new PNMLChangeChannelArcType("inhibitor")), () => inArc);
            toInhibitor.Apply(Sel(inArc, outArc));
            Assert.Equal(new[] { "inhibitor", "inhibitor" }, new[] { inArc.FullType, outArc.FullType });
            // Once both arcs are inhibitor, the same modifier no longer applies to inArc.
            Assert.False(toInhibitor.Applies(Sel(inArc)));
            // store arcs take no channel kind, only store aspects
            var store = new PNMLPlace(true, false, new Point(100, 100), S, doc);
            var storeArc = new PNMLTransPlaceArc("R", t, store);
            Assert.False(new PNMLEachElementModifier(new PNMLChangeChannelArcType("biflow")).Applies(Sel(storeArc)));
            // Only the store arc takes the aspect: R becomes CR with creator, then nonreader
            // leaves C, and the channel arc inArc stays inhibitor.
            new PNMLEachElementModifier(new PNMLChangeStoreArcAspect("creator")).Apply(Sel(storeArc, inArc));
            Assert.Equal("CR", storeArc.FullType);
            new PNMLEachElementModifier(new PNMLChangeStoreArcAspect("nonreader")).Apply(Sel(storeArc));
            Assert.Equal("C", storeArc.FullType);
            Assert.Equal("inhibitor", inArc.FullType);
        }

        [Fact]
        public void FlagsAndTokensAreSetOnTheElementsThatTakeThem()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            var all = doc.ContentAsSelection;
            IPNMLModifier Each(PNMLElementModifier m) => new PNMLEachElementModifier(m);
            Each(new PNMLSetTimedness(true)).Apply(all);
            Each(new PNMLSetXorness(true)).Apply(all);
            Assert.True(t.IsTimed && t.IsXor);
            // Setting xor to true again is refused once it is already set.
            Assert.False(Each(new PNMLSetXorness(true)).Applies(all));
            Each(new PNMLSetTimedness(false)).Apply(all);
            Each(new PNMLSetXorness(false)).Apply(all);
            Assert.False(t.IsTimed || t.IsXor);

            // Adding one token to all, then one more to p1, gives p1 2 and p2 1. Removing one from
            // all gives 1 and 0, and removing from p2 is refused once it is empty.
            Each(new PNMLSetNrOfTokens(1)).Apply(all);
            Each(new PNMLSetNrOfTokens(1)).Apply(Sel(p1));
            Assert.Equal(new[] { 2, 1 }, new[] { p1.Marking.Count, p2.Marking.Count });
            Each(new PNMLSetNrOfTokens(-1)).Apply(all);
            Assert.Equal(new[] { 1, 0 }, new[] { p1.Marking.Count, p2.Marking.Count });
            Assert.False(Each(new PNMLSetNrOfTokens(-1)).Applies(Sel(p2)));

            Each(new PNMLSetCaseSensitivity(true)).Apply(Sel(p2));
            Assert.True(p2.IsCaseSensitive && !p1.IsCaseSensitive);
            // Once p2 is case sensitive, it refuses a token.
            Assert.False(Each(new PNMLSetNrOfTokens(1)).Applies(Sel(p2)));
            Each(new PNMLSetCaseSensitivity(false)).Apply(all);
            Assert.False(p2.IsCaseSensitive);

            Each(new PNMLSetStoreness(true)).Apply(Sel(p1));
            // Making p1 a store empties its marking and turns its arc into a store type.
            Assert.True(p1.IsStore && p1.Marking.IsEmpty);
            Assert.True(PNMLTransPlaceArc.IsStoreType(p1.ConnectingArcs.L().Single().FullType));
            Each(new PNMLSetStoreness(false)).Apply(all);
            Assert.False(p1.IsStore);
        }

        [Fact]
        public void SupportPointsAreAddedAndRemoved()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            var arc = p1.ConnectingArcs.L().Single();
            var at = new Point(50, 20);
            // The index provider answers the current point count, so each add appends: first (50,
            // 20), then (70, 20).
            var addPoint = new PNMLOnPrimaryModifier(new PNMLAddSupportPoint(() => at, (a, pt) => a.SupportPoints.Count), () => arc);
            addPoint.Apply(doc.ContentAsSelection);
            at = new Point(70, 20);
            addPoint.Apply(doc.ContentAsSelection);
            Assert.Equal(new[] { new Point(50, 20), new Point(70, 20) }, arc.SupportPoints.L());
            // The removal index provider answers 1, and the point removed is (50, 20).
            new PNMLOnPrimaryModifier(new PNMLRemoveSupportPoint(a => 1), () => arc).Apply(Sel(arc));
            Assert.Equal(new[] { new Point(70, 20) }, arc.SupportPoints.L());
            var deletePoints = new PNMLEachElementModifier(new PNMLRemoveSupportPoints());
            deletePoints.Apply(doc.ContentAsSelection);
            Assert.Equal(0, arc.SupportPoints.Count);
            // With no points left, removing all points no longer applies.
            Assert.False(deletePoints.Applies(doc.ContentAsSelection));
        }

        [Fact]
        public void NormalizeDropsNearAndStraightPointsAndKeepsTheLast()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            var arc = p1.ConnectingArcs.L().Single();
            foreach (var pt in new[] { new Point(0, 50), new Point(50, 51), new Point(100, 50), new Point(100, 100) })
                arc.SupportPoints.Add(pt);
            // Of the four points, only (50, 51) is dropped with the 2 by 2 size; it lies one unit
            // off the line between its neighbours. A second run then has nothing to do.
            var normalize = new PNMLEachElementModifier(new PNMLNormalizeSupportPoints(() => new Size(2, 2)));
            Assert.True(normalize.Applies(Sel(arc)));
            normalize.Apply(Sel(arc));
            Assert.Equal(new[] { new Point(0, 50), new Point(100, 50), new Point(100, 100) }, arc.SupportPoints.L());
            Assert.False(normalize.Applies(Sel(arc)));
        }

        [Fact]
        public void MergeArcsAddsTheTokenCountsOfParallelArcs()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            var first = p1.ConnectingArcs.L().Single();
            var second = new PNMLTransPlaceArc("inflow", t, p1);
            var sel = Sel(second);
            // A second inflow arc from p1 to t is merged into the first one. The first consumes 2,
            // the second is deleted, and the selection holds the first.
            var merge = new PNMLConditionalAndModifier(new PNMLMergeArcs(), new PNMLEachElementModifier(new PNMLNormalizeSupportPoints(null)));
            Assert.True(merge.Applies(sel));
            merge.Apply(sel);
            Assert.True(second.Deleted);
            Assert.Equal(2, first.NrTokensConsumed);
            Assert.Equal(new PNMLElement[] { first }, sel.L());
        }

        [Fact]
        public void Place2XorTurnsABranchingPlaceIntoAnXorWithAPlacePerArc()
        {
            var doc = new PNMLDocument();
            var p = doc.P(100, 0, "p");
            Arc(doc.T(0, 0), p); Arc(doc.T(0, 100), p); Arc(p, doc.T(200, 0)); Arc(p, doc.T(200, 100));
            // The place with two inputs and two outputs becomes an xor transition named p. The net
            // then has 4 places and 5 transitions: one new place per arc and the four original
            // transitions plus the xor.
            new PNMLPlace2Xor().Apply(doc.ContentAsSelection);
            Assert.Equal(4, doc.place.Count);
            Assert.Single(doc.trans.L(), t => t.IsXor && t.Name == "p");
            Assert.Equal(5, doc.trans.Count);
        }

        [Fact]
        public void MergeNodesMovesTheArcsOfTheOthersToThePrimary()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            var t2 = doc.T(100, 100);
            Arc(t2, p2);
            var timed = doc.T(100, 200);
            timed.IsXor = true;
            PNMLProvider<PNMLElement> prim = () => t;
            var merge = new PNMLConditionalOrModifier(new PNMLMergePorts(prim), new PNMLMergeNodes(prim));
            var sel = Sel(t2, timed, p1);
            Assert.True(merge.Applies(sel));
            // t2 is merged into the primary t. t2 is deleted and its arc to p2 moves over, so t
            // has 3 arcs. timed, which is xor, and the place p1 stay.
            merge.Apply(sel);
            Assert.True(t2.Deleted);
            Assert.False(timed.Deleted || p1.Deleted);
            Assert.Equal(3, t.ConnectingArcs.L().Count);
            Assert.Equal(new PNMLNode[] { p2 }, t.PostsetNodes.L());
            Assert.True(sel.Contains(t));
        }

        [Fact]
        public void WrapInBlockFramesTheSelectionWithAMargin()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            doc.Name = "net";
            var sel = Sel(p1, t);
            // Wrapping p1 and t gives a block of 184 by 84 holding them but not p2.
            new PNMLWrapInBlock().Apply(sel);
            var block = sel.Blocks.L().Single();
            Assert.Equal(new Size(184, 84), block.Dimension);
            Assert.True(block.Members.Contains(p1) && !block.Members.Contains(p2));
            var all = doc.ContentAsSelection;
            // Wrapping the whole content afterwards adds a second block named after the net.
            new PNMLWrapInBlock().Apply(all);
            Assert.Equal("net", all.Blocks.L().Single(b => b != block).Name);
        }
    }
}
