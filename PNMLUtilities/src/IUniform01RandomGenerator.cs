namespace PNMLUtilities
{
	/// <summary>
	/// Interface for PRNGs with Unif[0,1] containment.
	/// </summary>
	public interface IUniform01RandomGenerator
	{
		/// <summary>
		/// These are properties, yet each read should yield a fresh random value.
		/// </summary>
		int Next { get; }
		//Returns a random integer.

		double NextDouble { get; }
		//Return a float value between 0.0 and 1.0
	}
}
