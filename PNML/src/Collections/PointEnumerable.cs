/*
 * Wraps one existing point enumerator so it can be passed wherever an enumerable set of points is
 * expected.
 */
namespace PNML.Collections
{
	//#######################################################################
	/// <summary>
	/// A freely enumerable set of points
	/// </summary>

	public sealed class PointEnumerable : IPointEnumerable
	{
		private readonly IPointEnumerator _enumerator;

		public PointEnumerable(IPointEnumerator enumerator) 
		{
			_enumerator = enumerator;
		}

		//-----------------------------------------------------------------------
		public IPointEnumerator GetEnumerator()
		{
			// Every call returns this same instance, so repeated enumerations share its position
			// instead of starting fresh.
			return _enumerator;
		}
	}
	//=========================================================================
} // namespace PNML.Collections
