/*
 * Exercises the subnet modifiers on small nets with xUnit. A transition is turned into a page
 * whose inner reference places point at the outer boundary places. The tests then check turning
 * that page back into a transition, dissolving it, moving places into ports and pins, merging
 * ports and splitting an xor transition. Most tests start from the Subnetted fixture, so its chain
 * t0 -> p1 -> t -> p2 -> t3 and the name "net" underlie their expected values. Each test builds
 * its own document, so no state is shared between tests.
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
    /// <summary>Subnets, ports and pins: built, turned back and dissolved.</summary>
    public class SubnetTests
    {
        /// <summary>t0 -> p1 -> t -> p2 -> t3, with t changed to a subnet page.</summary>
        internal static PNMLPage Subnetted(out PNMLDocument doc, out PNMLPlace p1, out PNMLPlace p2)
        {
            doc = Chain(out p1, out var t, out p2);
            // Set before the subnet change, since the new page is expected to take the document's
            // name, as the first test asserts.
            doc.Name = "net";
            // Outer transitions on both sides leave p1 and p2 with arcs outside the page once t
            // has been moved in.
            Arc(doc.T(-100, 0, "t0"), p1);
            Arc(p2, doc.T(300, 0, "t3"));
            var sel = Sel(t);
            new PNMLChangeToSubnet().Apply(sel);
            // Single and the cast fail unless the selection holds just the new page after the
            // change.
            return (PNMLPage)sel.L().Single();
        }

        [Fact]
        public void ChangeToSubnetMovesTheTransitionIntoAPageWithPinsToTheBoundary()
        {
            var page = Subnetted(out var doc, out var p1, out var p2);
            Assert.Equal("net", page.Name);
            Assert.Equal(new[] { "t0", "t3" }, doc.trans.L().Select(x => x.Name));
            Assert.Equal(new[] { p1, p2 }, doc.place.L());
            var inner = page.net.ContentAsSelection;
            Assert.Equal("t", inner.Transitions.L().Single().Name);
            // Boundary places appear inside as reference places, and ordering by name keeps the
            // check independent of the order in which pins are listed.
            Assert.Equal(new PNMLRefOrPlace[] { p1, p2 }, inner.RefOrPlaces.L().Cast<PNMLReferencePlace>().Select(r => r.Ref).OrderBy(r => r.Name));
            // One connecting page arc each for p1 and p2.
            Assert.Equal(2, page.ConnectingPageArcs.L().Count);
        }

        [Fact]
        public void APageArcWithoutInnerArcsTakesTheDefaultInflow()
        {
            var doc = new PNMLDocument();
            // A bare page with no inner net, so the arc's type and token count can come only from
            // defaults.
            var arc = new PNMLPagePlaceArc(new PNMLPage(new Point(100, 0), new Size(40, 30), doc), doc.P(0, 0));
            Assert.Equal("inflow", arc.FullType);
            Assert.Equal(1, arc.NrTokensConsumed);
        }

        [Fact]
        public void ChangeToSubnetsMakesAPageOfEachSelectedTransitionOnly()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            var t2 = doc.T(100, 100);
            var q = doc.P(200, 100);
            var sel = Sel(t, t2, q);
            // ChangeToSubnet runs once per element, and only where that one-element selection
            // holds a transition, so place q fails the predicate and stays untouched.
            new PNMLEachElementAsSelModifier(new PNMLIfPropertyHolds(new PNMLProperties.PNMLPredAsProperty(s => s != null && !s.Transitions.IsEmpty), new PNMLChangeToSubnet())).Apply(sel);
            // One page each for t and t2, with no transition left at top level.
            Assert.Equal(2, doc.ContentAsSelection.Pages.Count);
            Assert.True(doc.trans.IsEmpty);
            Assert.Contains(q, doc.place.L());
        }

        [Fact]
        public void RecursivelyAppliesInsidePagesToo()
        {
            var page = Subnetted(out var doc, out _, out _);
            var inner = page.net.ContentAsSelection.Transitions.L().Single();
            var timed = new PNMLRecursively(new PNMLEachElementModifier(new PNMLSetTimedness(true)), false);
            // A selection holding only the page qualifies, so the recursive wrapper looks inside
            // pages when deciding whether it applies.
            Assert.True(timed.Applies(Sel(page)));
            timed.Apply(doc.ContentAsSelection);
            // The inner t and the outer t0 and t3 must all end up timed.
            Assert.True(inner.IsTimed && doc.trans.L().All(t => t.IsTimed));
        }

        [Fact]
        public void ChangeToTransitionTurnsThePageBackWithItsArcs()
        {
            var page = Subnetted(out var doc, out var p1, out var p2);
            var sel = Sel(page);
            Assert.True(new PNMLChangeToTransition().Applies(sel));
            new PNMLChangeToTransition().Apply(sel);
            // The page is replaced in the selection by a transition that keeps the page's name and
            // its outer arcs.
            var t = (PNMLTransition)sel.L().Single();
            Assert.True(page.Deleted);
            Assert.Equal("net", t.Name);
            Assert.Equal(new PNMLNode[] { p1 }, t.PresetNodes.L());
            Assert.Equal(new PNMLNode[] { p2 }, t.PostsetNodes.L());
        }

        [Fact]
        public void FlattenSubnetsPutsThePageContentBackInPlace()
        {
            var page = Subnetted(out var doc, out var p1, out var p2);
            var sel = Sel(page);
            new PNMLDissolvePages().Apply(sel);
            Assert.True(page.Deleted);
            var t = doc.trans.L().Single(x => x.Name == "t");
            Assert.Equal(new PNMLNode[] { p1 }, t.PresetNodes.L());
            Assert.Equal(new PNMLNode[] { p2 }, t.PostsetNodes.L());
            // Flattening adds no places: p1 and p2 take the place of their inner references
            // instead of being copied.
            Assert.Equal(new[] { p1, p2 }, doc.place.L());
            // The selection is expected to hold the restored inner content afterwards.
            Assert.True(sel.Contains(t));
        }

        [Fact]
        public void InterfacePlaceBecomesAPortAndDissolvesBack()
        {
            var page = Subnetted(out var doc, out var p1, out var p2);
            var sel = Sel(p1);
            // p1 qualifies because the page holds a reference to it.
            Assert.True(new PNMLChangeToPort().Applies(sel));
            new PNMLChangeToPort().Apply(sel);
            var port = sel.Ports.L().Single();
            Assert.True(p1.Deleted);
            // The port has its own net, whose single place replaces p1 and is now the target of
            // the page's pin.
            var inPort = port.net.ContentAsSelection.Places.L().Single();
            var pins = page.net.ContentAsSelection.RefOrPlaces.L().Cast<PNMLReferencePlace>();
            Assert.Contains(pins, r => r.Ref == inPort);

            var portSel = Sel(port);
            new PNMLDissolvePorts().Apply(portSel);
            Assert.True(port.Deleted);
            // Dissolving puts a plain place back into the document and repoints the pin at it, so
            // the subnet keeps its connection.
            var back = portSel.Places.L().Single();
            Assert.Contains(doc.place.L(), p => p == back);
            pins = page.net.ContentAsSelection.RefOrPlaces.L().Cast<PNMLReferencePlace>();
            Assert.Contains(pins, r => r.Ref == back);
        }

        [Fact]
        public void MergePortsJoinsTheirContent()
        {
            var doc = new PNMLDocument();
            var a = new PNMLPort(new Point(0, 0), S, doc);
            var b = new PNMLPort(new Point(100, 0), S, doc);
            a.net.P(0, 0, "a"); b.net.P(0, 0, "b");
            // The menu leaves the primary port in the selection.
            var sel = Sel(a, b);
            // Both alternatives get a function returning a as the primary node, and the content
            // check below shows the port merge was the one used.
            var merge = new PNMLConditionalOrModifier(new PNMLMergePorts(() => a), new PNMLMergeNodes(() => a));
            Assert.True(merge.Applies(sel));
            merge.Apply(sel);
            Assert.True(b.Deleted);
            Assert.False(a.Deleted);
            // Places from both ports end up in a's net, with a's own place first.
            Assert.Equal(new[] { "a", "b" }, a.net.place.L().Select(p => p.Name));
        }

        [Fact]
        public void ChangeToPinMovesAnInnerPlaceOutAndRefersToIt()
        {
            var page = Subnetted(out var doc, out var p1, out var p2);
            var inner = page.net.ContentAsSelection.Transitions.L().Single();
            var local = page.net.P(0, 100, "local");
            Arc(inner, local);
            var sel = Sel(local);
            // p1 lies outside the page, so it cannot be turned into a pin.
            Assert.False(new PNMLChangeToPin().Applies(Sel(p1)));
            new PNMLChangeToPin().Apply(sel);
            Assert.True(local.Deleted);
            var outer = doc.place.L().Single(p => p.Name == "local");
            // The local place moves out to the document and is replaced in the page and in the
            // selection by a reference to it, which keeps the inner arc.
            var pin = (PNMLReferencePlace)sel.L().Single();
            Assert.Same(outer, pin.Ref);
            Assert.Contains(inner.PostsetNodes.L(), n => n == pin);
        }

        [Fact]
        public void Xor2AndReplacesTheXorTransitionByASubnetThroughAPlace()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            t.IsXor = true;
            var sel = doc.ContentAsSelection;
            Assert.True(new PNMLXor2And().Applies(sel));
            new PNMLXor2And().Apply(sel);
            Assert.True(t.Deleted);
            var page = doc.ContentAsSelection.Pages.L().Single();
            var inner = page.net.ContentAsSelection;
            // p1 -> t1 -> new place -> t2 -> p2, all inside the page
            Assert.Equal(3, inner.Places.Count);
            // The xor transition is split into two plain transitions, and with no xor left at top
            // level Xor2And no longer applies.
            Assert.Equal(2, inner.Transitions.Count);
            Assert.True(inner.Transitions.L().All(x => !x.IsXor));
            Assert.False(new PNMLXor2And().Applies(doc.ContentAsSelection));
        }
    }
}
