namespace PNMLWorkflow {
    using PNML;
    using PNML.Collections;
    
    
    /// <summary>
    /// WorkflowInserter
    /// Insetrs a selection into the provided node. 
    /// </summary>
    public partial class WorkflowInserter<Node> : PNMLModifiers.PNMLModifierWithPrimarySelector  where Node : PNMLNode,IPNMLPlaceOrTransition {
        
        /// <summary>
        /// isWorkflow
        /// asserts the selection to be a workflow.
        /// </summary>
        private static WorkflowProperty isWorkflow = new WorkflowProperty();
        
        /// <summary>
        /// transitionInjecter
        /// Each Place is interjected with a transition
        /// </summary>
        private static PNMLModifiers.PNMLTransitionInterjection transitionInjecter = new PNMLModifiers.PNMLTransitionInterjection();
        
        /// <summary>
        /// placeInjecter
        /// Each transition is interjected with a place
        /// </summary>
        private static PNMLModifiers.PNMLPlaceInterjection placeInjecter = new PNMLModifiers.PNMLPlaceInterjection();
        
        public WorkflowInserter(PNMLProvider<PNMLElement> primarySelector) : 
                base(primarySelector) {
        }
        
        /// <summary>
        /// The primary node must be of type Node, so the place variant rejects transitions and the
        /// transition variant rejects places.
        /// </summary>
        public override bool Applies(PNML.IPNMLSelectionRO sel) {
            return  (Primary() is Node) && selIsSameTypeWorkflow(sel);
        }
        
        protected static bool selIsSameTypeWorkflow(IPNMLSelectionRO sel) {
            // The start and end nodes are checked before the workflow property, which keeps the
            // costlier check off selections that already fail.
            return  (getStartNode(sel) != null) && (getEndNode(sel) != null) && isWorkflow.Applies(sel);
        }
        
        /// <summary>
        ///@return the &quot;dual&quot; node of toBeRefined node by
        ///  swiching from transition to place / place to transtion,
        ///  mimicking a bypassed selection in form of
        ///  p->t->p or t->p->t.
        /// </summary>
        /// <param name="toBeRefined">
        /// a node
        /// </param>
        /// <returns >
        /// the &quot;dual&quot; of toBeRefined by places and transitions.
        /// </returns >
        protected static PNMLNode injectedDual(PNMLNode toBeRefined) {
            // Interjecting splits toBeRefined into the pattern p->t->p or t->p->t, and the new
            // middle node is returned.
            IPNMLSelection dual = new PNMLSelection(toBeRefined);
            if (toBeRefined is PNMLPlace) {
                // For a place, the new node is the only transition in the resulting selection.
                transitionInjecter.Apply(dual);
                return dual.Transitions.One;
            }
            else {
                placeInjecter.Apply(dual);
                return dual.Places.One;
            }
        }
    }
}
