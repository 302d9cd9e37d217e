/*
 * Declares a parameterless callback type that returns a System.Drawing.Point when invoked.
 */
using Drawing;
namespace PNMLModifiers
{
    public delegate System.Drawing.Point PointProvider();
}
