using PNML;
using PNMLModifiers.Collections;

namespace PNMLModifiers
{
    /// <summary>
    /// Puts one token on each selected place that has no input arcs and no marking yet.
    /// </summary>
    public class PNMLAddInitialMarking : PNMLModifier
    {
        /// <summary>
        /// Checks whether applicatible
        /// </summary>
        /// <param name="sel">selection of PNMLObjects</param>
        /// <returns>true if there is at least a place in the selection</returns>
        public override bool Applies(IPNMLSelectionRO sel)
        {
            // Applies only checks for a place, so Apply may find none that is unmarked and without
            // input arcs, and then changes nothing.
            return sel.Places.Count > 0;
        }
        /// <summary>
        /// Collects the unmarked places without input arcs and sets one token on each of them
        /// </summary>
        /// <param name="sel">selection of PNMLObjects</param>
        public override void Apply(IPNMLSelection sel)
        {
            // A separate selection is built so the caller's selection stays unchanged.
            IPNMLSelection free = new PNMLSelection(sel.Net);
            foreach (PNMLPlace place in sel.Places)
              if (place.InputArcs.IsEmpty && place.Marking.IsEmpty)
                  free.Add(place);

            PNMLEachElementModifier tmp = new PNMLEachElementModifier(new PNMLSetNrOfTokens(1));
            tmp.Apply(free);
        }
    }
}
