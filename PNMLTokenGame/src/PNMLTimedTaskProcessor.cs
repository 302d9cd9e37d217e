/*
 * Task processor that keeps a clock: _nextConsumptionTime is the current time, and each accepted
 * job is stored with a due time equal to that clock plus the job's processing time.
 * AdvanceToNextProductionTime moves the clock to the earliest due time in the marking. Jobs can be
 * completed only while the clock equals that earliest time. CanAccept refuses work while such due
 * jobs are waiting, so completions are drained before new work begins.
 */
using System;
using System.Linq;


using PNML;
using PNML.Collections;

namespace PNMLTokenGame
{
	public class PNMLTimedTaskProcessor : PNMLTaskProcessor, IPNMLTimedTaskProcessor
	{
		readonly IPNMLTimedTransitionMarking _jobs;
		double _nextConsumptionTime;

		public PNMLTimedTaskProcessor(IPNMLTimedTransitionMarking tm)
		{
			_jobs = tm;
		}

		#region IPNMLTimedTaskProcessor Members
		public double NextConsumptionTime()
		{
			return _nextConsumptionTime;
		}

		PNMLTimedTaskProcessor(double ntc)
		{
			_nextConsumptionTime = ntc;
		}


		public bool AdvanceToNextProductionTime()
		{
			double productionTime = _jobs.NextProductionTime;


			// Returns false when the clock already sits at the next production time or that time
			// is infinite. For example, with the clock at 3 and the next job due at 5, the clock
			// moves to 5 and the result is true.
			if (this.NextConsumptionTime() == productionTime) return false;

			if (double.IsPositiveInfinity(productionTime)) return false;

			_nextConsumptionTime = productionTime;
			return true;
		}
		#endregion

		public override bool CanAccept(PNMLTransition trans, PNMLCase tokenCase)
		{
			return !this.HasAnyCompleteJob();
		}

		public override bool Accept(PNMLTransition trans, PNMLJob job)
		{
			if (!CanAccept(trans, job.Work.tokenCase)) return false;

			// Example: with the clock at 4.0 and a processing time of 2.5, the job falls due at
			// 6.5.
			_jobs.Add(trans, this.NextConsumptionTime() + job.ProcessingTime, job);
			return true;
		}

		public override int NrPendingJobs(PNMLTransition trans)
		{
			return _jobs.Count(trans);
		}

		public override bool HasAnyPendingJob()
		{
			return !_jobs.HasNoJobs;
		}

		public override bool CaseHasAnyPendingJob(PNMLCase tokenCase)
		{
			return null != _jobs.SomeJobFor(tokenCase);
		}

		public override IPNMLEnumerable<PNMLJob> CompletableJobs(PNMLTransition trans)
		{
			return _jobs.PendingJobsFor(this.NextConsumptionTime(), trans);
		}

		public override IPNMLEnumerable<PNMLTransition> TransitionsWithCompleteJobs()
		{
			// Transitions count as complete only when the clock sits exactly at the earliest due
			// time; at any other time an empty collection is returned.
			if (this.NextConsumptionTime() == _jobs.NextProductionTime)
			{
				return _jobs.TransitionsToProduceNext;
			}

			return new PNMLs<PNMLTransition>();
		}

		public override PNMLJob CompleteJobLike(PNMLTransition trans, IPNMLJobSpec similarJob)
		{
			if (this.NextConsumptionTime() == _jobs.NextProductionTime)
			{
				return _jobs.RemoveSomeMatchIfNext(trans, similarJob);
			}

			return null;
		}

		public override IMap2Double AllocatedRoleTime()
		{
			return _jobs.AllocatedRoleTime(this.NextConsumptionTime());
		}

		public override bool ActorIsAvailable(IPNMLActor actor)
		{
			return _jobs.ActorIsAvailable(actor);
		}

	}
}
