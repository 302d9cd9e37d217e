namespace PNML.Observation
{
	/// <summary>
	/// Observable for PNML objects
	/// </summary>

	public class PNMLObjectObservatory : PNMLObjectObservable, IPNMLObjectObservatory
	{
		readonly PNMLObjectObserver updater_ur;

		/// <summary>
		/// creates the updater delegate
		/// </summary>
		public PNMLObjectObservatory()
		{
			// One delegate is created and kept so that the same instance can later be detached.
			updater_ur = new PNMLObjectObserver(update);
		}

		/// <summary>
		/// gets the updater delegate
		/// </summary>
		/// <returns>the updater delegate</returns>
		public PNMLObjectObserver Updater()
		{
			return updater_ur;
		}

		//-----------------------------------------------------------------------
		/// <summary>
		/// Tab page Update
		/// </summary>
		/// <param name="obj">observed object</param>
		private void update(PNMLObject obj)
		{
			// An observer that attaches or detaches during this loop changes obss mid-enumeration,
			// which ArrayList rejects with an exception.
			foreach(PNMLObjectObserver obs in obss) 
			{ 
				obs(obj);
			}
		} //update
	}
}
