/*
 * An empty class that holds no state and has only a parameterless constructor.
 */
using PNML;

namespace PNMLClassChecks
{
    public class Boundedness
    {
        public Boundedness() { }
    }
}
