/*
 * Counts the cases that emitter transitions put into the game: the constructor registers the
 * observer on an observable counter and subscribes to the game's Produced event, and every emitter
 * production whose work carries a case adds one.
 */
using PNML;
using PNML.Collections;
using PNMLUtilities;

namespace PNMLTokenGame {
	public class PNMLNrGeneratedCasesReporter {
		private readonly IntegerObservable _nrCasesCounted = new IntegerObservable(0);
		public PNMLNrGeneratedCasesReporter(PNMLGame game, ObserverDelegate obs) {
			_nrCasesCounted.AddObserver(obs);
			game.Produced += reflectProduction;
		}

		public int Count { get { return ((IntegerDefinable)_nrCasesCounted).Value; } }

		private void reflectProduction(PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO tokens) {
			if (!trans.IsEmitter) return;
			if (job.Work.tokenCase == null) return;
			((IntegerDefinable)_nrCasesCounted).Value++;
		}
	}
}
