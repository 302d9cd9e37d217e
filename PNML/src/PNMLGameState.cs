/*
 * Holds a simulation state for one document as a place marking plus a timed transition marking.
 * Backup and Restore snapshot the state by replacing both markings with their CloneTo results
 * against the owning document, and RecursivelyClear empties both markings.
 */
using System;
using PNML.Collections;
using PNMLUtilities;

namespace PNML
{
	public sealed class PNMLGameState : IRestorable
	{
		#region IRecursivelyClearable

		public void RecursivelyClear()
		{
			((IRecursivelyClearable)_placeMarking).RecursivelyClear();
			TransitionMarking.RecursivelyClear();
		}

    #endregion	
    private readonly PNMLDocument _doc;
		private IPNMLPlaceMarking _placeMarking = new PNMLPlaceMarking();
		private IPNMLTimedTransitionMarking _transitionMarking = new PNMLTimedTransitionMarking();

		public PNMLGameState(PNMLDocument doc)
		{
			if (doc == null)
				throw new NullReferenceException("The PNMLGameState initializer " +
                                                 "argument must not be null");
			_doc = doc;
		}
		
		public IPNMLPlaceMarking PlaceMarking { get { return _placeMarking; } }
		public IPNMLTimedTransitionMarking TransitionMarking { get { return _transitionMarking; } }

    #region Implementation of IRestorable

    /// <summary>
    /// The backup is a new state for the same document whose markings are clones of this state's
    /// markings.
    /// </summary>
    public object Backup()
    {
      var backup = new PNMLGameState(_doc);
      backup.Restore(this);
      return backup;
    }

    /// <summary>
    /// Throws for any argument that is not a PNMLGameState, null included. Both fields are
    /// replaced, so markings obtained earlier through PlaceMarking or TransitionMarking still point
    /// at the old objects.
    /// </summary>
    public void Restore(object backup)
    {
      if (! (backup is PNMLGameState))
        throw new Exception("Typing error in using IREstorable.Backup");
      
      var backupState = (PNMLGameState) backup;
      _placeMarking = backupState._placeMarking.CloneTo(_doc);
      _transitionMarking = backupState._transitionMarking.CloneTo(_doc);
    }
    #endregion
  }

}
