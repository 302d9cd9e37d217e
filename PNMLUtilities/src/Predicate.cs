using System;

namespace PNMLUtilities
{
	/// <summary>
	/// Delegate that represents a predicate.
	/// </summary>
	public delegate bool Predicate();
}
