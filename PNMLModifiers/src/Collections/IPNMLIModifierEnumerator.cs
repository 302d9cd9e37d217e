namespace PNMLModifiers.Collections
{
	public interface IPNMLIModifierEnumerator
	{
		/// <summary>
		/// Valid only after MoveNext has returned true.
		/// </summary>
		IPNMLModifier Current { get; }

		/// <summary>
		/// Move to next element, if exists, if not stops
		/// </summary>
		/// <returns>true if an item was found</returns>
		bool MoveNext();

		/// <summary>
		/// Reset the iterator, it is not guaranted that it works correctly, because it depends on the enumerator.
		/// </summary>
		void Reset();
	}
}
