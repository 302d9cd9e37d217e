/*
 * Reports how busy each role was. Every consumption adds the job's processing time to the worker's
 * role, and ResultTable turns these sums into a percentage of the time available to that role.
 */
using System.Data;

using PNML;

using PNML.Collections;


namespace PNMLTokenGame
{
	public class ResourceReporter : BaseReporter
	{
		Map2Double _workedTime;

		protected override void initMonitoring()
		{
			_workedTime = new Map2Double(0);
		}

		public override DataTable ResultTable
		{
			get
			{
				DataTable dt = new DataTable();
				dt.Columns.Add(new DataColumn("role", typeof(PNMLRole)));
				dt.Columns.Add(new DataColumn("rolename", typeof(string)));
				dt.Columns.Add(new DataColumn("% busy", typeof(double)));

				dt.Columns["role"].ColumnMapping = MappingType.Hidden;

				double now = Now;

				// Before any time has passed, or before monitoring has started, the table has its
				// columns but no rows.
				if (now == 0 || _workedTime == null) return dt;

				IMap2Double map = _workedTime.Clone; // clone - it could otherwise change while using

				foreach (PNMLRole r in map.Domain)
				{
					int c = r.Count;
					if (c > 0)
					{
						DataRow row = dt.NewRow();

						row["role"] = r;
						if (r.Name == "")
							row["rolename"] = r.Id;
						else
							row["rolename"] = r.Name;
						// Worked time is divided by the role's count times the current time. For
						// example, 30 worked by a role of count 2 at time 50 gives 100*30/(2*50) =
						// 30%.
						row["% busy"] = 100 * map[r] / (c * (now));

						dt.Rows.Add(row);
					}

				}

				return dt;
			}
		}

		protected override void reflectConsumed(PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO tokens)
		{
			if (job.Worker == null)
				return;
			PNMLRole jobR = job.Worker.Role;

			// Jobs without a worker return early above, so they add nothing to any role.
			_workedTime[jobR] = _workedTime[jobR] + job.ProcessingTime;
		}

		protected override void reflectProduced(PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO tokens)
		{
		}

	}
}
