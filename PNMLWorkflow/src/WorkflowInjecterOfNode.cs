namespace PNMLWorkflow {
    using PNML;
    using PNML.Collections;
    
    
    /// <summary>
    /// WorkflowInjecter
    /// Inserts a selection into the provided node. 
    /// </summary>
    public class WorkflowInjecter<Node> : WorkflowInserter<Node>  where Node : PNMLNode,IPNMLPlaceOrTransition {
        
        public WorkflowInjecter(PNMLProvider<PNMLElement> primarySelector) : 
                base(primarySelector) {
        }
        
        /// <summary>
        /// Any place or transition can be the primary node here, unlike the base class, which needs
        /// type Node.
        /// </summary>
        public override bool Applies(PNML.IPNMLSelectionRO sel) {
            PNMLNode p = Primary() as PNMLNode;
            return  (p!=null) && (p is IPNMLPlaceOrTransition) && selIsSameTypeWorkflow(sel);
        }
        
        /// <summary>
        /// The net is recorded before and after insertion, so the elements created by base.Apply
        /// can be told apart.
        /// </summary>
        public override void Apply(IPNMLSelection sel) {
            /// <summary>
            /// save elements that are outside of sel
            /// </summary>
            IPNMLSelection elems = sel.Net.ContentAsSelection.Except(sel);
            
            base.Apply(sel);
            
            /// <summary>
            /// unknown nodes need to be added like Arcs from a net
            /// </summary>
            IPNMLSelection unknown = sel.Net.ContentAsSelection.Except(sel).Except(elems);
            
            // added unknown Nodes
            sel.AddRange(unknown);
            // added Contour of unknown nodes ie. Arcs
            sel.AddRange(unknown.Contour);
        }
    }
}
