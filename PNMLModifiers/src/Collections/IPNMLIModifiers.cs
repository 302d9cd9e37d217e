namespace PNMLModifiers.Collections
{
	/// <summary>
	/// Modifier collection that can be read and written.
	/// </summary>
	public interface IPNMLIModifiers : IPNMLIModifiersRO, IPNMLIModifiersWO
	{
	}

	/// <summary>
	/// Modifier collection that can be read, written and counted.
	/// </summary>
	public interface IPNMLIModifiersCountable : IPNMLIModifiers, IPNMLIModifiersCountableRO
	{
	}
}
