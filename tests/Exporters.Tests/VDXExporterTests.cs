/*
 * Exports a small net to a VDX drawing through VDXExporter and reads the result back as XML to
 * check it. SmallNet builds the net. Export runs the constructor, Load and Export against a
 * template located by Installation. The theory runs once per template, each with that template's
 * schema namespace. Two further tests check the errors for a template lacking a master and for a
 * template file that cannot be read.
 */
using System.Drawing;
using System.IO;
using System.Linq;
using System.Xml;
using PNML;
using PNML2VDX;
using PNMLUtilities;
using Xunit;

namespace Exporters.Tests
{
    public class VDXExporterTests
    {
        /// <summary>p1 -> t -> p2, p2 a store, a comment, and a page holding one place.</summary>
        static PNMLDocument SmallNet()
        {
            var doc = new PNMLDocument();
            var p1 = new PNMLPlace(false, false, new Point(50, 50), new Size(20, 20), doc) { Name = "p1" };
            var t = new PNMLTransition(false, new Point(100, 50), new Size(20, 20), doc) { Name = "t" };
            // p2 differs from p1 only in its first constructor flag, and the theory expects p2's
            // shape to be marked store, so that flag is what makes p2 a store.
            var p2 = new PNMLPlace(true, false, new Point(150, 50), new Size(20, 20), doc) { Name = "p2" };
            Connecting.Connect(p1, t);
            Connecting.Connect(t, p2);
            new PNMLComment(new Point(200, 50), new Size(60, 20), doc) { Description = "note" };
            var page = new PNMLPage(new Point(100, 150), new Size(40, 30), doc) { Name = "sub" };
            // inner is created in page.net rather than doc, so it belongs to the page and is
            // expected on the second drawing page.
            new PNMLPlace(false, false, new Point(20, 20), new Size(20, 20), page.net) { Name = "inner" };
            return doc;
        }

        /// <summary>Exports the net with a template the way the editor finds it.</summary>
        static XmlDocument Export(PNMLDocument doc, string template)
        {
            var exporter = new VDXExporter(Installation.FullPathToInstalledFile(template));
            exporter.Load(doc);
            var file = Path.GetTempFileName();
            // Export writes to a path, so the file is loaded back into an XmlDocument for the
            // XPath checks.
            exporter.Export(file);
            var result = new XmlDocument();
            result.Load(file);
            return result;
        }

        [Theory]
        [InlineData("PNML2VDX\\2002.vdx", "urn:schemas-microsoft-com:office:visio")]
        [InlineData("PNML2VDX\\2003.vdx", "http://schemas.microsoft.com/visio/2003/core")]
        public void WritesAShapePerNodeAndAConnectorPerArc(string template, string ns)
        {
            var vdx = Export(SmallNet(), template);
            // Every XPath step needs the v prefix, because the exported elements sit in the
            // template's namespace, which differs between the two templates.
            var nsm = new XmlNamespaceManager(vdx.NameTable);
            nsm.AddNamespace("v", ns);
            var pages = vdx.SelectNodes("/v:VisioDocument/v:Pages/v:Page", nsm).Cast<XmlElement>().ToList();
            Assert.Equal(2, pages.Count);
            var shapes = pages[0].SelectNodes("v:Shapes/v:Shape", nsm).Cast<XmlElement>().ToList();
            // Only shapes with a NameU are keyed here; the comment shape has none, so it is found
            // by its text instead.
            var master = shapes.Where(s => s.GetAttribute("NameU") != "")
                .ToDictionary(s => s.GetAttribute("NameU"), s => s.GetAttribute("Master"));
            Assert.Equal("1", master["p1"]);
            Assert.Equal("1", master["p2"]);
            Assert.Equal("2", master["t"]);
            Assert.Equal("3", master["sub"]);
            Assert.Equal("4", shapes.Single(s => s.SelectSingleNode("v:Text", nsm)?.InnerText == "note").GetAttribute("Master"));
            // a store is drawn by the place master, its kind property saying so
            Assert.Equal("store", shapes.Single(s => s.GetAttribute("NameU") == "p2")
                .SelectSingleNode("v:Prop[v:Label='kind']/v:Value", nsm).InnerText);

            // Arc connectors use master 5. Each connector has Connect records whose ToSheet IDs
            // name its ends; these are mapped back to node names and sorted, so arc direction does
            // not matter.
            var arcs = shapes.Where(s => s.GetAttribute("Master") == "5").ToList();
            Assert.Equal(2, arcs.Count);
            var nameOfId = shapes.ToDictionary(s => s.GetAttribute("ID"), s => s.GetAttribute("NameU"));
            var ends = arcs.Select(a => string.Join(",", pages[0]
                .SelectNodes("v:Connects/v:Connect[@FromSheet='" + a.GetAttribute("ID") + "']", nsm)
                .Cast<XmlElement>().Select(c => nameOfId[c.GetAttribute("ToSheet")]).OrderBy(n => n)));
            Assert.Equal(new[] { "p1,t", "p2,t" }, ends.OrderBy(e => e));

            // the page's content goes on a Visio page of its own, opened by a double click
            Assert.Equal("inner", ((XmlElement)pages[1].SelectSingleNode("v:Shapes/v:Shape", nsm)).GetAttribute("NameU"));
            // The sub page's shape carries a double-click formula that jumps to the second page by
            // that page's NameU.
            Assert.Equal("GOTOPAGE(\"" + pages[1].GetAttribute("NameU") + "\")",
                shapes.Single(s => s.GetAttribute("NameU") == "sub")
                    .SelectSingleNode("v:Event/v:EventDblClick", nsm).Attributes["F"].Value);
        }

        [Fact]
        public void ATemplateWithoutAMasterForAKindIsInvalid()
        {
            var template = new XmlDocument();
            template.Load(Installation.FullPathToInstalledFile("PNML2VDX\\2003.vdx"));
            var transitionMaster = template.DocumentElement.GetElementsByTagName("Master").Cast<XmlElement>()
                .Single(m => m.GetAttribute("NameU") == "Transition");
            // Removing the Transition master and saving a copy gives a template that still loads
            // as XML. Loading a net that has a transition must then raise
            // InvalidTemplateException.
            transitionMaster.ParentNode.RemoveChild(transitionMaster);
            var file = Path.GetTempFileName();
            template.Save(file);
            var ex = Assert.Throws<InvalidTemplateException>(() => new VDXExporter(file).Load(SmallNet()));
            Assert.Equal("There is no master shape for transitions.", ex.Message);
        }

        [Fact]
        public void AMissingTemplateCannotBeLoaded()
        {
            var ex = Assert.Throws<PNML2VDX.IOException>(() => new VDXExporter("/nonexistent/2003.vdx"));
            // Only the part of the message before the first colon is compared; whatever follows it
            // is not checked.
            Assert.Equal("Cannot load Visio template document", ex.Message.Split(':')[0]);
        }
    }
}
