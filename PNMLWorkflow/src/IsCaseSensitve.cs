namespace PNMLWorkflow {
    using PNML;
    
    
    /// <summary>
    /// IsCaseSensitve
    /// Returns true if all places in the selection are case sensitive.
    /// </summary>
    public class IsCaseSensitve : PNMLProperties.PNMLProperty {
        
        public override bool Applies(IPNMLSelectionRO sel) {
            
            // Only places are checked, through MyPlace, and transitions are skipped; an empty
            // selection gives true.
            foreach (PNMLNode n in sel.Nodes) {
                if ((n is PNMLRefOrPlace)) {
                    PNMLRefOrPlace p = ((PNMLRefOrPlace)(n));
                    if (!p.MyPlace.IsCaseSensitive) {
                        return false;
                    }
                }
            }
            
            return true;
        }
    }
}
