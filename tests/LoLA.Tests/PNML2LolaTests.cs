/*
 * Checks PNML2Lola.IO by round-tripping nets through its text export and import and by importing
 * hand-written text. Nets are compared as sorted string lists of places with token counts,
 * transitions and weighted arcs, so creation order does not matter. The import is run with \n and
 * with lone \r line endings, and once with no MARKING statement.
 */
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using PNML;
using Xunit;

namespace LoLA.Tests
{
    public class PNML2LolaTests
    {
        /// <summary>
        /// Copies any PNML enumerable into a List so LINQ works on it.
        /// </summary>
        static List<T> L<T>(PNML.Collections.IPNMLEnumerable<T> items) where T : class
        {
            var list = new List<T>();
            foreach (var item in items) list.Add(item);
            return list;
        }

        /// <summary>Places with their token counts, transitions, and arcs as "from>to:weight".</summary>
        static string[] Shape(PNMLDocument doc)
        {
            var sel = doc.ContentAsSelection;
            // For example, place a holding 3 tokens gives "place a 3", and an inflow arc from a to
            // t consuming 2 gives "a>t:2". Every arc that is not inflow is written transition
            // first, with its produced count.
            var shape = L(sel.Places).Select(p => "place " + p.Id + " " + p.Marking.Count)
                .Concat(L(sel.Transitions).Select(t => "transition " + t.Id))
                .Concat(L(sel.Arcs).Cast<PNMLTransPlaceArc>().Select(a => a.FullType == "inflow"
                    ? a.placeNode.Id + ">" + a.transNode.Id + ":" + a.NrTokensConsumed
                    : a.transNode.Id + ">" + a.placeNode.Id + ":" + a.NrTokensProduced));
            // Sorting removes any dependence on the order in which elements were created.
            return shape.OrderBy(s => s).ToArray();
        }

        [Fact]
        public void ExportToLolaThenImportLolaGivesTheSameNet()
        {
            // t0 -> p1 (2 tokens) -2-> t1 -> p2 -> t2: t0 consumes nothing, t2 produces nothing
            var doc = new PNMLDocument();
            var p1 = new PNMLPlace(false, false, new Point(50, 50), new Size(20, 20), doc);
            var t1 = new PNMLTransition(false, new Point(100, 50), new Size(20, 20), doc);
            var p2 = new PNMLPlace(false, false, new Point(150, 50), new Size(20, 20), doc);
            var t2 = new PNMLTransition(false, new Point(100, 100), new Size(20, 20), doc);
            // Only the p1 to t1 arc is set to 2; the other arcs keep whatever weight Connect gives
            // them.
            L(Connecting.Connect(p1, t1).Arcs).Cast<PNMLTransPlaceArc>().Single().SetNrTokensConsumed(2);
            Connecting.Connect(t1, p2);
            Connecting.Connect(p2, t2);
            // t0 has no input and t2 has no output, so the export writes empty CONSUME and PRODUCE
            // lists.
            var t0 = new PNMLTransition(false, new Point(0, 50), new Size(20, 20), doc);
            Connecting.Connect(t0, p1);
            p1.Marking.Add(new PNMLTokenContent());
            p1.Marking.Add(new PNMLTokenContent());

            var text = new StringWriter();
            PNML2Lola.IO.ExportToLola(doc, text);
            var back = PNML2Lola.IO.ImportLola(new StringReader(text.ToString()));

            // This check confirms the weight 2 is there before the round trip, so the equality
            // below also covers weights.
            Assert.Contains(p1.Id + ">" + t1.Id + ":2", Shape(doc));
            Assert.Equal(Shape(doc), Shape(back));
        }

        [Theory]
        [InlineData("\n")]
        [InlineData("\r")]
        public void ImportLolaReadsPlacesMarkingTransitionsAndWeights(string newline)
        {
            // Only the line ending changes between the two runs; the expected net is the same.
            var doc = PNML2Lola.IO.ImportLola(
                "PLACE a, b;\nMARKING a: 3;\nTRANSITION t\nCONSUME a: 2;\nPRODUCE b: 1;\n".Replace("\n", newline));
            Assert.Equal(new[] { "a>t:2", "place a 3", "place b 0", "t>b:1", "transition t" }, Shape(doc));
        }

        [Fact]
        public void ImportLolaWithoutMarkingKeepsTheTransitions()
        {
            var doc = PNML2Lola.IO.ImportLola(
                "PLACE a, b;\nTRANSITION t\nCONSUME a: 1;\nPRODUCE b: 1;\n");
            Assert.Equal(new[] { "a>t:1", "place a 0", "place b 0", "t>b:1", "transition t" }, Shape(doc));
        }
    }
}
