/*
 * Maps one embedding to another; WithAll applies it when Current is read.
 */
namespace PNMLModifiers.Collections
{

	public delegate PNMLEmbedding PNMLEmbeddingTransformer(PNMLEmbedding value);
}
