using System;
using System.Collections;

namespace PNML.Observation
{
	/// <summary>
	/// Observable for objects
	/// </summary>

	public abstract class PNMLObjectObservable : IPNMLObjectObservable 
	{
		/// <summary>
		/// initializes the list of observers
		/// </summary>
		protected ArrayList obss = new ArrayList();


		/// <summary>
		/// Attaches an observer to a page
		/// </summary>
		/// <param name="obs">observer</param>
		public void Attach (PNMLObjectObserver obs)
		{
			// Prevents duplicate registration, so each observer is called at most once per update.
			if (!(obss.Contains(obs))) 
			{
				obss.Add(obs);
			}
		}

		/// <summary>
		/// Detaches an observer from a page
		/// </summary>
		/// <param name="obs">observer</param>
		public void Detach (PNMLObjectObserver obs)
		{
			if (obss.Contains (obs)) 
			{
				// Remove drops the first matching delegate.
				obss.Remove (obs);
			}
		}
	} // class PNMLObjectObservable
}
