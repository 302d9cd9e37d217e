/*
 * Picks out reference places: Applies reports whether any element of RefOrPlaces is a
 * PNMLReferencePlace, and Apply collects those into a fresh selection before clearing the original
 * and refilling it with only them.
 */
using System.Collections.Generic;
using PNML;
using PNMLModifiers;

namespace PNMLClassChecks
{
    public class ContainsReferencePlaces : PNMLModifier
    {
        public override bool Applies(IPNMLSelectionRO sel)
        {
            foreach(PNMLRefOrPlace rp in sel.RefOrPlaces)
                if (rp is PNMLReferencePlace)
                    return true;
            return false;
        }
        public override void Apply(IPNMLSelection sel)
        {
            IPNMLSelection selNew = new PNMLSelection(sel.Net);
            foreach (PNMLRefOrPlace rp in sel.RefOrPlaces)
                if (rp is PNMLReferencePlace)
                    selNew.Add(rp);
            sel.Clear();
            sel.AddRange(selNew);
        }
    }
}
