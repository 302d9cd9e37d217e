#region using directives


#endregion

namespace PNMLUtilities
{
	/// <summary>
	/// Abstract access to a uniform [0,1] random number generator.
	/// </summary>
	public interface IUniform01RandomGenerator
	{
		/// <summary>
		/// These are properties rather than methods, so each read may advance the generator.
		/// </summary>
		int Next {get;}
		double NextDouble {get;}
	}
}
