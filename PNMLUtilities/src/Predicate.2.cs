using System;

namespace PNMLUtilities
{
	/// <summary>
	/// Delegate for a predicate function that takes no parameters.
	/// </summary>
	public delegate bool Predicate();
}
