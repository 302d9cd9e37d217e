/*
 * Reads command-line options into static settings, then imports a PNML net from each named file or
 * from standard input and runs a timed token-game simulation until a stop criterion holds. For
 * each input it writes the resulting report tables as XML to standard output. readAndSimulate
 * reuses the static game field and counters, which stopCriterionMet and the reporter callbacks
 * read, and resets the counters for each input. Progress characters and warnings go to standard
 * error, so they stay out of the XML.
 */
using System;
using System.Collections;
using System.Data;
using System.IO;
using PNML;
using PNMLIO;
using PNMLTokenGame;
using PNMLUtilities;
using System.Xml;

namespace YasSim {
  public static class MainContainer {
    /// <summary>
    /// A limit that is not given keeps its maximum value. For the int limits this means the
    /// counters can never exceed it, so an unset limit never stops the run.
    /// </summary>
    static double maxTime = double.MaxValue;
    static int maxCompleted = int.MaxValue;
    static int maxGenerated = int.MaxValue;
    /// <summary>
    /// Zero disables a progress indicator: readAndSimulate registers each indicator only when its
    /// interval is above zero, which also keeps the modulo in indicateGeneration and
    /// indicateCompletion away from zero.
    /// </summary>
    static double progressTime = 0;
    static int progressCompleted = 0;
    static int progressGenerated = 0;
    static bool nonFifo = false;
    static bool useSmSimulator = false;
    static bool bySS = false;
    static bool onlyEC = false;
    static bool onlyComplete = false;
    static bool avgTotals = false;

    /// <summary>
    /// Requires more than one character, so a lone "-" is not an option and can be taken as the
    /// standard-input file name.
    /// </summary>
    static bool isOption(string arg) { return arg.Length > 1 && (arg.StartsWith("/") || arg.StartsWith("-")); }

    /// <summary>
    /// Compares the whole text after the prefix with each name, ignoring case.
    /// </summary>
    static bool scanValuelessOption(string[] names, string arg) {
      if (!isOption(arg)) return false;
      var first = arg.Substring(1);
      foreach (var name in names)
        if (first.ToLower().Equals(name.ToLower())) return true;
      return false;
    }

    /// <summary>
    /// The name must be followed directly by "=". For example, "/Time=2.5" is lowercased to
    /// "time=2.5", matches "time=" and yields "2.5". Because of the "=", "t" does not match
    /// "time=…" and "t" does not match "pt=…".
    /// </summary>
    static bool scanStringOption(string[] names, ref string value, string arg) {
      if (!isOption(arg)) return false;
      var first = arg.Substring(1);
      foreach (var name in names)
        if (first.ToLower().StartsWith(name.ToLower() + "=")) {
          value = first.ToLower().Substring(name.Length + 1);
          return true;
        }
      return false;
    }

    /// <summary>
    /// On a parse error the value is left unchanged and false is returned. The argument then falls
    /// through the remaining checks in Main and ends with the nonexistent-option warning.
    /// </summary>
    static bool scanDoubleOption(string[] names, ref double value, string arg) {
      var str = "";
      if (scanStringOption(names, ref str, arg)) {
        try {
          // Invariant culture makes "2.71828" parse with a dot as the separator whatever the
          // machine's locale.
          value = Convert.ToDouble(str, System.Globalization.CultureInfo.InvariantCulture);
          return true;
        } catch (Exception) { }
      }
      return false;
    }

    static bool scanInt32Option(string[] names, ref int value, string arg) {
      var str = "";
      if (scanStringOption(names, ref str, arg)) {
        try {
          // Text that is not an integer, or lies outside the int range, throws and is caught here,
          // so the option counts as not matched.
          value = Convert.ToInt32(str);
          return true;
        } catch (Exception) { }
      }
      return false;
    }

    static void writeHelp() {
      var pname = System.Diagnostics.Process.GetCurrentProcess().ProcessName;
      Console.Error.WriteLine("This is YasSim, version " + PNMLUtilities.Installation.ShortVersion);
      Console.Error.WriteLine("");
      Console.Error.WriteLine("Usage: " + pname + " [options] [filenames]");
      Console.Error.WriteLine("");
      Console.Error.WriteLine("Options:");
      Console.Error.WriteLine("");
      Console.Error.WriteLine("  /t=<double>  | /time=<double>");
      Console.Error.WriteLine("     : simulate until time exceeds the given amount");
      Console.Error.WriteLine("  /c=<integer> | /completed=<integer>");
      Console.Error.WriteLine("     : simulate until # completed cases exceeds the given amount");
      Console.Error.WriteLine("  /g=<integer> | /generated=<integer>");
      Console.Error.WriteLine("     : simulate until # generated cases exceeds the given amount");
      Console.Error.WriteLine("");
      Console.Error.WriteLine("  /pt=<double>  | /progresstime=<double>");
      Console.Error.WriteLine("     : output a t every time the given amount of simulated time has passed");
      Console.Error.WriteLine("  /pc=<integer> | /progresscompleted=<integer>");
      Console.Error.WriteLine("     : output a c every time the given amount of cases have completed");
      Console.Error.WriteLine("  /pg=<integer> | /progressgenerated=<integer>");
      Console.Error.WriteLine("     : output a g every time the given amount of cases have been generated");
      Console.Error.WriteLine("");
      Console.Error.WriteLine("  /nf          | nonfifo");
      Console.Error.WriteLine("     : transitions consume for an arbitrary case, instead of the oldest case");
      Console.Error.WriteLine("");
      Console.Error.WriteLine("  /sm          | statemachine");
      Console.Error.WriteLine("     : use a slightly faster simulator that assumes");
      Console.Error.WriteLine("       a basic net in which every transition is 1-to-1");
      Console.Error.WriteLine("");
      Console.Error.WriteLine("  /byss       | bysourcesink");
      Console.Error.WriteLine("     : aggregate by source and sink (usually, emitter and collector)");
      Console.Error.WriteLine("  /onec       | onlyemittercollector");
      Console.Error.WriteLine("     : only include flow from emitters to collectors");
      Console.Error.WriteLine("  /oncp       | onlycomplete");
      Console.Error.WriteLine("     : only include completed cases");
      Console.Error.WriteLine("  /avg        | averagetotals");
      Console.Error.WriteLine("     : average the totals");
      Console.Error.WriteLine("");
      Console.Error.WriteLine("e.g. " + pname + " /byss /avg /pg=100 /time=2.71828 test.pnml");
    }

    static PNMLTokenGame.PNMLGame game = null;

    /// <summary>
    /// These counters are advanced by the reporter callbacks and compared with the limits by
    /// stopCriterionMet.
    /// </summary>
    static int nrGenerations = 0;
    static int nrCompletions = 0;
    static void incrGeneration() { nrGenerations ++; }
    /// <summary>
    /// With /pg=100 this writes a 'g' each time nrGenerations is a multiple of 100.
    /// </summary>
    static void indicateGeneration() {
      if (nrGenerations % progressGenerated == 0) Console.Error.Write('g');
    }
    static void incrCompletion() { nrCompletions ++; }
    static void indicateCompletion() {
      if (nrCompletions % progressCompleted == 0) Console.Error.Write('c');
    }
    static double indicateTime_prevTime = 0;
    static double indicateTime_prevByProgress = 0;
    /// <summary>
    /// Writes at most one 't' per call, when the time enters a new multiple of progressTime. For
    /// example, with /pt=0.5 a jump from 0.3 to 1.2 gives floor(2.4) = 2, not 0, so one 't' is
    /// written although two intervals passed.
    /// </summary>
    static void indicateTime(double nextTime) {
      if (nextTime == indicateTime_prevTime) return;
      double byProgress = Math.Floor(nextTime / progressTime);
      if (byProgress == indicateTime_prevByProgress) return;
      Console.Error.Write('t');
      indicateTime_prevByProgress = byProgress;
    }

    /// <summary>
    /// The comparisons are strict. With /g=10 the run continues until an 11th case is generated,
    /// and the time limit stops the run once the next consumption would fall after maxTime.
    /// </summary>
    static bool stopCriterionMet() {
      return nrGenerations > maxGenerated || nrCompletions > maxCompleted || game.TaskProcessor.NextConsumptionTime() > maxTime;
    }
    
    /// <summary>
    /// The rows in the order of the table's view, with the net objects (the from/to transitions,
    /// the role) as their text: WriteXml writes rows in table order and cannot write such objects.
    /// </summary>
    static DataTable writable(DataTable table) {
      // ToTable on the default view applies the sort set by the caller, so rows come out in sorted
      // order.
      var sorted = table.DefaultView.ToTable();
      // Clone copies the columns without rows; column types must be changed while the table is
      // still empty.
      var result = sorted.Clone();
      foreach (DataColumn col in result.Columns)
        if (!col.DataType.IsPrimitive && col.DataType != typeof(string)) col.DataType = typeof(string);
      foreach (DataRow row in sorted.Rows)
        result.Rows.Add(Array.ConvertAll(row.ItemArray, v => v is DBNull || v is ValueType || v is string ? v : v.ToString()));
      return result;
    }

    static void readAndSimulate(TextReader inputReader) {
      var doc = PNMLIO.PNMLIO.Import(new XmlTextReader(inputReader), null);
      // If import returns null, nothing is simulated and no XML is written for this input.
      if (doc == null) return;
      // Fields are static and overwritten per file, so stopCriterionMet always reads the game of
      // the file being simulated; the counters are reset for each file.
      nrGenerations = 0; nrCompletions = 0; indicateTime_prevByProgress = 0;
      game = new PNMLTokenGame.PNMLGame(doc, new PNMLTimedTaskProcessor(doc.GameState.TransitionMarking));
      game.ConsumptionIsFifo = !nonFifo;
      #region register reporters and possible observers
      #region unconditional reporters
      // These reporters are not referenced after construction, so any counting comes from
      // constructing them with the game and callback.
      var caseReporter = new PNMLNrGeneratedCasesReporter(game, incrGeneration);
      var completionReporter = new PNMLNrCompletedCasesReporter(game, incrCompletion);
      #endregion
      #region conditional gameplay observers (e.g. indicate progress on command line)
      if (progressGenerated > 0) {
        new PNMLNrGeneratedCasesReporter(game, indicateGeneration);
      }
      if (progressCompleted > 0) {
        new PNMLNrCompletedCasesReporter(game, indicateCompletion);
      }
      if (progressTime > 0) {
        game.TimeAdvanced += indicateTime;
      }
      #endregion
      #region reports (at end of gameplay)
      PNMLGameReport report;
      var monitor = new PNMLGameReporter();
      // The reporter watches this game; the same object is then used as the report read after the
      // run.
      monitor.Monitor(game);
      report = monitor as PNMLGameReport;
      #endregion
      #endregion
      #region simulate
      PNMLSimulator simulator;
      // A failure while running is only reported, and the code goes on to export the report
      // gathered so far.
      try {
        if (useSmSimulator) {
          simulator = new PNMLTokenGame.PNMLStateMachineSimulator(game, stopCriterionMet, null);
        } else {
          simulator = new PNMLTokenGame.PNMLSimulator(game, stopCriterionMet, null);
        }
        // The run is initialized before the simulator starts.
        game.InitializeRun(); simulator.Run();
      } catch (Exception ex) {
        Console.Error.WriteLine("Problems running: " + ex);
      }
      #endregion
      #region export results as XML
      // Each step replaces the report with a new one, in this order: completed cases are filtered
      // before emitter/collector flow, and both before aggregation and averaging.
      if (onlyComplete) report = report.OnlyComplete();
      if (onlyEC) report = report.OnlyFromEmitterToCollector();
      if (bySS) report = report.AggregatedBySourceAndSink();
      if (avgTotals) report = report.WithTotalsAveraged();
      var caseTable = report.ToTable(true);
      // The sort key depends on aggregation; writable later applies this view sort when copying
      // rows.
      if (!report.IsAggregated) caseTable.DefaultView.Sort = "case"; else caseTable.DefaultView.Sort = "from, to";
      var markingTable = report.RolesToTable();
      // Lists roles with the highest "% busy" first.
      markingTable.DefaultView.Sort = "% busy DESC";
      // The data set name becomes the root element of the written XML, and each input writes its
      // own document to standard output.
      var results = new DataSet("yassim");
      results.Tables.Add(writable(caseTable));
      results.Tables.Add(writable(markingTable));
      var xtw = new XmlTextWriter(Console.Out);
      xtw.Formatting = System.Xml.Formatting.Indented;
      results.WriteXml(xtw);
      #endregion
    }

    /// <summary>
    /// GetCommandLineArgs returns the program name first, which the loop skips.
    /// </summary>
    public static void Main() {
      try {
        var fns = Environment.GetCommandLineArgs();
        bool first = true;
        var filenames = new ArrayList();
        foreach (var arg in fns) {
          if (first) { first = false; continue; }
          if (arg.Length == 0) continue;
          // Value options are tried first and the chain stops at the first match. Only an argument
          // that matches none of them is checked as a flag, help, option or file. A repeated
          // option overwrites the earlier value.
          if (!scanDoubleOption(new[]{"t","time"}, ref maxTime, arg)
          &&  !scanInt32Option(new[]{"c","completed"}, ref maxCompleted, arg)
          &&  !scanInt32Option(new[]{"g","generated"}, ref maxGenerated, arg)
          &&  !scanDoubleOption(new[]{"pt","progresstime"}, ref progressTime, arg)
          &&  !scanInt32Option(new[]{"pc","progresscompleted"}, ref progressCompleted, arg)
          &&  !scanInt32Option(new[]{"pg","progressgenerated"}, ref progressGenerated, arg)) {
            if (scanValuelessOption(new[]{"nf","nonfifo"},arg)) nonFifo = true;
            else if (scanValuelessOption(new[]{"sm","statemachine"}, arg)) useSmSimulator = true;
            else if (scanValuelessOption(new[]{"byss","bysourcesink"},arg)) bySS = true;
            else if (scanValuelessOption(new[]{"onec","onlyemittercollector"},arg)) onlyEC = true;
            else if (scanValuelessOption(new[]{"oncp","onlycomplete"},arg)) onlyComplete = true;
            else if (scanValuelessOption(new[]{"avg","averagetotals"}, arg)) avgTotals = true;
            else if (scanValuelessOption(new[]{"?","h","help"},arg)) { writeHelp(); return; }
            else if (isOption(arg)) Console.Error.WriteLine("warning: nonexistent option '" + arg + "', ignored");
            else if (arg == "-" || File.Exists(arg)) filenames.Add(arg);
            else Console.Error.WriteLine("warning: nonexistent file '" + arg + "', ignored");
          }
        }
        /// possibilities:
        ///    running: with xmlfiles as parameters
        ///    running: without => use stdin
                     if (filenames.Count == 0) readAndSimulate(Console.In);
        else foreach (var fn in filenames) if ((string)fn == "-") readAndSimulate(Console.In);
             else readAndSimulate(new StreamReader((string)fn));
      } catch (Exception ex) { Console.Error.WriteLine("Fatal error: " + ex.Message); }
    }
  }
}
