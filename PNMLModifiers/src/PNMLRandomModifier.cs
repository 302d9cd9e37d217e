/*
 * Applies exactly one member modifier, drawn at random with rndGen from those whose Applies holds
 * for the selection. Applies is true when any member applies.
 */
using System.Linq;
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    public class PNMLRandomModifier : PNMLCompositeModifier
    {
        public PNMLRandomModifier(params IPNMLModifier[] members) : base(members)
        { }

        public override bool Applies(IPNMLSelectionRO sel)
        {
            foreach (IPNMLModifier mod in Members)
                if (mod.Applies(sel))
                    return true;

            return false;
        }

        public override void Apply(IPNMLSelection sel)
        {
            PNMLs<IPNMLModifier> applicable = new PNMLs<IPNMLModifier>();
            foreach (IPNMLModifier mod in Members)
                if (mod.Applies(sel))
                    applicable.Add(mod);

            // With no applicable member nothing happens, which also covers Apply being called when
            // Applies is false.
            if (applicable.IsEmpty) return;

            applicable.Any(rndGen).Apply(sel);
        }
    }
}
