/*
 * Adds every element of the selection's net, and applies only while some element of the net is
 * still outside the selection.
 */
using PNML;

namespace PNMLModifiers
{
    public class PNMLSelectAll : PNMLModifier 
    {
        public override bool Applies(IPNMLSelectionRO sel)
        {
            return !sel.Net.ContentAsSelection.Except(sel).IsEmpty;
        }

        public override void Apply(IPNMLSelection sel)
        {
            sel.AddRange(sel.Net.ContentAsSelection);
        }
    }
}
