using System;

namespace PNMLUtilities
{
	/// <summary>
	/// Delegate that an observer needs to implement in order to be called back by
	/// an Observable when a model object wants to notify its observers of a change.
	/// </summary>
	public delegate void ObserverDelegate();
}
