#region using directives


#endregion

namespace PNMLUtilities
{
	/// <summary>
	/// Observer delegate.
	/// </summary>
	public delegate void ObserverDelegate();
}
