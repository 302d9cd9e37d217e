namespace PNMLModifiers.Collections
{
	/// <summary>
	/// Write-only view of an embedding collection; adding null or an element already present has no
	/// effect.
	/// </summary>
	public interface IPNMLEmbeddingsWO
	{
		/// <summary>
		/// Remove the element if it is in the collection
		/// </summary>
		void Remove(PNMLEmbedding value);

		/// <summary>
		/// Add the element after the last element in the collection if not empty
		/// </summary>
		void Add(PNMLEmbedding value);

		/// <summary>
		/// Add a range of elements after the last inserted element if not empty
		/// </summary>
		void AddRange(IPNMLEmbeddingEnumerable items);

		/// <summary>
		/// Clears all the elements
		/// </summary>
		void Clear();
	}
}
