/*
 * Logs each consumption as a "start" row and each production as a "complete" row in a DataTable.
 * Each row carries the reporter's current time, the case, the transition and the worker's role.
 * The table is created in the constructor and created again by initMonitoring, so every
 * StartMonitoring call begins an empty log. ResultTable returns the live table as it is being
 * filled.
 */
using System;
using System.Data;

using PNML;

using PNML.Collections;


namespace PNMLTokenGame
{
	/* a simple logger of activities being enacted throughout
	 * some PNML Workflow simulation: this just keeps a log of the activities.
	 */
    public class SimpleTableLogger : BaseReporter
    {
		private DataTable dt;

		public SimpleTableLogger()
		{
			initDataTable();
		}

		/// <summary>
		/// Because the table is replaced, a table fetched earlier from ResultTable keeps its old
		/// rows and stops growing.
		/// </summary>
		protected override void initMonitoring()
		{
			initDataTable();
		}

		private void initDataTable()
		{
            dt = new DataTable();
            dt.Columns.Add("Timestamp", typeof(double));
            dt.Columns.Add("Process instance", typeof(PNMLCase));
            dt.Columns.Add("Transition", typeof(PNMLTransition));
            dt.Columns.Add("Event", typeof(String));
            dt.Columns.Add("Originator", typeof(String));
        }

        protected override void reflectConsumed(PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO tokens)
        {
            DataRow newRow;

            newRow = dt.NewRow();
            // Now is the time of the last time-advance event, so rows logged between two advances
            // share a timestamp.
            newRow["Timestamp"] = Now;
			newRow["Process instance"] = job.Work.tokenCase;
			newRow["Transition"] = trans;
			newRow["Event"] = "start";
			// Work without a worker gets an empty originator rather than a null value.
			if (job.Worker == null)
				newRow["Originator"] = "";
			else
				newRow["Originator"] = job.Worker.Role.ToString();

            dt.Rows.Add(newRow);
        }

        protected override void reflectProduced(PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO tokens)
        {
            DataRow newRow;

            newRow = dt.NewRow();
            newRow["Timestamp"] = Now;
			newRow["Process instance"] = job.Work.tokenCase;
			newRow["Transition"] = trans;
			newRow["Event"] = "complete";
			if (job.Worker == null)
				newRow["Originator"] = "";
			else
				newRow["Originator"] = job.Worker.Role.ToString();

			dt.Rows.Add(newRow);
        }

		public override DataTable ResultTable
		{
			get { return dt; }
		}
    }
}
