/*
 * Declares an empty sealed class that has only a default constructor.
 */
namespace PNMLProperties
{
	public sealed class ElementProperties
	{
		public ElementProperties()
		{
		}
	}
}
