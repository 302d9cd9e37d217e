/*
 * Copies the selected elements within their net and moves the selection onto the copies, leaving
 * the originals unselected.
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    public class PNMLDuplicate : PNMLModifier
    {
        public override bool Applies(IPNMLSelectionRO sel)
        {
            return !sel.Nodes.IsEmpty;
        }

        public override void Apply(IPNMLSelection sel)
        {
            PNMLBijection<PNMLElement, PNMLElement> mapOldToNew = sel.Net.CopyFrom(sel);

            // Snapshot of the originals taken before the copies are added, so RemoveRange drops
            // only them.
            IPNMLSelectionRO dupltd = sel.Clone();

            foreach (PNMLElement nd in dupltd)
                sel.Add(mapOldToNew.Of(nd));

            sel.RemoveRange(dupltd);
        }
    }
}
