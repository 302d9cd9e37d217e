/*
 * Predicate over embeddings; Only keeps the elements for which it returns true.
 */
namespace PNMLModifiers.Collections
{

	public delegate bool PNMLEmbeddingPredicate(PNMLEmbedding value);
}
