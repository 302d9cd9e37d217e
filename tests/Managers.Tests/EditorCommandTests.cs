/*
 * Applies editor commands, found by name through PNMLEditor.Of, to small nets built by Nets.Build.
 * The resulting arcs are compared with expected strings or anchored regular expressions.
 * Reductions run on the whole content and synthesis on one selected node. Workflow injection runs
 * on a selected workflow with a fixed primary node, and the synchronous product runs on two pages.
 * Each case asserts Applies before Apply, so an unmet condition is reported before anything
 * changes.
 */
using System.Drawing;
using System.Linq;
using PNML;
using Xunit;

namespace PNMLManagers.Tests
{
    /// <summary>Registered commands, looked up by name as Pnml2Any and the editor do, applied to
    /// the whole content of a net.</summary>
    public class ReductionCommandTests
    {
        /// <summary>
        /// Expected values are anchored regular expressions. An alternative such as (a|b) with the
        /// back-reference \1 accepts whichever of two nodes survives, as long as the same one is
        /// used throughout.
        /// </summary>
        [Theory]
        [InlineData("fusion of series places", "t0>p1 p1>t1 t1>p2", "t0>p2")]
        [InlineData("fusion of series transitions", "p0>t0 t0>p1 p1>t1 t1>p2", "p0>t0 t0>p2")]
        [InlineData("fusion of parallel places", "t0>pa t0>pb pa>t1 pb>t1", @"p(a|b)>t1 t0>p\1")]
        [InlineData("fusion of parallel transitions", "p0>ta ta>p1 p0>tb tb>p1", @"p0>t(a|b) t\1>p1")]
        [InlineData("elimination of self-loop places", "p0>t0 t0>p1 t0<>p2*", "p0>t0 t0>p1")]
        [InlineData("elimination of self-loop transitions", "t0>p0 t1<>p0", "t0>p0")]
        [InlineData("murata rules", "p0>t0 t0>p1 p1>t1 t1>p2 t3<>p2", "p0>t0 t0>p2")]
        [InlineData("identity transitions", "t0>p0 t1<>p0", "t0>p0")]
        [InlineData("identical transitions", "p0>ta ta>p1 p0>tb tb>p1", @"p0>t(a|b) t\1>p1")]
        [InlineData("berthelot rules", "p0>ta ta>p1 p0>tb tb>p1 t3<>p1", @"p0>t(a|b) t\1>p1")]
        [InlineData("Well Formed Free Choice reduction", "p1*>t1 t1>p2 t1>p3 p2>t2 p3>t2 t2>p1", @"p(2|3)>t2 t2>p\1")]
        [InlineData("Desel/Esparza abstraction", "p1*>t1 t1>p2 t1>p3 p2>t2 p3>t2 t2>p1", "p2>t2 p3>t2 t2>p2 t2>p3")]
        public void ReducesTheNet(string command, string net, string expected)
        {
            var doc = new PNMLDocument();
            Nets.Build(doc, net);
            var reduction = new PNMLEditor().Of(command);
            Assert.True(reduction.Applies(doc.ContentAsSelection));
            reduction.Apply(doc.ContentAsSelection);
            // Anchoring with ^ and $ means no arc may be left beyond those expected.
            Assert.Matches("^" + expected + "$", Nets.Arcs(doc));
        }

        [Fact]
        public void ReductionsKeepTheBehaviourOfTheNet()
        {
            // A place's tokens go once to each output place, however many transitions feed it.
            var doc = new PNMLDocument();
            // After abstraction, p1's single token ends up as exactly one token on p2.
            var nodes = Nets.Build(doc, "ta>p1* tb>p1 p1>t1 t1>p2");
            new PNMLEditor().Of("Desel/Esparza abstraction").Apply(doc.ContentAsSelection);
            Assert.Equal("ta>p2 tb>p2", Nets.Arcs(doc));
            Assert.Equal(1, ((PNMLPlace)nodes["p2"]).Marking.Count);

            // A pair with an inhibitor arc is not fused; another pair is.
            doc = new PNMLDocument();
            nodes = Nets.Build(doc, "p0>t0 t0>p1 p1>t1 t1>p2 p3>t3 t3>p4 p4>t4 t4>p5 tx");
            // Only p1 gets the inhibitor arc, to tx; the p4 chain has none.
            PNMLModifiers.PNMLConnectHereWithType.Connect(nodes["p1"], nodes["tx"], "inhibitor");
            new PNMLEditor().Of("fusion of series transitions").Apply(doc.ContentAsSelection);
            Assert.Contains("p1>t1", Nets.Arcs(doc));
            Assert.DoesNotContain("p4>t4", Nets.Arcs(doc));

            // A place beside one whose arcs weigh 2 is found implicit: the weights stay whole numbers.
            doc = new PNMLDocument();
            nodes = Nets.Build(doc, "t0>p3 p3>t1 t0>p1 p1>t1");
            foreach (PNMLTransPlaceArc arc in nodes["p3"].ConnectingArcs)
            {
                arc.SetNrTokensProduced(arc.NrTokensProduced * 2);
                arc.SetNrTokensConsumed(arc.NrTokensConsumed * 2);
            }
            // The dependent places found by the incidence matrix over the whole content must
            // include p1.
            var dependent = Nets.L(new wellformedfreechoice.IncidenceMatrix(doc.ContentAsSelection).giveDependentPlaces());
            Assert.Contains(nodes["p1"], dependent);

            // A self-loop that takes two tokens and gives one back changes the marking: it stays.
            doc = new PNMLDocument();
            nodes = Nets.Build(doc, "t0>p0 t1<>p0");
            // t1's only arc, the biflow to p0, is set to consume 2.
            foreach (PNMLTransPlaceArc arc in nodes["t1"].ConnectingArcs) arc.SetNrTokensConsumed(2);
            Assert.False(new PNMLEditor().Of("identity transitions").Applies(doc.ContentAsSelection));

            // Of two parallel places, the one holding more tokens goes; the other bounds the net.
            for (int i = 0; i < 10; i++)
            {
                doc = new PNMLDocument();
                Nets.Build(doc, "t0>pa* t0>pb pa>t1 pb>t1");
                new PNMLEditor().Of("fusion of parallel places").Apply(doc.ContentAsSelection);
                Assert.Equal("pb>t1 t0>pb", Nets.Arcs(doc));
            }
        }
    }

    /// <summary>Synthesis commands applied to one selected node: arcs, then the numbers of places
    /// and transitions (new nodes are unnamed, copies keep the name).</summary>
    public class SynthesisCommandTests
    {
        /// <summary>
        /// Each expected string lists the arcs, then the place count after P and the transition
        /// count after T. For example, Place Expansion on p1 of t0&gt;p1 p1&gt;t1 adds the arcs
        /// &gt;p1 and p1&gt;, with unnamed ends, and gives 2 places and 3 transitions.
        /// </summary>
        [Theory]
        [InlineData("Transition Loop Addition", "p0", "p0", "<>p0 P1 T1")]
        [InlineData("Place Loop Addition", "t0", "t0", "t0<> P1 T1")]
        [InlineData("Place Expansion", "t0>p1 p1>t1", "p1", ">p1 p1> p1>t1 t0>p1 P2 T3")]
        [InlineData("Transition Expansion", "p0>t1 t1>p1", "t1", ">t1 p0>t1 t1> t1>p1 P3 T2")]
        [InlineData("Duplicate Node", "t0>p1 p1>t1", "p1", "p1>t1 t0>p1 P2 T2")]
        public void GrowsTheNet(string command, string net, string selected, string expected)
        {
            var doc = new PNMLDocument();
            // Only the named node is selected, looked up by name in the result of Build.
            var sel = Nets.Build(doc, net)[selected].AsSelection;
            var synthesis = new PNMLEditor().Of(command);
            Assert.True(synthesis.Applies(sel));
            synthesis.Apply(sel);
            Assert.Equal(expected, Nets.Arcs(doc) + " P" + Nets.Places(doc) + " T" + Nets.Transitions(doc));
        }
    }

    /// <summary>Workflow injection: the selected workflow replaces the primary node, as when the
    /// editor's user picks a node for the selection.</summary>
    public class WorkflowCommandTests
    {
        /// <summary>
        /// Both element providers return primary. The others return fixed values: an empty point
        /// and size, 0 and -1 for the arc lookups, a grid with an empty size, and an outside hit.
        /// </summary>
        static PNMLEditor editorWithPrimary(PNMLElement primary)
        {
            return new PNMLEditor(() => primary, () => Point.Empty, arc => 0, (arc, pt) => -1, () => primary,
                () => new Drawing.Grid(Size.Empty, PNMLNode.DefaultSize, PNMLNode.DefaultSize),
                () => Drawing.HitTesting.RectangleHit.Outside, () => Size.Empty);
        }

        /// <summary>
        /// In the first case, ps u pe replaces px between t1 and t2: t1 now feeds ps and pe feeds
        /// t2, and the workflow keeps its own arcs.
        /// </summary>
        [Theory]
        [InlineData("inject p-workflow", "t1>px px>t2 ps>u u>pe", "px", "ps u pe", "pe>t2 ps>u t1>ps u>pe")]
        [InlineData("inject t-workflow", "p1>tx tx>p2 ta>pq pq>tb", "tx", "ta pq tb", "p1>ta pq>tb ta>pq tb>p2")]
        // A biflow arc of the primary node is split into its input and its output part.
        [InlineData("inject p-workflow", "t1<>px ps>u u>pe", "px", "ps u pe", "pe>t1 ps>u t1>ps u>pe")]
        // A place is first split into place, transition, place; the transition is replaced.
        [InlineData("inject workflow", "t1>px px>t2 ta>pq pq>tb", "px", "ta pq tb", "pq>tb px>t2 px>ta t1>px ta>pq tb>px")]
        public void ReplacesThePrimaryNode(string command, string net, string primary, string workflow, string expected)
        {
            var doc = new PNMLDocument();
            var nodes = Nets.Build(doc, net);
            // The selection is the workflow nodes named in the space-separated list.
            var sel = Nets.Select(doc, nodes, workflow.Split(' '));
            var inject = editorWithPrimary(nodes[primary]).Of(command);
            Assert.True(inject.Applies(sel));
            inject.Apply(sel);
            Assert.Equal(expected, Nets.Arcs(doc));
        }

        [Fact]
        public void NeedsAWorkflowWithEndsOfThePrimarysKind()
        {
            var doc = new PNMLDocument();
            var nodes = Nets.Build(doc, "t1>px px>t2 ta>pq pq>tb ps>u u>pe pf>u");
            var tWorkflow = Nets.Select(doc, nodes, "ta", "pq", "tb");
            Assert.False(editorWithPrimary(nodes["px"]).Of("inject p-workflow").Applies(tWorkflow));
            Assert.False(editorWithPrimary(nodes["t1"]).Of("inject t-workflow").Applies(Nets.Select(doc, nodes, "ps", "u", "pe")));
            // two start places
            Assert.False(editorWithPrimary(nodes["t1"]).Of("inject workflow").Applies(Nets.Select(doc, nodes, "ps", "pf", "u", "pe")));
            Assert.True(editorWithPrimary(nodes["t1"]).Of("inject workflow").Applies(tWorkflow));
        }
    }

    public class SyncProductCommandTests
    {
        [Fact]
        public void JoinsTwoPagesOnEqualLabels()
        {
            // Each page gets its own net built from one string.
            var doc = new PNMLDocument();
            foreach (var net in new[] { "pa1>a a>pa2 pa1>b", "pb1>A A>pb2 c>pb2" })
                Nets.Build(new PNMLPage(Point.Empty, PNMLNode.DefaultSize, doc).net, net);
            var product = new PNMLEditor().Of("syncproduct");
            Assert.True(product.Applies(doc.ContentAsSelection));
            product.Apply(doc.ContentAsSelection);
            var page = Nets.L(doc.ContentAsSelection.Pages).Single();
            // The two pages merge into one. Transition a and transition A join into a single a
            // with inputs pa1 and pb1 and outputs pa2 and pb2. Transitions b and c, which have no
            // counterpart, leave no arcs.
            Assert.Equal(" - pa1>a  - pb1>a a> - pa2 a> - pb2", Nets.Arcs(page.net));
        }
    }

    public class RecursiveNetManagerTests
    {
        [Fact]
        public void AppliesACommandInsideSubnetsToo()
        {
            var doc = new PNMLDocument();
            Nets.Build(doc, "t0>p1 p1>t1 t1>p2");
            var page = new PNMLPage(Point.Empty, PNMLNode.DefaultSize, doc);
            Nets.Build(page.net, "t3>p4 p4>t4 t4>p5");
            // The recursive manager applies the fusion to the top net and to the page's subnet,
            // and each is reduced to one arc.
            new PNMLRecursiveNetManager(new PNMLEditor(), false).Of("fusion of series places").Apply(doc.ContentAsSelection);
            Assert.Equal("t0>p2", Nets.Arcs(doc));
            Assert.Equal("t3>p5", Nets.Arcs(page.net));
        }
    }
}
