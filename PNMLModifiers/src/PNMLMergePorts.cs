/*
 * Merges selected ports into the primary port. Each other port in the same container has its net
 * contents copied into the primary's net. Reference places referring to copied places are copied
 * with the same mapping, and then the port is deleted. Applies requires the primary to be a port
 * and some selected port to qualify.
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    public class PNMLMergePorts : PNMLModifierWithPrimarySelector
    {
        public PNMLMergePorts(PNMLProvider<PNMLElement> primarySelector)
            : base(primarySelector)
        { }

        /// <summary>
        /// A port never swallows itself, and only ports sharing the eater's container qualify.
        /// </summary>
        private static bool canSwallow(PNMLPort eater, PNMLPort food)
        {
            return eater != food && eater.Container == food.Container;
        }

        private static void swallow(PNMLPort eater, PNMLPort food)
        {
            PNMLBijection<PNMLElement, PNMLElement> mapping = new PNMLBijection<PNMLElement, PNMLElement>();

            food.net.CopyToUsing(eater.net, mapping); // Direct containment children

            // Iterates a clone of the domain because the same mapping is passed on to the further
            // copies made inside the loop.
            foreach (PNMLElement containee in mapping.Domain.Clone())
            {
                PNMLRefOrPlace refPlace = containee as PNMLRefOrPlace;

                if (refPlace != null)
                    foreach (PNMLReferencePlace referringRefPlace in refPlace.ReferringRefs)
                        referringRefPlace.CopyToUsing(referringRefPlace.Container, mapping); // Contain the copied place
            }

            // Deletion comes only after the food port's contents and their referring places have
            // been copied.
            food.Delete();
        }

        public override bool Applies(IPNMLSelectionRO sel)
        {
            PNMLPort eater = Primary() as PNMLPort;

            if (eater == null) return false;

            foreach (PNMLPort food in sel.Ports)
                if (canSwallow(eater, food))
                    return true;

            return false;
        }

        public override void Apply(IPNMLSelection sel)
        {
            PNMLPort eater = Primary() as PNMLPort;

            if (eater == null) return; // Precondition not satisfied, yet executed.

            // Every selected port that shares the eater's container, other than the eater itself,
            // is swallowed.
            foreach (PNMLPort food in sel.Ports)
            {
                if (!canSwallow(eater, food)) continue;

                swallow(eater, food);

                sel.Add(eater); // Update all non-deleted ones
            }

            // Purges from the selection the food ports deleted above, once the loop over sel.Ports
            // has finished.
            sel.RemoveDeleted();
        }
    }
}
