namespace PNMLWorkflow {
    using PNML;
    using PNML.Collections;
    
    
    /// <summary>
    /// TransitionWorkflowInserter
    /// Insetrs a selection into the provided transition. 
    /// </summary>
    public class TransitionWorkflowInserter : WorkflowInserter<PNMLTransition> {
        
        /// <summary>
        /// The primary node must be a transition.
        /// </summary>
        public TransitionWorkflowInserter(PNMLProvider<PNMLElement> primarySelector) : 
                base(primarySelector) {
        }
    }
}
