/*
 * Tests the selection modifiers: select all, clear, weakly connected components with and without
 * blocks, block members, subnettable neighbourhoods, and interaction patterns with their
 * implementing port and pages. Each test starts from a small selection, applies the modifier and
 * checks what the selection then holds. Where a second application would add nothing, Applies is
 * checked to be false.
 */
using System.Drawing;
using System.Linq;
using PNML;
using PNMLModifiers;
using Xunit;
using static Modifiers.Tests.TestHelpers;

namespace Modifiers.Tests
{
    public class SelectionTests
    {
        [Fact]
        public void SelectAllAndClearSelection()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            var sel = Sel(p1);
            // SelectAll applies only while some element is missing from the selection, and
            // clearing applies only while something is selected.
            Assert.True(new PNMLSelectAll().Applies(sel));
            new PNMLSelectAll().Apply(sel);
            Assert.True(sel.HasSameElementsAs(doc.ContentAsSelection));
            Assert.False(new PNMLSelectAll().Applies(sel));
            new PNMLClearSelection().Apply(sel);
            Assert.True(sel.IsEmpty);
            Assert.False(new PNMLClearSelection().Applies(sel));
        }

        [Fact]
        public void SelectComponentsStopsAtUnconnectedNodesUnlessABlockHoldsThem()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            var lone = doc.P(0, 60);
            var block = new PNMLBlock(new Point(0, 30), new Size(60, 100), doc);
            var sel = Sel(t);
            // From t the selection grows along arcs to p1, p2 and both arcs, five elements in all.
            // The lone place and the block have no arcs to the chain, so they are left out.
            new PNMLExtendSelectionToBeWeaklyConnected().Apply(sel);
            Assert.Equal(5, sel.L().Count);
            Assert.False(sel.Contains(lone) || sel.Contains(block));
            Assert.False(new PNMLExtendSelectionToBeWeaklyConnected().Applies(sel));
            var through = new PNMLExtendSelectionToBeWeaklyConnectedThroughBlocks();
            Assert.True(through.Applies(sel));
            // The block reaches both the chain and the lone place, so going through blocks adds
            // the lone place and the block itself.
            through.Apply(sel);
            Assert.True(sel.Contains(lone) && sel.Contains(block));
        }

        [Fact]
        public void SelectMembersAddsWhatLiesInsideASelectedBlock()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            var block = new PNMLBlock(new Point(50, 0), new Size(120, 60), doc);
            var sel = Sel(block);
            Assert.True(new PNMLSelectMembers().Applies(sel));
            // The block's area covers p1 and t but not p2, so only those two are added.
            new PNMLSelectMembers().Apply(sel);
            Assert.True(sel.Contains(p1) && sel.Contains(t) && !sel.Contains(p2));
        }

        [Fact]
        public void SelectSubnettableTakesATransitionWithItsNeighbours()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            var sel = Sel(t);
            var subnettable = new PNMLSelectSubnettable();
            Assert.True(subnettable.Applies(sel));
            // The transition together with its neighbours makes up the whole chain.
            subnettable.Apply(sel);
            Assert.True(sel.HasSameElementsAs(doc.ContentAsSelection));
            // A lone place has nothing to build a subnet around.
            Assert.False(subnettable.Applies(Sel(p1)));
        }

        /// <summary>
        /// Blocks a and b each hold a transition that shares place s and has a private place.
        /// </summary>
        static PNMLDocument TwoInteractingBlocks(out PNMLPlace s)
        {
            var doc = new PNMLDocument();
            s = doc.P(100, 0, "s");
            foreach (var x in new[] { 0, 200 })
            {
                var block = new PNMLBlock(new Point(x, 0), new Size(60, 60), doc) { Name = "b" + x };
                var t = doc.T(x, 0);
                Arc(s, t);
                Arc(t, doc.P(x, 100, "q" + x));
            }
            return doc;
        }

        [Fact]
        public void SelectInteractionPatternsFindsTheSharedAndPrivatePlaces()
        {
            var doc = TwoInteractingBlocks(out var s);
            var sel = doc.ContentAsSelection;
            var select = new PNMLSelectInteractionPatterns();
            Assert.True(select.Applies(sel));
            // The selection becomes the shared place, both private places and both blocks; the
            // transitions are dropped.
            select.Apply(sel);
            Assert.Equal(new[] { "q0", "q200", "s" }, sel.Places.L().Select(p => p.Name).OrderBy(n => n));
            Assert.Equal(2, sel.Blocks.Count);
            Assert.True(sel.Transitions.IsEmpty);
            // The shared place alone is no interaction pattern.
            Assert.False(select.Applies(Sel(s)));
        }

        [Fact]
        public void ImplementedPatternsAreSelectableThroughTheirPortAndPages()
        {
            var doc = TwoInteractingBlocks(out var s);
            var sel = doc.ContentAsSelection;
            // Implementing creates one port and one page per block, named after the block, and
            // deletes the shared place s. The port and pages become selected.
            new PNMLImplementInteractionPatterns().Apply(sel);
            var port = doc.ContentAsSelection.Ports.L().Single();
            var pages = doc.ContentAsSelection.Pages.L();
            Assert.Equal(new[] { "b0", "b200" }, pages.Select(p => p.Name).OrderBy(n => n));
            Assert.True(s.Deleted);
            Assert.True(sel.Contains(port) && pages.All(sel.Contains));

            var impls = Sel(port);
            Assert.True(new PNMLSelectInterPatImpls().Applies(impls));
            // From the port, the pages that implement it are selected.
            new PNMLSelectInterPatImpls().Apply(impls);
            Assert.True(pages.All(impls.Contains));

            var eps = Sel(pages[0]);
            Assert.True(new PNMLSelectInterPatImplEPs().Applies(eps));
            // From a page, its port is selected alongside it.
            new PNMLSelectInterPatImplEPs().Apply(eps);
            Assert.True(eps.Contains(pages[0]) && eps.Contains(port));

            var inside = pages[0].net.ContentAsSelection;
            Assert.True(new PNMLUpAndSelectEP().Applies(inside));
            // From inside a page's net, the selection moves up to the port.
            new PNMLUpAndSelectEP().Apply(inside);
            Assert.True(inside.Contains(port));
        }
    }
}
