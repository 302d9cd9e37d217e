namespace PNMLModifiers.Collections
{
	/// <summary>
	/// Gives foreach support for modifiers through the GetEnumerator pattern.
	/// </summary>
	public interface IPNMLIModifierEnumerable
	{
		/// <summary>
		/// Gets the enumerator for the enumerable input
		/// </summary>
		IPNMLIModifierEnumerator GetEnumerator();
	}
}
