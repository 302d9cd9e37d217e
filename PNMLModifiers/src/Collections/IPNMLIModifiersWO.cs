namespace PNMLModifiers.Collections
{
	/// <summary>
	/// Write-only view of a modifier collection; adding null or an element already present has no
	/// effect.
	/// </summary>
	public interface IPNMLIModifiersWO
	{
		/// <summary>
		/// Remove the element if it is in the collection
		/// </summary>
		void Remove(IPNMLModifier value);

		/// <summary>
		/// Add the element after the last element in the collection if not empty
		/// </summary>
		void Add(IPNMLModifier value);

		/// <summary>
		/// Add a range of elements after the last inserted element if not empty
		/// </summary>
		void AddRange(IPNMLIModifierEnumerable items);

		/// <summary>
		/// Clears all the elements
		/// </summary>
		void Clear();
	}
}
