namespace PNMLWorkflow {
    using PNML;
    
    
    /// <summary>
    /// PNMLTrivialWorkflow
    /// Returns true if sel is a trivial workflow. A trivial workflow is defined as:
    /// 
    /// a single transition with one place in its pre set
    /// and a different place in its post set.
    /// </summary>
    public class TrivialWorkflow : PNMLProperties.PNMLProperty {
        
        public override bool Applies(IPNMLSelectionRO sel) {
            // Needs exactly one transition and two places; the places are counted, not checked for
            // being linked to t.
            if (!sel.Transitions.IsSingleton) {
                return false;
            }
            
            if (sel.Places.Count != 2) {
                return false;
            }
            
            PNMLTransition t = sel.Transitions.One;
            
            // One input place and one output place, and they must differ; a self-loop on one place
            // fails.
            if (((t.Preset.IsSingleton 
                        && t.Postset.IsSingleton)
                        && !equalPrePostSet(t))) {
                return true;
            }
            else {
                return false;
            }
        }
        
        /// <summary>
        /// true if pre set and post set contain the same places
        /// </summary>
        private bool equalPrePostSet(PNMLTransition t) {
            // Two-sided containment means set equality; two empty sets count as equal.
            foreach (PNMLRefOrPlace o in t.Preset) {
                PNMLPlace n = ((PNMLPlace)(o));
                if (!t.Postset.Contains(n)) {
                    return false;
                }
            }
            
            foreach (PNMLRefOrPlace o in t.Postset) {
                PNMLPlace n = ((PNMLPlace)(o));
                if (!t.Preset.Contains(n)) {
                    return false;
                }
            }
            
            return true;
        }
    }
}
