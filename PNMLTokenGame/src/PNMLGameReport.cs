/*
 * Accumulates per-case statistics of a running token game and derives report views from them.
 * PNMLGameReporter subscribes to a game's Consumed and Produced events, numbers every event in one
 * shared sequence and feeds it to the PNMLCaseReport of the token's case, or to one report for
 * tokens without a case. Derived reports (clones, filtered, averaged or aggregated by source and
 * sink) copy or combine these case reports while m_original keeps pointing at the live reporter,
 * which still supplies the clock, role times and collection counts.
 */
using System;
using System.Data;
using System.Collections;

using PNML;
using PNML.Collections;

namespace PNMLTokenGame {
	/// <summary> records (accumulates) case handling data of a PNMLGame. </summary>
	/// <remarks> Cases are identified by the value of the case property. Not all tokens need be part of a case. </remarks>
	public class PNMLGameReport {
		private delegate bool ComparePNMLCaseReportDelegate(PNMLCaseReport cr1, PNMLCaseReport cr2);
		private delegate PNMLCaseReport ModifyPNMLCaseReportDelegate(PNMLCaseReport cr);
		private delegate bool SelectPNMLCaseReportDelegate(PNMLCaseReport cr);

		#region inner classes

		/// <summary> summarizes all data for one token case. </summary>
		protected class PNMLCaseReport {
			private readonly PNMLCase _case;

			/// <summary>
			/// Sequence numbers come from the reporter's shared event counter; starting at
			/// int.MaxValue and 0 means an unused report never supplies the first or last side in
			/// Combined against a used one.
			/// </summary>
			private int _firstSeqNr = int.MaxValue;
			private int _lastSeqNr;

			private PNMLTransition _firstTrans;
			private PNMLTransition _lastTrans;

			private double _startTime = double.PositiveInfinity;
			private double _endTime = double.NegativeInfinity;
			private double _cycleTime;
			private double _totalCost;
			private double _totalAllocatedProcessingTime;
			private double _totalPastWaitingTime;         // intervals (during which at least one token for this case has been emitted (nrEmittedCases >= 1), but the case has not fully completed (!IsComplete), and nrPendingJobs == 0)

			private int _nrConsumptions;
			private int _nrProductions;

			/// <summary>
			/// A case report starts as one unemitted case and an emitter production moves it to
			/// emitted, so unemitted plus emitted is the number of cases the report stands for,
			/// summed by Combined and used as the divisor in AverageTotals.
			/// </summary>
			private int _nrUnemittedCases = 1;
			private int _nrEmittedCases;
			private int _nrCollectedCases;
			private int _nrCompleteCases;   // == 1 when this case was ever derived from a single token that has completed all its processing work
			                                // (typically, _nrCompleteCases will always remain 0 when the PNet contains initial tokens without a case).
			private IMap2Double _nrCollections = new Map2Double(0);

			private double _waitingSince = double.NegativeInfinity;

			public PNMLCaseReport(PNMLCase tokenCase) {
				_case = tokenCase;
			}

			private int nrCases() { return _nrUnemittedCases + _nrEmittedCases; }

			/// <summary>
			/// Started but unfinished jobs; both counts include only transitions with input places,
			/// so the difference stays balanced.
			/// </summary>
			private int nrPendingJobs() { return _nrConsumptions - _nrProductions; }

			public double TotalTime() { return IsUsed(this) ? _endTime - _startTime : 0.0; }

			public IMap2Double NrCollections() { return _nrCollections; }

			public PNMLTransition FirstTransition() { return _firstTrans; }

			public PNMLCaseReport Clone() {
				PNMLCaseReport cln = new PNMLCaseReport(this._case);

				cln._firstSeqNr = this._firstSeqNr;
				cln._lastSeqNr = this._lastSeqNr;

				cln._firstTrans = this._firstTrans;
				cln._lastTrans = this._lastTrans;

				cln._startTime = this._startTime;
				cln._endTime = this._endTime;

				cln._cycleTime = this._cycleTime;
				cln._totalCost = this._totalCost;
				cln._totalAllocatedProcessingTime = this._totalAllocatedProcessingTime;
				cln._totalPastWaitingTime = this._totalPastWaitingTime;

				cln._nrConsumptions = this._nrConsumptions;
				cln._nrProductions = this._nrProductions;

				cln._nrUnemittedCases = this._nrUnemittedCases;
				cln._nrEmittedCases = this._nrEmittedCases;
				cln._nrCollectedCases = this._nrCollectedCases;
				cln._nrCompleteCases = this._nrCompleteCases;

				cln._waitingSince = this._waitingSince;

				cln._nrCollections = this._nrCollections.Clone;

				return cln;
			}

			/// <summary>
			/// Merges two reports into one standing for both sets of cases; two reports for the
			/// same case object give a copy of this one, not a sum. The start side (first sequence
			/// number, transition, time and case) comes from the report that fired first, the end
			/// side from the one that fired last, ties going to otherCr; counts, times and
			/// collections are added and the earlier waiting mark is kept. Example: this spans
			/// events 3 to 10, other 5 to 8, so both sides come from this.
			/// </summary>
			public PNMLCaseReport Combined(PNMLCaseReport otherCr) {
				if (this._case == otherCr._case) return this.Clone();

				PNMLCaseReport cmb;

				if (this._firstSeqNr < otherCr._firstSeqNr) {
					cmb = new PNMLCaseReport(_case);

					cmb._firstSeqNr = this._firstSeqNr;
					cmb._firstTrans = this._firstTrans;
					cmb._startTime = this._startTime;
				}
				else {
					cmb = new PNMLCaseReport(otherCr._case);

					cmb._firstSeqNr = otherCr._firstSeqNr;
					cmb._firstTrans = otherCr._firstTrans;
					cmb._startTime = otherCr._startTime;
				}

				if (this._lastSeqNr > otherCr._lastSeqNr) {
					cmb._lastSeqNr = this._lastSeqNr;
					cmb._lastTrans = this._lastTrans;
					cmb._endTime = this._endTime;
				}
				else {
					cmb._lastSeqNr = otherCr._lastSeqNr;
					cmb._lastTrans = otherCr._lastTrans;
					cmb._endTime = otherCr._endTime;
				}

				cmb._waitingSince = Math.Min(this._waitingSince, otherCr._waitingSince);

				cmb._cycleTime = this._cycleTime + otherCr._cycleTime;
				cmb._totalCost = this._totalCost + otherCr._totalCost;
				cmb._totalAllocatedProcessingTime = this._totalAllocatedProcessingTime + otherCr._totalAllocatedProcessingTime;
				cmb._totalPastWaitingTime = this._totalPastWaitingTime + otherCr._totalPastWaitingTime;

				cmb._nrConsumptions = this._nrConsumptions + otherCr._nrConsumptions;
				cmb._nrProductions = this._nrProductions + otherCr._nrProductions;

				cmb._nrUnemittedCases = this._nrUnemittedCases + otherCr._nrUnemittedCases;
				cmb._nrEmittedCases = this._nrEmittedCases + otherCr._nrEmittedCases;
				cmb._nrCollectedCases = this._nrCollectedCases + otherCr._nrCollectedCases;
				cmb._nrCompleteCases = this._nrCompleteCases + otherCr._nrCompleteCases;

				cmb._nrCollections = this._nrCollections.ElementWise(Map2Double.AddDouble, otherCr._nrCollections);

				return cmb;
			}

			/// <summary>
			/// Adds idle time up to now to the past waiting total. Nothing happens unless time has
			/// passed the waiting mark, some case was emitted and not all are complete. Time counts
			/// only while no job is pending, but the mark moves to now either way. Example: mark 4,
			/// now 10, no pending job adds 6; with one pending job nothing is added; the mark
			/// becomes 10 in both.
			/// </summary>
			public void UpdateWaitingTime(double now) {
				if (now <= _waitingSince) return;
				if (_nrEmittedCases == 0) return;
				if (IsComplete(this)) return;
				if (this.nrPendingJobs() == 0) _totalPastWaitingTime += now - _waitingSince;
				_waitingSince = now;
			}

			public static bool AlwaysEquivalent(PNMLCaseReport cr1, PNMLCaseReport cr2) { return true; }

			public static bool HaveSameSourceAndSink(PNMLCaseReport cr1, PNMLCaseReport cr2) {
				return cr1._firstTrans == cr2._firstTrans && cr1._lastTrans == cr2._lastTrans;
			}

			/// <summary>
			/// Divides cost, work, waiting and cycle time by the number of cases, leaving counts
			/// and start and end times as totals; with zero cases the copy stays undivided.
			/// Example: 4 combined cases with cost 20 give cost 5. The result holds cr's own
			/// collections map, not the cloned one.
			/// </summary>
			public static PNMLCaseReport AverageTotals(PNMLCaseReport cr) {
				PNMLCaseReport avg = cr.Clone();
				int nrCases = cr.nrCases();
				if (nrCases == 0) return avg;
				avg._totalCost /= nrCases;
				avg._totalAllocatedProcessingTime /= nrCases;
				avg._totalPastWaitingTime /= nrCases;
				avg._cycleTime /= nrCases;
				avg._nrCollections = cr._nrCollections;
				return avg;
			}

			/// <summary>
			/// True when no case is left unemitted and every emitted case had its latest production
			/// at a collector, as counted by _nrCollectedCases, a per-case flag that Combined sums.
			/// </summary>
			public static bool FromEmitterToCollector(PNMLCaseReport cr) {
				return (cr._nrUnemittedCases == 0 && cr._nrCollectedCases == cr._nrEmittedCases);
			}

			public static bool Everything(PNMLCaseReport cr) { return true; }

			public static bool IsComplete(PNMLCaseReport cr) { return cr._nrCompleteCases == cr._nrUnemittedCases + cr._nrEmittedCases; }
			public static bool IsIncomplete(PNMLCaseReport cr) { return !IsComplete(cr); }
			public static bool IsUsed(PNMLCaseReport cr) { return cr._firstTrans != null; }

			/// <summary>
			/// Records a job start. Transitions without input places are ignored, so they move no
			/// counts, sequence numbers or times. The first event fixes the first transition, start
			/// time and waiting mark; each event moves the last transition and end time.
			/// </summary>
			public void ReflectConsumption(PNMLJob job, PNMLTransition trans, int seqNr, double now) {
				if (trans.PreDerefBag.IsEmpty) return;

				_firstSeqNr = Math.Min(_firstSeqNr, seqNr);
				_lastSeqNr = Math.Max(_lastSeqNr, seqNr);

				if (_firstTrans == null) {
					_firstTrans = trans;
					_startTime = now;
					_waitingSince = now;
				}
				_lastTrans = trans;
				_endTime = now;

				// Waiting time is settled before counting the consumption, so the idle stretch up
				// to now is judged with the old pending count; counting first would drop it as
				// busy time.
				UpdateWaitingTime(now);
				_nrConsumptions++;

				_totalAllocatedProcessingTime += job.ProcessingTime;
				_totalCost += trans.ProcessingCost(job);
			}

			/// <summary>
			/// Records a job end; productions count only for transitions with input places, as in
			/// ReflectConsumption. When no job remains pending the waiting mark restarts, and if
			/// the case also has no tokens left and the transition is a collector, one case counts
			/// as complete.
			/// </summary>
			public void ReflectProduction(PNMLJob job, PNMLTransition trans, int seqNr, double now, bool hasAnyTokensLeft) {
				if (!trans.PreDerefBag.IsEmpty)
					_nrProductions++;
				if (_firstTrans == null) {
					_firstTrans = trans;
					_startTime = now;
				}
				_lastTrans = trans;
				_endTime = now;
				_cycleTime = _endTime - _startTime;

				if (nrPendingJobs() == 0) {
					_waitingSince = now;
					if (!hasAnyTokensLeft && trans.IsCollector)
						_nrCompleteCases++;
				}

				if (trans.IsEmitter) {
					_nrUnemittedCases--;
					_nrEmittedCases++;
				}
				if (trans.IsCollector) {
					_nrCollections[trans]++;
					_nrCollectedCases = 1;
				}
				else
					_nrCollectedCases = 0;
			}

			/// <summary>
			/// Appends one row, filling only the columns the table defines and storing a missing
			/// case or transition as DBNull; the uncased report is skipped if it saw no event.
			/// </summary>
			public void AddAsTableRows(DataTable dt) {
				if (_case == null && !IsUsed(this)) return;

				DataRow row = dt.NewRow();
				if (dt.Columns.Contains("case")) {
					if (_case == null)
						row["case"] = DBNull.Value;
					else
						row["case"] = _case.SeqNr;
				}
				if (dt.Columns.Contains("from")) {
					if (_firstTrans == null)
						row["from"] = DBNull.Value;
					else
						row["from"] = _firstTrans;
				}
				if (dt.Columns.Contains("to")) {
					if (_lastTrans == null)
						row["to"] = DBNull.Value;
					else
						row["to"] = _lastTrans;
				}
				if (dt.Columns.Contains("completed"))
					row["completed"] = _nrCompleteCases;
				if (dt.Columns.Contains("start time"))
					row["start time"] = _startTime;
				if (dt.Columns.Contains("end time"))
					row["end time"] = _endTime;
				if (dt.Columns.Contains("cycle time"))
					row["cycle time"] = _cycleTime;
				if (dt.Columns.Contains("cost"))
					row["cost"] = _totalCost;
				if (dt.Columns.Contains("work time"))
					row["work time"] = _totalAllocatedProcessingTime;
				if (dt.Columns.Contains("wait time"))
					row["wait time"] = _totalPastWaitingTime;
				if (dt.Columns.Contains("productions"))
					row["productions"] = _nrProductions;
				if (dt.Columns.Contains("pending jobs"))
					row["pending jobs"] = nrPendingJobs();
				dt.Rows.Add(row);
			}
		}

		#endregion

		/// <summary>
		/// The live reporter behind this report: a reporter points at itself, derived reports at
		/// the one they came from, which supplies the clock, role times and collection counts.
		/// </summary>
		protected PNMLGameReporter m_original;

		protected bool m_isAggregated;
		private readonly Hashtable _caseReports = new Hashtable();
		private PNMLCaseReport _uncasedReport = new PNMLCaseReport(null);

		protected IEnumerable Cases {
			get { return _caseReports.Keys; }
		}

		public bool IsDerived {
			get { return m_original != this; }
		}

		public bool IsAggregated { get { return m_isAggregated; } }


		///<summary> total time between first event in first case and last event in last case </summary>
		public double TotalTimeBetweenEvents {
			get { return CollapsedIntoSingleCase().TotalTime(); }
		}
		///<summary> total time between NextProductionTime at start and NextProductionTime at end </summary>
		public double TotalTimeMonitored {
			// Zero until a game is monitored; otherwise the current clock minus the clock at
			// Monitor time, so a start of 5 and a clock of 25 give 20.
			get {
				if (Double.IsNegativeInfinity(m_original.StartTime))
					return 0.0;
				else
					return m_original.NextConsumptionTime - m_original.StartTime;
			}
		}

		public virtual IMap2Double TotalRoleTime {
			get { return m_original.TotalRoleTime; }
		}
		public virtual IMap2Double AllocatedRoleTime {
			get { return m_original.AllocatedRoleTime; }
		}

		protected void Clear() {
			_caseReports.Clear();
			_uncasedReport = new PNMLCaseReport(null);
		}

		/// <summary>
		/// Reading a case without a report creates and stores an empty one, so lookups add to Cases
		/// and Count; null selects the uncased report.
		/// </summary>
		protected PNMLCaseReport this[PNMLCase tokenCase] {
			get {
				if (tokenCase == null)
					return _uncasedReport;
				else {
					if (!_caseReports.ContainsKey(tokenCase))
						_caseReports.Add(tokenCase, new PNMLCaseReport(tokenCase));
					return (PNMLCaseReport)_caseReports[tokenCase];
				}
			}
			set {
				if (tokenCase == null)
					_uncasedReport = value;
				else {
					if (!_caseReports.ContainsKey(tokenCase))
						_caseReports.Add(tokenCase, value);
					else
						_caseReports[tokenCase] = value;
				}
			}
		}

		/// <summary>
		/// One row per role with members, giving the share of the members' time spent busy, where
		/// busy time is total minus allocated role time. Example: 2 members, 50 time units
		/// monitored and 40 busy give 100*40/(2*50) = 40. With no monitored time the table stays
		/// empty, avoiding a division by zero.
		/// </summary>
		public virtual DataTable RolesToTable() {
			DataTable result = new DataTable("utilization");
			result.Columns.Add(new DataColumn("role", typeof(PNMLRole)));
			result.Columns.Add(new DataColumn("rolename", typeof(string)));
			result.Columns.Add(new DataColumn("% busy", typeof(double)));
			result.Columns["role"].ColumnMapping = MappingType.Hidden;
			double totalt = TotalTimeMonitored;
			if (totalt == 0)
				return result;
			IMap2Double busyTimes = TotalRoleTime.ElementWise(Map2Double.SubtractDouble, AllocatedRoleTime);
			foreach (PNMLRole r in busyTimes.Domain) {
				int roleCount = r.Count;
				if (roleCount > 0) {
					DataRow row = result.NewRow();
					row["role"] = r;
					if (r.Name == "")
						row["rolename"] = r.Id;
					else
						row["rolename"] = r.Name;
					row["% busy"] = 100.0 * busyTimes[r] / (roleCount * totalt);
					result.Rows.Add(row);
				}
			}
			return result;
		}

		/// <summary>
		/// Plain reports get one row per case with its number and a yes/no completed? column;
		/// aggregated ones drop the number and show collected and completed counts. fullMode adds
		/// four more columns. Case rows come first, then the uncased one.
		/// </summary>
		public virtual DataTable ToTable(bool fullMode) {
			DataTable result = new DataTable("cases");
			if (!m_isAggregated)
				result.Columns.Add(new DataColumn("case", typeof(int)));
			result.Columns.Add(new DataColumn("from", typeof(PNMLTransition)));
			result.Columns.Add(new DataColumn("to", typeof(PNMLTransition)));
			if (m_isAggregated)
				result.Columns.Add(new DataColumn("collected", typeof(int)));
			if (m_isAggregated)
				result.Columns.Add(new DataColumn("completed", typeof(int)));
			else
				result.Columns.Add(new DataColumn("completed", typeof(string)));
			result.Columns.Add(new DataColumn("wait time", typeof(double)));
			result.Columns.Add(new DataColumn("cycle time", typeof(double)));
			result.Columns.Add(new DataColumn("work time", typeof(double)));
			result.Columns.Add(new DataColumn("cost", typeof(double)));
			if (fullMode) {
				result.Columns.Add(new DataColumn("start time", typeof(double)));
				result.Columns.Add(new DataColumn("end time", typeof(double)));
				result.Columns.Add(new DataColumn("pending jobs", typeof(int)));
				result.Columns.Add(new DataColumn("productions", typeof(int)));
			}
			foreach (PNMLCase c in _caseReports.Keys)
				this[c].AddAsTableRows(result);
			this[null].AddAsTableRows(result);

			// Collected is looked up from each row's from and to transitions; a DBNull transition
			// fails the cast and leaves collected empty. The hashtable caches per-source sums
			// across rows.
			if (result.Columns.Contains("collected")) {
				Hashtable nrcollections = new Hashtable();
				foreach (DataRow r in result.Rows)
					try {
						r["collected"] = nrOfCollections((PNMLTransition)r["from"], (PNMLTransition)r["to"], nrcollections);
					}
					catch (InvalidCastException) { }
			}

			if (!m_isAggregated) {
				foreach (DataRow r in result.Rows)
					if (Convert.ToInt32(r["completed"]) == 0)
						r["completed"] = "no";
					else
						r["completed"] = "yes";
				result.Columns["completed"].ColumnName = "completed?";
			}
			return result;
		}

		/// <summary>
		/// Counts how often cases starting at source were collected at sink. The first request for
		/// a source sums the collection maps of m_original's uncased report and of every case
		/// report whose first transition is source, then caches the sum; using m_original keeps the
		/// counts per case even in aggregated reports. Example: two cases starting at A, each
		/// collected once at B, give 2.
		/// </summary>
		private int nrOfCollections(PNMLTransition source, PNMLTransition sink, Hashtable source2NrCollections) {
			if (source == null || sink == null)
				return 0;
			if (!source2NrCollections.Contains(source)) {
				source2NrCollections.Add(source, m_original[null].FirstTransition() == source ? m_original[null].NrCollections() : new Map2Double(0));
				foreach (PNMLCase c in m_original.Cases)
					if (m_original[c].FirstTransition() == source)
						source2NrCollections[source] = ((IMap2Double)source2NrCollections[source]).ElementWise(Map2Double.AddDouble, m_original[c].NrCollections());
			}
			return Convert.ToInt32(((IMap2Double)source2NrCollections[source])[sink]);
		}

		/// <summary>
		/// Groups case reports with comparer. Each case is compared with the own report of each
		/// group's first case; a match merges it into that group, a match with the uncased report
		/// merges it into the uncased one, and otherwise it starts a group keyed by itself with a
		/// cloned report. AlwaysEquivalent thus folds every case into the uncased report. Combined
		/// returns new reports, so the shared uncased object is not altered.
		/// </summary>
		private PNMLGameReport aggregated(ComparePNMLCaseReportDelegate comparer) {
			PNMLGameReport res = new PNMLGameReport();
			res.m_original = m_original;
			res.m_isAggregated = true;
			res[null] = this[null];
			Hashtable equivalenceClasses = new Hashtable();

			foreach (PNMLCase c in _caseReports.Keys) {
				PNMLCase repcase = null;
				foreach (PNMLCase ec in equivalenceClasses.Keys)
					if (comparer(this[ec], this[c])) {
						repcase = ec;
						break;
					}
				if (repcase == null && !comparer(this[null], this[c])) {
					equivalenceClasses.Add(c, this[c]);
					res[c] = this[c].Clone();
				}
				else
					res[repcase] = res[repcase].Combined(this[c]);
			}
			return res;
		}

		private PNMLCaseReport CollapsedIntoSingleCase() {
			return aggregated(PNMLCaseReport.AlwaysEquivalent)[null];
		}

		public virtual PNMLGameReport AggregatedBySourceAndSink() {
			return aggregated(PNMLCaseReport.HaveSameSourceAndSink);
		}

		/// <summary>
		/// An unaggregated report stands for one case per report, so its values come back
		/// unchanged.
		/// </summary>
		public PNMLGameReport WithTotalsAveraged() {
			return filtered(new ModifyPNMLCaseReportDelegate(PNMLCaseReport.AverageTotals));
		}

		private PNMLGameReport filtered(ModifyPNMLCaseReportDelegate selector) {
			PNMLGameReport res = new PNMLGameReport();
			res.m_original = m_original;
			res.m_isAggregated = m_isAggregated;

			foreach (PNMLCase c in _caseReports.Keys)
				res[c] = selector(this[c]);
			res[null] = selector(this[null]);
			return res;
		}

		private PNMLGameReport filtered(SelectPNMLCaseReportDelegate selector) {
			PNMLGameReport res = new PNMLGameReport();
			res.m_original = m_original;
			res.m_isAggregated = m_isAggregated;

			foreach (PNMLCase c in _caseReports.Keys)
				if (selector(this[c]))
					res[c] = this[c].Clone();
			if (selector(this[null]))
				res[null] = this[null].Clone();
			return res;
		}

		public PNMLGameReport Clone() {
			return filtered(new SelectPNMLCaseReportDelegate(PNMLCaseReport.Everything));
		}

		public PNMLGameReport OnlyFromEmitterToCollector() {
			return filtered(new SelectPNMLCaseReportDelegate(PNMLCaseReport.FromEmitterToCollector));
		}

		public PNMLGameReport OnlyComplete() {
			return filtered(new SelectPNMLCaseReportDelegate(PNMLCaseReport.IsComplete));
		}

		public PNMLGameReport OnlyIncomplete() {
			return filtered(new SelectPNMLCaseReportDelegate(PNMLCaseReport.IsIncomplete));
		}

		public int Count {
			get {
				return _caseReports.Count + (PNMLCaseReport.IsUsed(_uncasedReport) ? 1 : 0);
			}
		}
	}

	/// <summary> provides functionality to add to the report in PNMLGameReport </summary>
	public class PNMLGameReporter : PNMLGameReport {
		private PNMLGame _game;

		private int _nrReflections;

		public PNMLGame GameStateBeingMonitored {
			get { return _game; }
		}

		private double _startTime = double.NegativeInfinity;
		/// <summary>
		/// Starts at the allocated role time when monitoring begins and grows by each consumed
		/// job's processing time for its worker's role.
		/// </summary>
		private IMap2Double _totalRoleTime = new Map2Double(0);
		private double updateWaitingTimes_lastUpdated = double.NegativeInfinity;

		public PNMLGameReporter()
			: base() {
			m_original = this;
		}

		/// <summary>
		/// Moves the event subscriptions to gameState, records the starting clock and role times,
		/// and drops all earlier case data and the event counter; null stops monitoring.
		/// </summary>
		public void Monitor(PNMLGame gameState) {
			if (_game != null) {
				_game.Consumed -= reflectConsumption;
				_game.Produced -= this.reflectProduction;
			}
			_game = gameState;
			if (_game != null) {
				_game.Consumed += reflectConsumption;
				_game.Produced += this.reflectProduction;
				_totalRoleTime = this.AllocatedRoleTime;
				_startTime = this.NextConsumptionTime;
			}
			else {
				_totalRoleTime = new Map2Double(0);
				_startTime = double.NegativeInfinity;
			}
			this.Clear();
			_nrReflections = 0;
		}

		public double StartTime {
			get { return _startTime; }
		}

		public double NextConsumptionTime {
			get { return _game.TaskProcessor.NextConsumptionTime(); }
		}

		public override IMap2Double TotalRoleTime {
			get { return _totalRoleTime; }
		}

		public override IMap2Double AllocatedRoleTime {
			get { return _game.TaskProcessor.AllocatedRoleTime(); }
		}

		private void reflectConsumption(PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO tokens) {
			if (_game == null) return;
			_nrReflections++;
			this[job.Work.tokenCase].ReflectConsumption(job, trans, _nrReflections, NextConsumptionTime);
			if (job.Worker != null && job.Worker.Role != null)
				_totalRoleTime[job.Worker.Role] += job.ProcessingTime;
		}

		/// <summary>
		/// Uses the uncased report when the job has no work or case; whether a token of that case
		/// remains in the marking tells the report whether the case may be complete.
		/// </summary>
		private void reflectProduction(PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO tokens) {
			if (_game == null) return;
			_nrReflections++;
			if (job.Work == null || job.Work.tokenCase == null)
				this[null].ReflectProduction(job, trans, _nrReflections, NextConsumptionTime, _game.PlaceMarking.SomeTokenFor(null) != null);
			else
				this[job.Work.tokenCase].ReflectProduction(job, trans, _nrReflections, NextConsumptionTime, _game.PlaceMarking.SomeTokenFor(job.Work.tokenCase) != null);
		}

		/// <summary>
		/// Waiting times are brought up to the clock first; the table is built from a clone, whose
		/// ToTable is the base version.
		/// </summary>
		public override DataTable ToTable(bool fullMode) {
			updateWaitingTimes();
			return Clone().ToTable(fullMode);
		}

		public override DataTable RolesToTable() {
			updateWaitingTimes();
			return Clone().RolesToTable();
		}

		public override PNMLGameReport AggregatedBySourceAndSink() {
			updateWaitingTimes();
			return base.AggregatedBySourceAndSink();
		}

		/// <summary>
		/// Runs once per clock value, advancing every case report's and the uncased report's
		/// waiting time to the current clock.
		/// </summary>
		private void updateWaitingTimes() {
			if (NextConsumptionTime > updateWaitingTimes_lastUpdated) {
				updateWaitingTimes_lastUpdated = NextConsumptionTime;
				foreach (PNMLCase c in Cases)
					this[c].UpdateWaitingTime(updateWaitingTimes_lastUpdated);
				this[null].UpdateWaitingTime(NextConsumptionTime);
			}
		}
	}
}
