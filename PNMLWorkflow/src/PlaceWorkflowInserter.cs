namespace PNMLWorkflow {
    using PNML;
    using PNML.Collections;
    
    
    /// <summary>
    /// PlaceWorkflowInserter
    /// Insetrs a selection into the provided place. 
    /// </summary>
    public class PlaceWorkflowInserter : WorkflowInserter<PNMLPlace> {
        
        /// <summary>
        /// The primary node must be a place.
        /// </summary>
        public PlaceWorkflowInserter(PNMLProvider<PNMLElement> primarySelector) : 
                base(primarySelector) {
        }
    }
}
