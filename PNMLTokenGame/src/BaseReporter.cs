/*
 * Passes a game's consumption, production and time-advance events on to subclasses.
 * StartMonitoring first detaches from any previous game, then subscribes to the new one, resets
 * the start time and finally calls initMonitoring so a subclass can reset its own state. Consumed
 * and Produced events are forwarded unchanged to reflectConsumed and reflectProduced. Time-advance
 * events update Now and record the first time seen as the start. StopMonitoring unsubscribes the
 * handlers and forgets the game.
 */
using System.Data;
using PNML;

using PNML.Collections;

namespace PNMLTokenGame
{
	/* base class for reports on a game being played:
	 * the game's consumption and production events are passed on
	 * to reflectConsumed and reflectProduced of the inheriting classes.
	 */
	public abstract class BaseReporter : IPNMLReport
	{
		#region IPNMLReport Members

		private PNMLGame _game = null;
		private double _now = 0;
		private double _start = -1;

		public abstract DataTable ResultTable { get; }
		protected abstract void reflectConsumed(PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO tokens);
		protected abstract void reflectProduced(PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO tokens);

		public PNMLGame GameStateBeingMonitored
		{
			get { return _game; }
		}

		public void StartMonitoring(PNMLGame game)
		{
			// Detaching first means a reporter never listens to two games at once, and calling
			// this twice with the same game does not subscribe twice.
			StopMonitoring();

			_game = game;
			if (_game != null)
			{
				_game.Consumed += new PNMLGame.ConsumedEventHandler(respondToConsumed);
				_game.Produced += new PNMLGame.ProducedEventHandler(respondToProduced);
				_game.TimeAdvanced += new PNMLGame.TimeAdvancedEventHandler(advanceTime);
			}

			// -1 means no time has been seen yet, so the next advanceTime takes its value as the
			// start. For example, first events at 5.0 and then 12.0 give TotalTimeMonitored 7.0.
			_start = -1.0;

			initMonitoring();
		}

		protected virtual void initMonitoring()
		{
			// intentional no-op
		}

		private void advanceTime(double now)
		{
			_now = now;
			if (_start < 0) _start = _now;
		}

		protected double Now
		{
			get { return _now; }
		}

		public void StopMonitoring()
		{
			if (_game != null)
			{
				_game.Consumed -= respondToConsumed;
				_game.Produced -= respondToProduced;
				_game.TimeAdvanced -= advanceTime;
			}

			_game = null;
		}

		public double TotalTimeMonitored
		{
			get
			{
				return _now - _start;
			}
		}

		private void respondToConsumed(PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO tokens)
		{
			reflectConsumed(job, trans, tokens);
		}

		private void respondToProduced(PNMLJob job, PNMLTransition trans, IPNMLPlaceMarkingRO tokens)
		{
			reflectProduced(job, trans, tokens);
		}

		#endregion
	}
}
