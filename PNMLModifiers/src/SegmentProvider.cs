/*
 * Declares a callback type that maps an arc and a point to an integer.
 */
using PNML;

namespace PNMLModifiers
{
    public delegate int SegmentProvider(PNMLArc arc, System.Drawing.Point pt);
}
