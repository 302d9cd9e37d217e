namespace PNMLWorkflow {
    /// <summary>
    /// ReduceAll
    /// Just repeat until does not possible reduction any more. Stop operation if there are some special arcs.
    /// </summary>
    public class PNMLWorkflowReduceAll : PNMLModifiers.PNMLIfPropertyHolds {
        
        /// <summary>
        /// The reduce step is repeated until the selection stops changing, and nothing runs at all
        /// when the selection holds nodes with special arcs.
        /// </summary>
        public PNMLWorkflowReduceAll() : 
                base(new PNMLProperties.PNMLNotProperty(new PNMLClassChecks.NodesWithSpecialArcs()), new PNMLModifiers.IPNMLModifier[] {
                        new PNMLModifiers.PNMLUntilSameSelectionModifier(new PNMLModifiers.IPNMLModifier[] {
                                    new PNMLWorkflowReduceStep()})}) {
        }
    }
}
