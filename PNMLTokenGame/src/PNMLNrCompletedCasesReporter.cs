using PNMLUtilities;

namespace PNMLTokenGame
{
    public class PNMLNrCompletedCasesReporter
    {
        #region observes.
        readonly PNMLGame _game;
        readonly IntegerObservable _nrCasesCounted = new IntegerObservable(0);
        #endregion
        public PNMLNrCompletedCasesReporter(PNMLGame game, ObserverDelegate obs)
        {
            _game = game;
            _nrCasesCounted.AddObserver(obs);
            _game.Produced += reflectProduction;
        }
        /**
		 * Count of the number of complete process instances functioned
		 * throughout the play of the game so far.
		 */
        public int Count
        {
            get { return _nrCasesCounted.Value; }
        }
        /// <summary>
        /// A case is counted once, when a collector transition produces and no token or pending job
        /// of that case is left anywhere.
        /// </summary>
        void reflectProduction(PNML.PNMLJob job, PNML.PNMLTransition trans, PNML.Collections.IPNMLPlaceMarkingRO tokens)
        {
            // Jobs with no case cannot complete a process instance.
            if (job.Work.tokenCase == null) return;
            if (!trans.IsCollector) return;

            if ((_game.PlaceMarking.SomeTokenFor(job.Work.tokenCase) == null)
                && (!_game.TaskProcessor.CaseHasAnyPendingJob(job.Work.tokenCase))) // all tokens of that case have been returned
            {
                ++_nrCasesCounted.Value;
            }
        }

    }

}
