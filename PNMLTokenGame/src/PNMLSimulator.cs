using System;

using PNML.Collections;
using PNMLUtilities;

using System.ComponentModel;
using System.Threading;
using System.Runtime.Remoting;
using PNML;

namespace PNMLTokenGame
{
	public class PNMLSimulator
	{
		readonly PNMLGame _game;

		public PNMLSimulator(PNMLGame game, Predicate stopCriterionMet, ISynchronizeInvoke asyncRunEndObserver)
		{
			_game = game;
			_stopCriterionMet = stopCriterionMet;
			_asyncRunEndObserver = asyncRunEndObserver;
			initAsync();
		}

		protected PNMLGame Game
		{
			get	{ return _game; }
		}

		public void OnStart(ObserverDelegate obs)
		{
			_startObservers.OnChange(obs);
		}

		public void OnEnd(ObserverDelegate obs)
		{
			_endObservers.OnChange(obs);
		}

		public bool IsRunning
		{
			get
			{
				return _isRunning;
			}
			set
			{
				// Barrier before the write so the run flag is published to the thread that polls
				// IsRunning.
				Thread.MemoryBarrier();
				_isRunning = value; // nobody should be writing this at the same time.
			}
		}

		/// <summary>
		/// Main loop: flush finished jobs, advance time while possible, then start one consumption;
		/// stop checks come after every flush so a halt is seen between steps.
		/// </summary>
		public virtual void Run()
		{
			if (_game == null) return;

			try
			{
				while (true)
				{
					_game.ForceAllFinishedJobs();
					if (MustStop) break;

					bool stopped = false;
					// Each advance may finish jobs, so they are flushed and the stop condition is
					// checked again on every step.
					while (_game.TryToAdvanceToNextConsumptionOrDisambiguation())
					{
						_game.ForceAllFinishedJobs();
						if (MustStop)
						{
							stopped = true;
							break;
						}
					}
					if (stopped) break;

					_game.ForceAllFinishedJobs();
					if (MustStop) break;

					PNMLTransition cons = _game.AnyConsumptiveTransition;
					// The run ends when nothing can consume, even if jobs are still pending.
					if (cons == null) break;	// there's nothing to consume

					// Non-xor transitions and those with an empty preset take the and-consumption
					// path.
					if (!cons.IsXor || cons.Preset.IsEmpty)
					{
						_game.TryToConsumeAsAnd(cons, _game.AnyAvailableActorForTrans(cons));
					}
					else
					{
						PNMLPlaceMarking xorConsumptionPlaces = _game.AnyXorConsumption(cons);
                        if (xorConsumptionPlaces == null) 
							break;  // we might not find one because the consume-start task is waiting for a resource.

                        // Takes the first place of the xor consumption; the order depends on the
                        // marking's enumeration.
                        PNMLPlace p = null;
                        foreach (PNMLPlace place in xorConsumptionPlaces)
                        {
                            p = place;
							break;
                        }
                        if (p == null) break;

						PNMLTokenContent toConsume = xorConsumptionPlaces.Merged;
						if (toConsume == null) break;

						_game.TryToConsumeAsXor(cons, p, _game.AnyAvailableActorForTrans(cons));
					}
				}
				// Final flush so jobs finished at the last time step are still produced.
				_game.ForceAllFinishedJobs();
			}
			catch (Exception)
			{
				// intentional no-op: simulation data might cause an exception, which simply ends the run.
			}
		}

		protected bool MustStop
		{
			get { return _haltRequested || _stopCriterionMet.Invoke(); }
		}

		/// <summary>
		/// Sets the flag and blocks until the async run completes. A NullReferenceException means
		/// no run state exists yet, so there is nothing to wait for.
		/// </summary>
		public void Halt()
		{
			if (!IsRunning) return;
			
			_haltRequested = true;	// request halt...

			try
			{
				_runState.AsyncWaitHandle.WaitOne();		// if we're not in a secure part, wait for it to happen...
			}
			catch(NullReferenceException)
			{				
				// intentional no-op; if we haven't started (or finished without starting), no need to catch anything
			}
		}

		public void Start()
		{
			_haltRequested = false;
			IsRunning = true;
			_startObservers.Notify();
			// Runs Run on a thread-pool thread; _onEnd fires on that thread when Run returns.
			_runState = _runner.BeginInvoke(_onEnd, null);
		}

		#region async execution support

		delegate void AsyncDelegate();

		void initAsync()
		{
			_runner = new AsyncDelegate(this.Run);
			_onEnd = new AsyncCallback(onRunEndInRunnerThread);
		}

		/// <summary>
		/// Runs on the runner thread. Clears the flags first, then marshals onRunEnd onto the
		/// observer's thread through ISynchronizeInvoke.
		/// </summary>
		void onRunEndInRunnerThread(IAsyncResult asyncRes)
		{
			_haltRequested = false;
			IsRunning = false;
			ObserverDelegate run = onRunEnd;
			try
			{
				_asyncRunEndObserver.Invoke(run, new object[] { });
			}
			catch (Exception)
			{
				// intentional no-op: if some exception terminates the run, it's not our problem, we're already finishing the run.
			}

			try
			{
				// EndInvoke is called so the async call's resources are released; exceptions from
				// the run come out here.
				_runner.EndInvoke(asyncRes);
			}
			catch (Exception)
			{
				// intentional no-op: if some exception terminates evaluating the async invocation, we don't really care much...
			}

		}


		void onRunEnd()
		{
			_runState = null;
			_endObservers.Notify();
		}

		IAsyncResult _runState;
		AsyncDelegate _runner;
		AsyncCallback _onEnd;
		bool _isRunning;
		bool _haltRequested;
		readonly Observatory _startObservers = new Observatory();
		readonly Observatory _endObservers = new Observatory();
		readonly Predicate _stopCriterionMet;
		readonly ISynchronizeInvoke _asyncRunEndObserver;
		#endregion

	}
}
