/*
 * Shared base for task processors. Subclasses supply the job store through the abstract members,
 * and the concrete helpers build on top of them. HasAnyCompleteJob and HasCompleteJob only check
 * whether their enumerations yield a first item. CompleteJob walks a transition's completable jobs
 * and returns the first one that CompleteJobLike actually removes, or null if none is removed.
 */
using PNML.Collections;

namespace PNMLTokenGame
{
	public abstract class PNMLTaskProcessor : IPNMLTaskProcessor
	{
		public bool HasAnyCompleteJob()
		{
			return TransitionsWithCompleteJobs().GetEnumerator().MoveNext();
		}
		public bool HasCompleteJob(PNML.PNMLTransition trans)
		{
			return CompletableJobs(trans).GetEnumerator().MoveNext();
		}
		public PNML.PNMLJob CompleteJob(PNML.PNMLTransition trans)
		{
			PNML.PNMLJob ret;

			// Each candidate serves as a pattern; when CompleteJobLike returns null for it, the
			// loop moves on to the next candidate.
			foreach (PNML.IPNMLJobSpec similar in CompletableJobs(trans)) 
			{
				ret = CompleteJobLike(trans, similar);
				if (ret != null) return ret;
			}

			return null;
		}

		public abstract bool CanAccept(PNML.PNMLTransition trans, PNML.PNMLCase tokenCase);
		public abstract bool Accept(PNML.PNMLTransition trans, PNML.PNMLJob job);
		public abstract int NrPendingJobs(PNML.PNMLTransition trans);
		public abstract bool HasAnyPendingJob();
		public abstract bool CaseHasAnyPendingJob(PNML.PNMLCase tokenCase);
		public abstract IPNMLEnumerable<PNML.PNMLJob> CompletableJobs(PNML.PNMLTransition trans);
		public abstract PNML.PNMLJob CompleteJobLike(PNML.PNMLTransition trans, PNML.IPNMLJobSpec similarJob);
		public abstract IPNMLEnumerable<PNML.PNMLTransition> TransitionsWithCompleteJobs();
		public abstract PNML.IMap2Double AllocatedRoleTime();
		public abstract bool ActorIsAvailable(PNML.IPNMLActor actor);
	}

}
