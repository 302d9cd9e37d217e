/*
 * Adds an element count to the read-only embedding collection contract.
 */
namespace PNMLModifiers.Collections
{
	public interface IPNMLEmbeddingsCountableRO : IPNMLEmbeddingsRO
	{
		int Count { get; }
	}
}
