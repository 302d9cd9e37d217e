using PNMLUtilities;
namespace PNMLModifiers.Collections
{
	/// <summary>
	/// Mutable weighted set; a weight of zero or less removes the element.
	/// </summary>
	public interface IPNMLIModifierWeightedSet : IPNMLIModifierEnumerable
	{
		/// <summary>
		/// Sets the weight associated with an element of the collection
		/// </summary>
		void SetWeight(IPNMLModifier elem, double n);

		/// <summary>
		/// Removes all elements.
		/// </summary>
		void Clear();

		/// <summary>
		/// Adds the elements of weightedSet to this collection.
		/// If an element of weightedSet already belongs to this collection then the weight of this element increases by the weight of weightedSet element.
		/// </summary>
		void AddWeightedSet(IPNMLIModifierWeightedSetReadOnly WeightedSet);
	}
}
