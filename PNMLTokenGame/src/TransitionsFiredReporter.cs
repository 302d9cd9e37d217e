/*
 * Counts per transition how many firings started and how many finished, fed by the consumed and
 * produced callbacks it overrides from its base reporter, and shows the counts as a table. The
 * public maps and the table are read through Clone of the internal maps.
 */
using System.Data;

using PNML;
using PNML.Collections;
using PNMLUtilities;

namespace PNMLTokenGame {
	/// <summary> Keeps track of how many times PNMLTransitions get fired. </summary>
	public class TransitionsFiredReporter : BaseReporter {
		private readonly Map2Integer _consumptions = new Map2Integer(0);
		private readonly Map2Integer _productions = new Map2Integer(0);
		private int _difftranscount;

		public IMap2Integer Consumptions {
			get { return _consumptions.Clone; }
		}

		public int NrOfDifferentTransitionsFiredCount {
			get { return _difftranscount; }
		}

		public IMap2Integer Productions {
			get { return _productions.Clone; }
		}

		/// <summary>
		/// A count still at 0 marks the transition's first start, which raises the number of
		/// distinct transitions fired.
		/// </summary>
		protected override void reflectConsumed(PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO tokens) {
			int oldCons = _consumptions[trans];
			if (oldCons == 0)
				_difftranscount++;
			_consumptions[trans] = oldCons + 1;
		}

		protected override void reflectProduced(PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO tokens) {
			_productions[trans] = _productions[trans] + 1;
		}

		public override DataTable ResultTable {
			get {
				DataTable result = new DataTable();
				result.Columns.Add(new DataColumn("Transition", typeof (PNMLTransition)));
				result.Columns.Add(new DataColumn("Transition name", typeof (string)));
				result.Columns.Add(new DataColumn("Started", typeof (int)));
				result.Columns.Add(new DataColumn("Completed", typeof (int)));
				result.Columns["Transition"].ColumnMapping = MappingType.Hidden;
				if (_consumptions == null || _productions == null) return result;
				IMap2Integer consumed = _consumptions.Clone;
				IMap2Integer produced = _productions.Clone;
				// Rows follow the transitions in the started map, so a transition counted only in
				// productions gets no row.
				foreach (PNMLTransition t in consumed.Domain) {
					DataRow row = result.NewRow();
					row["Transition"] = t;
					row["Transition name"] = t.ToString();
					row["Started"] = consumed[t];
					row["Completed"] = produced[t];
					result.Rows.Add(row);
				}
				return result;
			}
		}
	}
}
