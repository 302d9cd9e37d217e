/*
 * Property that holds when the selection contains at least one arc whose full type string equals
 * the given arc type; an empty selection never holds.
 */
using PNML;
using PNMLProperties;

namespace PNMLModifiers
{
    public class PNMLContainsArcType : PNMLProperty
    {
        private readonly string _arcType;

        public PNMLContainsArcType(string arcType)
        {
            _arcType = arcType;
        }

        public override bool Applies(IPNMLSelectionRO sel)
        {
            foreach (var elem in sel)
                if (elem is PNMLArc && ((PNMLArc)elem).FullType == _arcType) return true;

            return false;
        }
    }
}
