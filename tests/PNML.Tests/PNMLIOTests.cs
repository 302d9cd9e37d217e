/*
 * Round-trip tests for PNML export and import. SmallNet builds p1 with two tokens joined through t
 * to p2, and Write exports a document to a string through PNMLIO. Each test imports the text
 * again, from a string reader or from a file, and AssertSameNet checks that names, markings,
 * positions, the transition and both arcs came back. Further tests read a transition weight and a
 * role's actor back under a culture whose decimal separator is a comma, and check that malformed
 * XML or a missing file comes out as the reader's exception.
 */
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using PNML;
using Xunit;

namespace PNML.Tests
{
    public class PNMLIOTests
    {
        /// <summary>p1 (2 tokens) -> t -> p2</summary>
        internal static PNMLDocument SmallNet()
        {
            var doc = new PNMLDocument();
            var p1 = new PNMLPlace(false, false, new Point(50, 50), new Size(20, 20), doc) { Name = "p1" };
            var t = new PNMLTransition(false, new Point(100, 50), new Size(20, 20), doc) { Name = "t" };
            var p2 = new PNMLPlace(false, false, new Point(150, 50), new Size(20, 20), doc) { Name = "p2" };
            // A place and a transition are joined by one direct arc, so the net has two arcs in
            // all, as AssertSameNet expects.
            Connecting.Connect(p1, t);
            Connecting.Connect(t, p2);
            p1.Marking.Add(new PNMLTokenContent());
            p1.Marking.Add(new PNMLTokenContent());
            return doc;
        }

        internal static string Write(PNMLDocument doc)
        {
            var text = new StringBuilder();
            PNMLIO.PNMLIO.Export(doc, PNMLIO.PNMLIO.XmlStringWriter(text));
            return text.ToString();
        }

        static void AssertSameNet(PNMLDocument back)
        {
            // Names are sorted before comparing, so the test does not depend on the order in which
            // places are imported.
            Assert.Equal(new[] { "p1", "p2" }, back.place.L().Select(p => p.Name).OrderBy(n => n));
            Assert.Equal(2, back.place.L().Single(p => p.Name == "p1").Marking.Count);
            Assert.Equal(0, back.place.L().Single(p => p.Name == "p2").Marking.Count);
            Assert.Equal(new Point(150, 50), back.place.L().Single(p => p.Name == "p2").Center);
            var sel = back.ContentAsSelection;
            Assert.Equal("t", sel.Transitions.L().Single().Name);
            Assert.Equal(2, sel.Arcs.Count);
        }

        [Fact]
        public void ExportThenImportGivesTheSameNet()
        {
            // Export and import run back to back in memory, so no file is involved.
            var back = PNMLIO.PNMLIO.Import(PNMLIO.PNMLIO.XmlStringReader(Write(SmallNet()), true));
            AssertSameNet(back);
        }

        [Fact]
        public void FiringWeightAndActorsComeBackWhereACommaIsTheDecimalSeparator()
        {
            var doc = SmallNet();
            doc.ContentAsSelection.Transitions.L().Single().Weight = 2.5;
            doc.ExistingOrNewRoleNamed("clerk").AddActor("ann");
            // The thread culture is saved first so the finally block can restore it even when an
            // assert fails, leaving later tests on this thread unaffected.
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            try
            {
                // Both Write and Import run under de-DE here, so 2.5 has to be written and parsed
                // the same way despite the comma separator.
                var back = PNMLIO.PNMLIO.Import(PNMLIO.PNMLIO.XmlStringReader(Write(doc), true));
                Assert.Equal(2.5, back.ContentAsSelection.Transitions.L().Single().Weight);
                var actors = new System.Collections.Generic.List<string>();
                foreach (IPNMLActor actor in back.Roles.One.Actors) actors.Add(actor.Name);
                Assert.Equal(new[] { "ann" }, actors);
            }
            finally
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void ImportFileReadsAWrittenFile()
        {
            var path = Path.Combine(Path.GetTempPath(), "pnmlio-test.pnml");
            File.WriteAllText(path, Write(SmallNet()));
            var back = PNMLIO.PNMLIO.ImportFile(path);
            AssertSameNet(back);
            // ImportFile records on the document the path it read from.
            Assert.Equal(path, back.FilePath);
        }

        [Fact]
        public void ImportOfMalformedXmlRaisesTheReadersError()
        {
            var path = Path.Combine(Path.GetTempPath(), "pnmlio-bad.pnml");
            // The place element is never closed before net ends, so the XML is not well formed.
            File.WriteAllText(path, "<pnml><net id='n'><place id='p'></net>");
            // ThrowsAny passes for XmlException or any subclass of it.
            Assert.ThrowsAny<XmlException>(() => PNMLIO.PNMLIO.ImportFile(path));
            // The failed read leaves the file free, so a corrected net can be saved over it.
            File.WriteAllText(path, Write(SmallNet()));
            AssertSameNet(PNMLIO.PNMLIO.ImportFile(path));
        }

        [Fact]
        public void ImportFileOfAMissingFileSaysSo()
        {
            // Throws demands exactly FileNotFoundException, not a subclass or another exception
            // wrapping it.
            Assert.Throws<FileNotFoundException>(() => PNMLIO.PNMLIO.ImportFile("/nonexistent/x.pnml"));
        }
    }
}
