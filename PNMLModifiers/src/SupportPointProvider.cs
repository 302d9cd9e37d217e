/*
 * Declares a callback type that maps an arc to an integer result.
 */
using PNML;

namespace PNMLModifiers
{
    public delegate int SupportPointProvider(PNMLArc arc);
}
