/*
 * Wraps a PNMLSimulator for callers. The constructor builds the simulator and registers the start
 * and halt observers on it. StartIfPossible starts a run only when CanStart allows, and the halt
 * methods pass the request on to the simulator.
 */
using System;

using PNMLUtilities;
using System.Threading;
using System.ComponentModel;

namespace PNMLTokenGame
{
    public class PNMLSimulation
    {
        public PNMLSimulation(PNMLGame game, ObserverDelegate onStarted, ObserverDelegate onHalted, Predicate stopCriterionMet, ISynchronizeInvoke asyncRunEndObserver)
		{
			_game = game;
            _stopCriterionMet = stopCriterionMet;
			_simulator = new PNMLSimulator(game, stopCriterionMet, asyncRunEndObserver);

			_simulator.OnStart(onStarted);
			_simulator.OnEnd(onHalted);
        }

        public void StartIfPossible()
        {
            if (!CanStart) return;

            _simulator.Start();
        }

        public void HaltIfRunning()
        {
            _simulator.Halt();
        }

        public void HaltIfRunningAndWait()
        {
            // After asking for the halt, this blocks the calling thread and polls IsRunning every
            // 100 ms until the run reports it has ended.
            _simulator.Halt();
            while (IsRunning) Thread.Sleep(100);
        }

        public bool IsRunning
        {
            get
            {
                return _simulator != null && _simulator.IsRunning;
            }
        }

        public bool CanStart
        {
            get
            {
                // A start needs no run in progress, a stop criterion that is not yet met, and a
                // game that can still advance; the criterion is checked again on every read.
                if (IsRunning) return false;
                if (_stopCriterionMet.Invoke()) return false;

                return _game.CanAdvance;
            }
        }

        readonly PNMLGame _game;
        readonly PNMLSimulator _simulator;
        readonly PNMLUtilities.Predicate _stopCriterionMet;
    }
}
