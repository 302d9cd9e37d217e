using System;
using PNMLProperties;
using PNML;

namespace wellformedfreechoice
{
    /// <summary>
    /// Checks whether a selection is an atomic selection, to check well-formedness.
    /// </summary>
    public class AtomicNetCheck: PNMLProperty
    {
        public override bool Applies(IPNMLSelectionRO sel)
        {
            // The atomic net is exactly one place and one transition that form a loop, with the
            // place both before and after the transition.
            if (sel.Places.Count != 1 || sel.Transitions.Count != 1)
                return false;
            PNMLPlace P = sel.Places.One;
            PNMLTransition T = sel.Transitions.One;
            if (T.Preset.Contains(P) && T.Postset.Contains(P))
                return true;
            return false;
        }
    }
}
