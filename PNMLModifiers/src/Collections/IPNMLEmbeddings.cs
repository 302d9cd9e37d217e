namespace PNMLModifiers.Collections
{
	/// <summary>
	/// Embedding collection that can be read and written.
	/// </summary>
	public interface IPNMLEmbeddings : IPNMLEmbeddingsRO, IPNMLEmbeddingsWO
	{
	}

	/// <summary>
	/// Embedding collection that can be read, written and counted.
	/// </summary>
	public interface IPNMLEmbeddingsCountable : IPNMLEmbeddings, IPNMLEmbeddingsCountableRO
	{
	}
}
