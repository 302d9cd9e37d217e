/*
 * Adds an element count to the read-only modifier collection contract.
 */
namespace PNMLModifiers.Collections
{
	public interface IPNMLIModifiersCountableRO : IPNMLIModifiersRO
	{
		int Count { get; }
	}
}
