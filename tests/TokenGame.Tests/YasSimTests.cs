/*
 * Tests of the YasSim command-line simulator. The static constructor writes the EmitterToCollector
 * net into a temp folder, Run starts YasSim.exe from the test assembly's folder under mono there
 * and returns stdout and stderr, and rows parses the XML on stdout into one dictionary per row of
 * a named table. The tests cover case rows and role utilization, help and warnings, and limits on
 * completed cases, generated cases and time. They also cover the case filters, grouping by source
 * and sink, non-FIFO order, state-machine mode and progress marks on stderr.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Xunit;

namespace TokenGame.Tests
{
    /// <summary>YasSim as the README starts it: mono YasSim.exe [options] ./net.pnml, with MONO_IOMAP=all.</summary>
    public class YasSimTests
    {
        /// <summary>
        /// All tests share this folder, and each Run works in it, so ./net.pnml resolves to the
        /// file written below.
        /// </summary>
        static readonly string dir = Path.Combine(Path.GetTempPath(), "yassim-tests");

        static YasSimTests()
        {
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(dir, "net.pnml"), Nets.Write(Nets.EmitterToCollector()));
        }

        /// <summary>Runs YasSim in the folder of net.pnml; returns stdout and stderr.</summary>
        internal static Tuple<string, string> Run(string args, string lang = null)
        {
            var exe = Path.Combine(Path.GetDirectoryName(typeof(YasSimTests).Assembly.Location), "YasSim.exe");
            var psi = new ProcessStartInfo("mono", "\"" + exe + "\" " + args)
            {
                WorkingDirectory = dir,
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardError = true,
            };
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            // LANG sets the locale of the process, which lets a test check number parsing where a
            // comma is the decimal separator.
            if (lang != null) psi.EnvironmentVariables["LANG"] = lang;
            using (var proc = Process.Start(psi))
            {
                // Stderr is drained asynchronously while stdout is read to its end, so a full pipe
                // cannot stall the process.
                var err = proc.StandardError.ReadToEndAsync();
                var output = proc.StandardOutput.ReadToEnd();
                // The wait is capped at 60 seconds, so a hung simulation fails the test instead of
                // blocking it.
                Assert.True(proc.WaitForExit(60000), "YasSim did not end");
                return Tuple.Create(output, err.Result);
            }
        }

        /// <summary>The rows of a table of the &lt;yassim&gt; document: column name to text.</summary>
        static System.Collections.Generic.List<System.Collections.Generic.Dictionary<string, string>> rows(string output, string table)
        {
            return XDocument.Parse(output).Root.Elements(table)
                .Select(r => r.Elements().ToDictionary(c => System.Xml.XmlConvert.DecodeName(c.Name.LocalName), c => c.Value)).ToList();
        }

        /// <summary>
        /// Numbers in the output are parsed with the invariant culture, so a dot is the decimal
        /// separator whatever the machine's culture.
        /// </summary>
        static double num(string s) { return double.Parse(s, System.Globalization.CultureInfo.InvariantCulture); }

        [Fact]
        public void StartSimulatesAndPrintsCasesAndUtilization()
        {
            var run = Run("/c=10 ./net.pnml");
            Assert.Equal("", run.Item2);
            var cases = rows(run.Item1, "cases");
            var done = cases.Where(r => r["completed?"] == "yes").ToList();
            // The run stops once more than 10 cases completed.
            Assert.Equal(11, done.Count);
            // Every completed case runs from e to c, and its work time is 2, the processing time
            // given to t.
            Assert.All(done, r => { Assert.EndsWith(" e", r["from"]); Assert.EndsWith(" c", r["to"]); Assert.Equal(2, num(r["work time"])); });
            // Cases still in the net when the run stops appear with completed? set to no.
            Assert.Contains(cases, r => r["completed?"] == "no");
            // First in, first out: cases end in the order they came.
            Assert.Equal(Enumerable.Range(1, cases.Count).Select(i => i.ToString()), cases.Select(r => r["case"]));
            var ends = done.Select(r => num(r["end time"])).ToList();
            Assert.Equal(ends.OrderBy(x => x), ends);
            var busy = rows(run.Item1, "utilization").Single();
            Assert.Equal("clerk", busy["rolename"]);
            // With one clerk spending 2 per case while e emits at mean 1, the clerk is nearly
            // never idle.
            Assert.InRange(num(busy["% busy"]), 90, 100);
        }

        [Fact]
        public void HelpAndWarnings()
        {
            var help = Run("/?");
            Assert.Equal("", help.Item1);
            Assert.Contains("Usage: YasSim [options] [filenames]", help.Item2);
            Assert.Contains("/byss", help.Item2);

            // /zz is unknown and nope.pnml is missing, but both only warn and the run goes on with
            // /g=1. Just as /g=3 gives four case rows, /g=1 gives two.
            var run = Run("/zz /g=1 ./nope.pnml ./net.pnml");
            Assert.Contains("warning: nonexistent option '/zz', ignored", run.Item2);
            Assert.Contains("warning: nonexistent file './nope.pnml', ignored", run.Item2);
            Assert.Equal(2, rows(run.Item1, "cases").Count);
        }

        [Theory]
        [InlineData("/g=3", 4, 3)]
        [InlineData("/t=5", 7, 6)]
        public void LimitsOnGeneratedCasesAndTime(string limit, int nrCases, double lastStart)
        {
            // Case starts run 0, 1, 2, and so on, so /g=3 gives four rows up to start 3, and /t=5
            // gives seven rows up to start 6.
            var cases = rows(Run(limit + " ./net.pnml").Item1, "cases");
            Assert.Equal(nrCases, cases.Count);
            Assert.Equal(lastStart, cases.Max(r => num(r["start time"])));
            // A time written with a dot means the same where a comma is the decimal separator.
            if (limit == "/t=5")
                Assert.Equal(nrCases, rows(Run("/t=5.0 ./net.pnml", "de_DE.UTF-8").Item1, "cases").Count);
            // Each file gets the limit anew.
            var twice = Run(limit + " ./net.pnml ./net.pnml").Item1.Split(new[] { "<yassim>" }, StringSplitOptions.RemoveEmptyEntries);
            Assert.All(twice, output => Assert.Equal(nrCases, rows("<yassim>" + output, "cases").Count));
            Assert.Equal(2, twice.Length);
        }

        [Theory]
        [InlineData("/oncp")]
        [InlineData("/onec")]
        public void FiltersLeaveOutTheUnfinishedCases(string filter)
        {
            // Both filters leave exactly the 11 completed rows that /c=10 produces.
            var cases = rows(Run("/c=10 " + filter + " ./net.pnml").Item1, "cases");
            Assert.Equal(11, cases.Count);
            Assert.All(cases, r => { Assert.Equal("yes", r["completed?"]); Assert.EndsWith(" c", r["to"]); });
        }

        [Fact]
        public void BySourceAndSinkAggregatesAndAvgAverages()
        {
            // With /byss, rows are grouped by source and sink, so the e-to-c group is one row with
            // no case column.
            var sum = rows(Run("/c=10 /byss ./net.pnml").Item1, "cases").Single(r => r["to"].EndsWith(" c"));
            var avg = rows(Run("/c=10 /byss /avg ./net.pnml").Item1, "cases").Single(r => r["to"].EndsWith(" c"));
            Assert.False(sum.ContainsKey("case"));
            Assert.Equal("11", sum["collected"]);
            // 11 cases at work time 2 sum to 22, and /avg divides by 11, giving 2, and does the
            // same to cycle time.
            Assert.Equal(22, num(sum["work time"]));
            Assert.Equal(2, num(avg["work time"]));
            Assert.Equal(num(sum["cycle time"]) / 11, num(avg["cycle time"]), 6);
            // The group starts with its first case, on every run.
            Assert.Equal(0, num(sum["start time"]));
            Assert.Equal(0, num(avg["start time"]));
        }

        [Fact]
        public void NonFifoTakesCasesOutOfOrder()
        {
            // With /nf, end times of completed cases are no longer ascending.
            var done = rows(Run("/c=10 /nf ./net.pnml").Item1, "cases").Where(r => r["completed?"] == "yes").ToList();
            var ends = done.Select(r => num(r["end time"])).ToList();
            Assert.NotEqual(ends.OrderBy(x => x), ends);
        }

        [Fact]
        public void StateMachineWalksEachCaseToTheCollector()
        {
            File.WriteAllText(Path.Combine(dir, "sm.pnml"), Nets.Write(Nets.StateMachine()));
            // /sm turns on state-machine mode, and with /c=3 exactly one case row is reported.
            var run = Run("/sm /c=3 ./sm.pnml");
            Assert.Equal("", run.Item2);
            var done = rows(run.Item1, "cases").Single();
            Assert.Equal("yes", done["completed?"]);
            Assert.EndsWith(" pack", done["to"]);
        }

        [Fact]
        public void ProgressMarks()
        {
            // 11 completed cases give 11/2 = 5 c marks, nrCases/3 g marks come from generated
            // cases, and simulated time 22 gives 22/4 = 5 t marks.
            var run = Run("/c=10 /pc=2 /pg=3 /pt=4 ./net.pnml");
            var nrCases = rows(run.Item1, "cases").Count;
            Assert.Equal(5, run.Item2.Count(ch => ch == 'c'));
            Assert.Equal(nrCases / 3, run.Item2.Count(ch => ch == 'g'));
            // Simulated time runs to 22.
            Assert.Equal(5, run.Item2.Count(ch => ch == 't'));
            // Nothing but the progress marks is written to stderr.
            Assert.Equal("", run.Item2.Trim('c', 'g', 't'));
        }
    }
}
