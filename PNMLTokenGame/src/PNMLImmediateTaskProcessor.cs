/*
 * Task processor with no notion of time: an accepted job is put into the transition marking and
 * can be completed at once, so every pending job is also a complete job. Because of that,
 * CanAccept refuses new work while the marking yields any transition. Actors are always reported
 * as available, and allocated role time is an empty map.
 */
using System;
using System.Linq;

using PNML.Collections;

namespace PNMLTokenGame
{
	public class PNMLImmediateTaskProcessor : PNMLTaskProcessor
	{
		public PNMLImmediateTaskProcessor(PNMLTransitionMarking tm)
		{
			_jobs = tm;
		}

		public override bool CanAccept(PNML.PNMLTransition trans, PNML.PNMLCase tokenCase)
		{
			return !HasAnyCompleteJob();
		}

		public override bool Accept(PNML.PNMLTransition trans, PNML.PNMLJob job)
		{
			if (!CanAccept(trans, job.Work.tokenCase)) return false;

			_jobs.Add(trans, job);
			return true;
		}
		
		public override int NrPendingJobs(PNML.PNMLTransition trans)
		{
			return _jobs.Count(trans);
		}

		/// <summary>
		/// Always false, so no case ever counts as having work in progress in this processor.
		/// </summary>
		public override bool CaseHasAnyPendingJob(PNML.PNMLCase tokenCase)
		{
			return false;
		}
		
		public override IPNMLEnumerable<PNML.PNMLJob> CompletableJobs(PNML.PNMLTransition trans)
		{
			return _jobs.JobsFor(trans);
		}

		public override bool ActorIsAvailable(PNML.IPNMLActor actor)
		{
			return true;
		}

		public override PNML.IMap2Double AllocatedRoleTime()
		{
			return new PNML.Map2Double(0);	// a null map
		}

		public override PNML.PNMLJob CompleteJobLike(PNML.PNMLTransition trans, PNML.IPNMLJobSpec similarJob)
		{
			return _jobs.RemoveSomeMatch(trans, similarJob);
		}

		public override bool HasAnyPendingJob()
		{
			return !_jobs.HasNoJobs;
		}

		public override IPNMLEnumerable<PNML.PNMLTransition> TransitionsWithCompleteJobs()
		{
			return _jobs;
		}

		#region private
		readonly PNMLTransitionMarking _jobs;
		#endregion
	}
}
