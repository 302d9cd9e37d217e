using PNMLUtilities;
namespace PNMLModifiers.Collections
{
	/// <summary>
	/// Read-only view of a weighted set; Any picks elements with probability proportional to weight
	/// and returns null when the set is empty.
	/// </summary>
	public interface IPNMLIModifierWeightedSetReadOnly : IPNMLIModifierEnumerable
	{
		bool IsEmpty { get; }

		/// <summary>
		/// Get the weight associate to the element in the collection (if not in the collection N(t,m)=0)
		/// </summary>
		double Weight(IPNMLModifier elem);

		/// <summary>
		/// Get the weight associated to the collection.
		/// </summary>
		double TotalWeight { get; }

		/// <summary>
		/// Get Any element of the nodes
		/// </summary>
		IPNMLModifier Any(IUniform01RandomGenerator gen);
	}
}
