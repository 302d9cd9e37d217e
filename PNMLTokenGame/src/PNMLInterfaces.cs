/*
 * Declares the contracts between the token game and its helpers. Reporters start and stop watching
 * a PNMLGame and expose a name or a result table; task processors accept transition firings as
 * jobs, track pending and completed jobs per transition or case, hand completed jobs back and
 * track role time and actor availability. The timed variant adds a clock, whose
 * NextConsumptionTime the game reports use as their current time.
 */
using System;

using PNML;
using PNML.Collections;

using System.Data;

namespace PNMLTokenGame {
	public interface IReporter {
		void StartMonitoring(PNMLGame game);
		void StopMonitoring();
		void Reset();
		void UpdateReport();
		String ReportName { get; }
	}

	public interface IPNMLReport {
		void StartMonitoring(PNMLGame game);
		void StopMonitoring();
		double TotalTimeMonitored { get; }
		DataTable ResultTable { get; }
		PNMLGame GameStateBeingMonitored { get; }
	}

	/// <summary> encapsulated scheduling of transition firings </summary>
	public interface IPNMLTaskProcessor {
		bool CanAccept(PNMLTransition trans, PNMLCase tokenCase);
		bool Accept(PNMLTransition trans, PNMLJob job);

		int NrPendingJobs(PNMLTransition trans);

		bool HasAnyPendingJob();
		bool CaseHasAnyPendingJob(PNMLCase tokenCase);

		IPNMLEnumerable<PNMLJob> CompletableJobs(PNMLTransition trans);

		bool HasAnyCompleteJob();
		bool HasCompleteJob(PNMLTransition trans);
		PNMLJob CompleteJob(PNMLTransition trans);
		PNMLJob CompleteJobLike(PNMLTransition trans, IPNMLJobSpec similarJob);

		IPNMLEnumerable<PNMLTransition> TransitionsWithCompleteJobs();

		IMap2Double AllocatedRoleTime();
		bool ActorIsAvailable(IPNMLActor actor);
	}

	public interface IPNMLTimedTaskProcessor : IPNMLTaskProcessor {
		bool AdvanceToNextProductionTime();
		double NextConsumptionTime();
	}
}
