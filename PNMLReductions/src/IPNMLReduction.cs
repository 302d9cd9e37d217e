using PNML;
using PNMLModifiers;
using PNMLProperties;
using PNMLUtilities;

namespace PNMLReductions
{
	/// <summary>
	/// A modifier and property that reduces a selection and reports
	/// which element ids were merged.
	/// </summary>
	public interface IPNMLReduction : IPNMLModifier, IPNMLProperty
	{
		/// <summary>
		/// Changes the selection and returns a map from each surviving id to the ids merged into
		/// it.
		/// </summary>
		StringToStringCollection Reduce(IPNMLSelection sel);
	}
}
