/*
 * End-to-end tests of the Pnml2Any command-line tool. A static constructor writes a small
 * five-node net and a malformed one into a temp folder, and Run starts the tool's assembly under
 * mono in that folder, capturing raw stdout bytes and stderr text. Text decodes stdout as UTF-8
 * after checking that stderr holds no fatal message. The tests compare each output type (PNML,
 * PIM, LOLA, CPN Tools XML, raster images) against the net, check that operations change the net
 * before it is written, and check the warning, fatal and usage messages.
 */
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using PNML;
using Xunit;

namespace Pnml2Any.Tests
{
    /// <summary>Runs Pnml2Any.exe under mono as the README starts it, on small nets in a temp folder.</summary>
    public class Pnml2AnyTests
    {
        /// <summary>p1 (1 token) -> t1 -> p2 -> t2 -> p3</summary>
        const string Net = @"<pnml><net id='n1'><name><text>flow</text></name>
  <place id='p1'><name><text>start</text></name><graphics><position x='40' y='40'/></graphics><initialMarking><text>1</text></initialMarking></place>
  <transition id='t1'><graphics><position x='100' y='40'/></graphics></transition>
  <place id='p2'><graphics><position x='160' y='40'/></graphics></place>
  <transition id='t2'><graphics><position x='220' y='40'/></graphics></transition>
  <place id='p3'><graphics><position x='280' y='40'/></graphics></place>
  <arc id='a1' source='p1' target='t1'/><arc id='a2' source='t1' target='p2'/>
  <arc id='a3' source='p2' target='t2'/><arc id='a4' source='t2' target='p3'/>
</net></pnml>";

        /// <summary>
        /// Directory.CreateDirectory returns the folder even when it already exists, so runs reuse
        /// it, and the static constructor rewrites both files each time.
        /// </summary>
        static readonly string Dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "pnml2any-tests")).FullName;

        static Pnml2AnyTests()
        {
            File.WriteAllText(Path.Combine(Dir, "net.pnml"), Net);
            File.WriteAllText(Path.Combine(Dir, "bad.pnml"), "<pnml><net id='n'><place id='p'></net>");
        }

        static (byte[] Out, string Err) Run(params string[] args)
        {
            // The program run is the assembly holding MainContainer, and each argument is wrapped
            // in double quotes, so an argument with a space, such as operation=murata rules,
            // reaches the tool whole.
            var psi = new ProcessStartInfo("mono", "\"" + typeof(MainContainer).Assembly.Location + "\" " + string.Join(" ", args.Select(a => "\"" + a + "\"")))
            {
                WorkingDirectory = Dir, UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true,
            };
            // MONO_IOMAP=all makes mono tolerate differences in path case and separators.
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (var p = Process.Start(psi))
            {
                // Stderr is read asynchronously while stdout is copied, so neither pipe can fill
                // up and block the tool while the other is being drained.
                var err = p.StandardError.ReadToEndAsync();
                var output = new MemoryStream();
                // Stdout is kept as raw bytes because the raster types write binary image data.
                p.StandardOutput.BaseStream.CopyTo(output);
                p.WaitForExit();
                return (output.ToArray(), err.Result);
            }
        }

        static string Text(params string[] args)
        {
            var (output, err) = Run(args);
            Assert.DoesNotContain("Fatal", err);
            // CRLF is turned into LF so the expected strings can use \n on any platform.
            return Encoding.UTF8.GetString(output).Replace("\r\n", "\n");
        }

        /// <summary>
        /// Expected LOLA text for the five-node net: p1 holds one token, t1 moves it from p1 to p2,
        /// and t2 moves it from p2 to p3.
        /// </summary>
        const string Lola = "PLACE p1, p2, p3;\nMARKING p1: 1;\nTRANSITION t1\nCONSUME  p1: 1;\nPRODUCE  p2: 1;\nTRANSITION t2\nCONSUME  p2: 1;\nPRODUCE  p3: 1;\n";

        [Fact]
        public void PnmlIsTheDefaultAndRoundTrips()
        {
            // A leading byte-order mark in the exported text is trimmed before the XML reader sees
            // it.
            var back = PNMLIO.PNMLIO.Import(PNMLIO.PNMLIO.XmlStringReader(Text("./net.pnml").TrimStart('\uFEFF'), true));
            Assert.Equal("flow", back.Name);
            var places = new System.Collections.Generic.List<PNMLPlace>();
            foreach (PNMLPlace p in back.place)
                places.Add(p);
            // Places are sorted by Id so the checks do not depend on import order.
            places = places.OrderBy(p => p.Id).ToList();
            Assert.Equal(new[] { "p1", "p2", "p3" }, places.Select(p => p.Id));
            Assert.Equal("start", places[0].Name);
            Assert.Equal(new[] { 1, 0, 0 }, places.Select(p => p.Marking.Count));
            Assert.Equal(new Point(280, 40), places[2].Center);
            Assert.Equal(2, back.ContentAsSelection.Transitions.Count);
            Assert.Equal(4, back.ContentAsSelection.Arcs.Count);
        }

        [Fact]
        public void PimWritesMarkingAndIncidenceRows()
        {
            // Rows follow place order p1, p2, p3. The marking 1 0 0 is p1's token, the input rows
            // say t1 takes from p1 and t2 from p2, and the output rows say t1 puts into p2 and t2
            // into p3.
            Assert.Equal("PIM 1.0\n# created with Pnml2Pim, VB.NET version\n\n# number of places:\n3\n\n# number of transitions:\n2\n\n"
                + "# initial marking:\n1 0 0 \n\n# inputs, one line per transition:\n1 0 0 \n0 1 0 \n\n"
                + "# outputs, one line per transition:\n0 1 0 \n0 0 1 \n", Text("/type=pim", "./net.pnml"));
        }

        [Fact]
        public void LolaWritesPlacesMarkingAndTransitions()
        {
            // The option is accepted with a dash prefix and in upper case: -TYPE=LOLA gives the
            // same text as /type=lola below.
            Assert.Equal(Lola, Text("-TYPE=LOLA", "./net.pnml"));
        }

        [Fact]
        public void CpnWritesACpnToolsNet()
        {
            var cpn = new XmlDocument();
            // DTD processing is set to Ignore, so a DOCTYPE in the output, if present, is skipped
            // instead of making the reader throw.
            cpn.Load(XmlReader.Create(new StringReader(Text("/type=cpn", "./net.pnml")), new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore }));
            var page = cpn.SelectSingleNode("/workspaceElements/cpnet/page");
            var places = page.SelectNodes("place").Cast<XmlElement>().ToList();
            Assert.Equal(new[] { "start", "p2", "p3" }, places.Select(p => p["text"].InnerText));
            // Only p1 has an initial marking, written as 1`(), while the empty places get empty
            // text.
            Assert.Equal(new[] { "1`()", "", "" }, places.Select(p => p["initmark"]["text"].InnerText));
            // The PNML position y=40 comes out negated as -40.
            Assert.Equal("-40", places[0]["posattr"].GetAttribute("y"));
            Assert.Equal(2, page.SelectNodes("trans").Count);
            var arcs = page.SelectNodes("arc").Cast<XmlElement>().ToList();
            Assert.Equal(new[] { "PtoT", "TtoP", "PtoT", "TtoP" }, arcs.Select(a => a.GetAttribute("orientation")));
            var firstArc = arcs[0];
            Assert.Equal(places[0].GetAttribute("id"), firstArc["placeend"].GetAttribute("idref"));
            // The first arc's transend idref is followed back to a trans element whose text must
            // be t1, which confirms that the first arc is a1, p1 -> t1.
            Assert.Equal("t1", page.SelectSingleNode("trans[@id='" + firstArc["transend"].GetAttribute("idref") + "']/text").InnerText);
            Assert.Equal("1`()", firstArc["annot"]["text"].InnerText);
        }

        [Theory]
        [InlineData("png", "Png")]
        [InlineData("gif", "Gif")]
        [InlineData("jpg", "Jpeg")]
        [InlineData("bmp", "Bmp")]
        [InlineData("tif", "Tiff")]
        public void RasterTypesWriteAnImageOfTheNet(string type, string format)
        {
            var (output, err) = Run("/type=" + type, "./net.pnml");
            Assert.DoesNotContain("Fatal", err);
            using (var image = Image.FromStream(new MemoryStream(output)))
            {
                // The expected format is looked up by property name on ImageFormat, so "Jpeg"
                // gives ImageFormat.Jpeg, and the two are compared by Guid since RawFormat is a
                // different instance.
                Assert.Equal(((ImageFormat)typeof(ImageFormat).GetProperty(format).GetValue(null)).Guid, image.RawFormat.Guid);
                // The node positions run from x 40 to 280, a span of 240, so a drawing of the
                // whole net is wider than that.
                Assert.True(image.Width > 240 && image.Height > 20);
            }
        }

        /// <summary>libgdiplus records no metafile content, so only the path through Imager is checked.</summary>
        [Fact]
        public void EmfRunsThroughTheMetafileImager()
        {
            Assert.DoesNotContain("Fatal", Run("/type=emf", "./net.pnml").Err);
        }

        [Fact]
        public void OperationChangesTheNetBeforeOutput()
        {
            // After murata rules, the output has no p2 and no t2, and t1 produces straight into
            // p3.
            Assert.Equal("PLACE p1, p3;\nMARKING p1: 1;\nTRANSITION t1\nCONSUME  p1: 1;\nPRODUCE  p3: 1;\n",
                Text("/type=lola", "/operation=murata rules", "./net.pnml"));
            // Operations run in the order given: select all, then delete, leaves an empty place
            // list.
            Assert.Equal("PLACE ;\n", Text("/type=lola", "/operation=select all", "/operation=delete", "./net.pnml"));
            // An unknown operation does not stop the run and leaves the output unchanged.
            Assert.Equal(Lola, Text("/type=lola", "/operation=no such command", "./net.pnml"));
        }

        [Fact]
        public void ProblemsGiveTheirMessages()
        {
            // A missing input file only gives a warning, and net.pnml after it is still converted.
            var missing = Run("/type=lola", "./none.pnml", "./net.pnml");
            Assert.Equal("Warning: file './none.pnml' does not exist, ignored", missing.Err.Trim());
            Assert.Equal(Lola, Encoding.UTF8.GetString(missing.Out));

            // bad.pnml has an unclosed place element, so reading fails with a fatal message.
            Assert.StartsWith("Fatal: problems reading the input: ", Run("./bad.pnml").Err);

            // With /help only the usage line is printed, and net.pnml is not converted.
            var usage = Run("/help", "./net.pnml");
            Assert.Equal("Usage: Pnml2Any [type=<format>] [operation=<operation>] [inputfile]", Encoding.UTF8.GetString(usage.Out).Trim());

            // Neither PostScript type has an encoder behind Utilities.ImageFormat.
            foreach (var type in new[] { "eps", "ps" })
            {
                var ps = Run("/type=" + type, "./net.pnml");
                Assert.Empty(ps.Out);
                Assert.Contains("Fatal error: ", ps.Err);
            }
        }
    }
}
