namespace PNMLImaging
{
	/// <summary>
	/// The shape drawn at an end of a connector; see ConnectorCaps.Draw.
	/// </summary>
	public enum ConnectorCapType
	{
		NoCap,
		ArrowCap,
		CircleCap,
		ArrowCircleCap
	}

	/// <summary>
	/// How the line of a connector is stroked.
	/// </summary>
	public enum LineStyleType
	{
		Solid,
		Dashed
	}
}
