/*
 * Delegate that takes no arguments and returns a float value.
 */
namespace PNMLModifiers
{
	public delegate float IntegerProvider();
}
