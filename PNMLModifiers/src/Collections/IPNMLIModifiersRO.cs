using PNMLUtilities;

namespace PNMLModifiers.Collections
{
	/// <summary>
	/// Read-only view of a modifier collection; Any returns null when the collection is empty.
	/// </summary>
	public interface IPNMLIModifiersRO : IPNMLIModifierEnumerable
	{
		/// <summary>
		/// Selects randomly an element if non empty.
		/// </summary>
		IPNMLModifier Any(IUniform01RandomGenerator gen);

		/// <summary>
		/// true iff no element is included in the enumerable input
		/// </summary>
		bool IsEmpty { get; }

		/// <summary>
		/// true iff the enumerable input has only one element
		/// </summary>
		bool IsSingleton { get; }

		/// <summary>
		/// true iff the enumerable input contains the value
		/// </summary>
		bool Contains(IPNMLModifier value);

		/// <summary>
		/// Make a new copy of the input enumerable
		/// </summary>
		PNMLIModifiers Clone();
	}
}
