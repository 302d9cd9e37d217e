namespace PNMLWorkflow {
    using PNML;
    
    
    /// <summary>
    /// CaseBasedWorkflow
    /// checks that the selection is a workflow and that all its places are case sensitive.
    /// </summary>
    public class CaseBasedWorkflow : PNMLProperties.PNMLConjunctiveProperty {
        
        /// <summary>
        /// Both properties must hold: the selection is a workflow, and all its places are case
        /// sensitive.
        /// </summary>
        public CaseBasedWorkflow() : 
                base(new PNMLProperties.IPNMLProperty[] {
                        new WorkflowProperty(),
                        new IsCaseSensitve()}) {
        }
    }
}
