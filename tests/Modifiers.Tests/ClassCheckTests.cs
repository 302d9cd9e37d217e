/*
 * Tests the net-class checks (free choice, marked graph, state machine, special arcs, XORs,
 * reference places and arc multiplicity). Each check is first shown to hold on the plain chain
 * from the helpers. A net is then built or edited so that the check fails, and Apply must narrow
 * the selection to exactly the offending elements. Offenders runs a check on a selection and reads
 * back what the selection holds afterwards.
 */
using System.Drawing;
using System.Linq;
using PNML;
using PNMLClassChecks;
using PNMLModifiers;
using Xunit;
using static Modifiers.Tests.TestHelpers;

namespace Modifiers.Tests
{
    /// <summary>Each check holds on a plain chain; on a net that breaks it, Apply selects the offenders.</summary>
    public class ClassCheckTests
    {
        /// <summary>
        /// The whole document content is the starting selection, so any element in the net can end
        /// up as an offender.
        /// </summary>
        static PNMLElement[] Offenders(IPNMLModifier check, PNMLDocument doc) => Offenders(check, doc.ContentAsSelection);

        static PNMLElement[] Offenders(IPNMLModifier check, IPNMLSelection sel)
        {
            // Apply changes the selection in place; the offenders are read from that same object
            // only after it returns.
            check.Apply(sel);
            return sel.L().ToArray();
        }

        /// <summary>p1 -> t1, p1 -> t2, p2 -> t2: p1 is shared by t1 and t2, but t2 also needs p2.</summary>
        static PNMLDocument Confusion(out PNMLTransition t1, out PNMLTransition t2, out PNMLPlace p1)
        {
            // Resulting shape: p1's postset is {t1, t2}, and t2's preset is {p1, p2}, so p1 has
            // two consumers with different presets.
            var doc = new PNMLDocument();
            p1 = doc.P(0, 0); var p2 = doc.P(100, 0);
            t1 = doc.T(-50, 100); t2 = doc.T(50, 100);
            Arc(p1, t1); Arc(p1, t2); Arc(p2, t2);
            return doc;
        }

        [Fact]
        public void FreeChoiceSelectsTransitionsWhosePresetIsSharedUnequally()
        {
            // The discarded out values are the chain's nodes; only the net itself is needed here.
            Assert.True(new FreeChoiceCheck().Applies(Chain(out _, out _, out _).ContentAsSelection));
            var doc = Confusion(out var t1, out var t2, out _);
            Assert.False(new FreeChoiceCheck().Applies(doc.ContentAsSelection));
            // Only t1 is expected, not t2, although both take from the shared place p1.
            Assert.Equal(new PNMLElement[] { t1 }, Offenders(new FreeChoiceCheck(), doc));
        }

        [Fact]
        public void MarkedGraphAndStateMachineSelectBranchingPlacesAndTransitions()
        {
            var chain = Chain(out _, out _, out _).ContentAsSelection;
            Assert.True(new MarkedGraphCheck().Applies(chain));
            Assert.True(new StateMachineCheck().Applies(chain));
            var doc = Confusion(out var t1, out var t2, out var p1);
            Assert.False(new MarkedGraphCheck().Applies(doc.ContentAsSelection));
            // p1 feeds two transitions, so it is the one node that breaks the marked-graph rule.
            Assert.Equal(new PNMLElement[] { p1 }, Offenders(new MarkedGraphCheck(), doc));
            // t2 takes from two places, so it is the one node that breaks the state-machine rule.
            Assert.Equal(new PNMLElement[] { t2 }, Offenders(new StateMachineCheck(), doc));
        }

        [Fact]
        public void SpecialArcsXorsAndReferencePlacesAreFound()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            var checks = new IPNMLModifier[] { new NodesWithSpecialArcs(), new ContainsXORs(), new ContainsReferencePlaces() };
            Assert.All(checks, c => Assert.False(c.Applies(doc.ContentAsSelection)));

            // The only arc at p2 is the one from t, and it becomes a reset arc; both of its end
            // nodes, t and p2, are then expected as offenders.
            p2.ConnectingArcs.L().Single().SetFullType("reset");
            Assert.Equal(new PNMLElement[] { t, p2 }, Offenders(new NodesWithSpecialArcs(), doc));
            t.IsXor = true;
            Assert.Equal(new PNMLElement[] { t }, Offenders(new ContainsXORs(), doc));

            // The inner net of a subnetted chain holds one reference place for each boundary
            // place, p1 and p2, so two pins are expected.
            var inner = SubnetTests.Subnetted(out _, out _, out _).net.ContentAsSelection;
            var pins = Offenders(new ContainsReferencePlaces(), inner);
            Assert.True(pins.Length == 2 && pins.All(p => p is PNMLReferencePlace));
        }

        [Fact]
        public void ArcsWithMultiplicitySelectsArcsProducingMoreThanOne()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            var outArc = p2.ConnectingArcs.L().Single();
            // An arc that produces one token is not counted; after its produced count is raised to
            // 2 it becomes the only offender.
            Assert.False(new ArcsWithMultiplicity().Applies(Sel(outArc)));
            outArc.SetNrTokensProduced(2);
            Assert.Equal(new PNMLElement[] { outArc }, Offenders(new ArcsWithMultiplicity(), Sel(outArc)));
        }
    }
}
