/*
 * Builds a PNMLCompactStretcher that is restricted to nodes by the IsNode filter and wrapped in
 * PNMLEachElementAsSelModifier. Applies and Apply both delegate to this composed modifier.
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    public class PNMLUnoverlapStretcher : PNMLModifier
    {
        static IPNMLModifier theModifier;

        public PNMLUnoverlapStretcher()
        {
            theModifier = new PNMLEachElementAsSelModifier(
                new PNMLSelectiveModifier(new PNMLCompactStretcher(), IsNode));
        }

        private static bool IsNode(PNMLElement elem)
        {
            return elem is PNMLNode;
        }

        public override bool Applies(IPNMLSelectionRO sel)
        {
            return theModifier.Applies(sel);
        }

        public override void Apply(IPNMLSelection sel)
        {
            theModifier.Apply(sel);
        }
    }
}
