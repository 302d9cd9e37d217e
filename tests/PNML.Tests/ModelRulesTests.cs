/*
 * Tests of the PNML model rules: how Connecting joins nodes and which connections it refuses, and
 * how a place's marking counts tokens, including tokens kept apart by case. They also cover how
 * PNMLBag draws a member weighted by its counts, and how a selection follows arcs to presets,
 * postsets and closures and moves or deletes nodes. Each test builds its own small document or
 * takes SmallNet from PNMLIOTests, and reads PNML collections through the L helper that turns them
 * into lists.
 */
using System.Drawing;
using System.Linq;
using PNML.Collections;
using PNMLUtilities;
using Xunit;

namespace PNML.Tests
{
    public class ConnectingTests
    {
        /// <summary>
        /// Node size for every node made here; the Center values asserted below equal the Points
        /// passed in, so the size does not shift them.
        /// </summary>
        static readonly Size S = new Size(20, 20);

        [Fact]
        public void TwoPlacesAreJoinedThroughANewTransition()
        {
            var doc = new PNMLDocument();
            var p1 = new PNMLPlace(false, false, new Point(0, 0), S, doc);
            var p2 = new PNMLPlace(false, false, new Point(100, 0), S, doc);
            // Two places cannot be joined by one arc, so Connect inserts a transition at the
            // midpoint of their centers: (0+100)/2 = 50 and (0+0)/2 = 0, giving (50, 0).
            var added = Connecting.Connect(p1, p2);
            var t = added.Transitions.L().Single();
            Assert.Equal(new Point(50, 0), t.Center);
            Assert.Equal(new[] { p1 }, t.PresetNodes.L().Cast<PNMLNode>());
            Assert.Equal(new[] { p2 }, t.PostsetNodes.L().Cast<PNMLNode>());
        }

        [Fact]
        public void TwoTransitionsAreJoinedThroughANewPlace()
        {
            var doc = new PNMLDocument();
            var t1 = new PNMLTransition(false, new Point(0, 0), S, doc);
            var t2 = new PNMLTransition(false, new Point(100, 0), S, doc);
            // Mirror of the test above: two transitions get a new place between them, with t1 in
            // its preset and t2 in its postset.
            var p = Connecting.Connect(t1, t2).Places.L().Single();
            Assert.Equal(new[] { t1 }, p.PresetNodes.L().Cast<PNMLNode>());
            Assert.Equal(new[] { t2 }, p.PostsetNodes.L().Cast<PNMLNode>());
        }

        [Fact]
        public void StoresAndRepeatedArcsAreRefused()
        {
            var doc = new PNMLDocument();
            var p = new PNMLPlace(false, false, new Point(0, 0), S, doc);
            // The only difference from p is the first constructor flag set to true, and with it
            // CanConnect refuses the connection from p.
            var store = new PNMLPlace(true, false, new Point(100, 0), S, doc);
            var t = new PNMLTransition(false, new Point(50, 50), S, doc);
            Assert.False(Connecting.CanConnect(p, store, "outflow"));
            Assert.True(Connecting.CanConnect(p, t, "inflow"));
            Connecting.Connect(p, t);
            // Once the arc p -> t exists, asking for the same connection again is refused, so
            // CanConnect keeps duplicate arcs out.
            Assert.False(Connecting.CanConnect(p, t, "inflow"));
        }
    }

    public class TokenBagTests
    {
        [Fact]
        public void PlaceMarkingCountsAddsAndRemoves()
        {
            var doc = new PNMLDocument();
            var p = new PNMLPlace(false, false, new Point(0, 0), new Size(20, 20), doc);
            p.Marking.Add(new PNMLTokenContent());
            p.Marking.Add(new PNMLTokenContent());
            Assert.Equal(2, p.Marking.Count);
            // RemoveOne hands back the token it took out, so a non-null result shows the marking
            // had one to give.
            Assert.NotNull(p.Marking.RemoveOne());
            Assert.Equal(1, p.Marking.Count);
            p.Marking.Clear();
            Assert.True(p.Marking.IsEmpty);
        }

        [Fact]
        public void CaseSensitivePlaceKeepsTokensApartByCase()
        {
            var doc = new PNMLDocument();
            // The second flag set to true makes p case sensitive: tokens with c1 and c2 count
            // together in Count but apart in Cased.
            var p = new PNMLPlace(false, true, new Point(0, 0), new Size(20, 20), doc);
            var c1 = new PNMLCase();
            var c2 = new PNMLCase();
            p.Marking.Add(new PNMLTokenContent(c1));
            p.Marking.Add(new PNMLTokenContent(c1));
            p.Marking.Add(new PNMLTokenContent(c2));
            Assert.Equal(3, p.Marking.Count);
            Assert.Equal(2, p.Marking.Cased(c1).Count);
            Assert.Same(c2, p.Marking.SomeTokenWithCase(c2).tokenCase);

            // A place made case sensitive after it got tokens has them cleared with the other cased ones.
            var q = new PNMLPlace(false, false, new Point(50, 0), new Size(20, 20), doc);
            q.Marking.Add(new PNMLTokenContent());
            // q got its token while not case sensitive, and switching the flag afterwards still
            // lets ClearCased, which works on the document's whole game state, empty it along with
            // p.
            q.IsCaseSensitive = true;
            doc.GameState.PlaceMarking.ClearCased();
            Assert.True(p.Marking.IsEmpty);
            Assert.True(q.Marking.IsEmpty);
        }

        class FixedDraw : IUniform01RandomGenerator
        {
            /// <summary>
            /// Fixed draws, Next always 1000 and NextDouble always 0.5, make the bag's weighted
            /// choice predictable.
            /// </summary>
            public int Next => 1000;
            public double NextDouble => 0.5;
        }

        [Fact]
        public void BagAnyDrawsByCount()
        {
            var bag = new PNMLBag<string>();
            bag.Add("a");
            // SetCount gives b the count 3 in one call, so the bag holds a once and b three times,
            // a total of 4.
            bag.SetCount("b", 3);
            // half of the total count 4 falls inside b's share
            Assert.Equal("b", bag.Any(new FixedDraw()));
        }
    }

    public class SelectionTests
    {
        [Fact]
        public void ClosuresPresetsAndPostsetsFollowTheArcs()
        {
            // SmallNet is p1 -> t -> p2, so the content has exactly one transition.
            var doc = PNMLIOTests.SmallNet();
            var sel = doc.ContentAsSelection;
            var t = sel.Transitions.L().Single();
            // A place with no arcs: the weakly connected closure of t reaches p1, t and p2 but not
            // this place, hence 3 nodes.
            var lone = new PNMLPlace(false, false, new Point(300, 300), new Size(20, 20), doc);
            var start = new PNMLSelection(t);
            Assert.Equal(new[] { "p1" }, start.PreSet.Places.L().Select(p => p.Name));
            Assert.Equal(new[] { "p2" }, start.PostSet.Places.L().Select(p => p.Name));
            var closure = start.WeaklyConnectedClosure;
            Assert.Equal(3, closure.Nodes.Count);
            Assert.False(closure.Contains(lone));
        }

        [Fact]
        public void OffsetMovesAndDeleteRemovesFromTheNet()
        {
            var doc = PNMLIOTests.SmallNet();
            var p1 = doc.place.L().Single(p => p.Name == "p1");
            var sel = new PNMLSelection(p1);
            // p1 was created at (50, 50), and the offset (5, -5) moves it to (55, 45).
            sel.Offset(new Point(5, -5));
            Assert.Equal(new Point(55, 45), p1.Center);
            // Deleting p1 also removes its arc to t, leaving only the arc t -> p2.
            sel.Delete();
            Assert.Equal(new[] { "p2" }, doc.place.L().Select(p => p.Name));
            Assert.Equal(1, doc.ContentAsSelection.Arcs.Count);
        }
    }
}
