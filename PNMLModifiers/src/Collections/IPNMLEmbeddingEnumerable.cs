using PNMLUtilities;

namespace PNMLModifiers.Collections
{
	/// <summary>
	/// Gives foreach support for embeddings through the GetEnumerator pattern.
	/// </summary>
	public interface IPNMLEmbeddingEnumerable
	{
		/// <summary>
		/// Gets the enumerator for the enumerable input
		/// </summary>
		IPNMLEmbeddingEnumerator GetEnumerator();
	}
}
