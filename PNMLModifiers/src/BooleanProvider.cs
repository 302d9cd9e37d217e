/*
 * Declares a parameterless callback type that yields a boolean value when invoked.
 */
namespace PNMLModifiers
{
    public delegate bool BooleanProvider();
}
