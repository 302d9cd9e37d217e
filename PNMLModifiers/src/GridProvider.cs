/*
 * Declares a parameterless callback type that returns a Drawing.Grid when invoked.
 */
namespace PNMLModifiers
{
    public delegate Drawing.Grid GridProvider();
}
