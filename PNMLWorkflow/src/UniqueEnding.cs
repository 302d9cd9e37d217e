namespace PNMLWorkflow {
    using PNML;
    
    
    /// <summary>
    /// UniqueEnding
    /// selects (Applies == unique) end node of a path (node with empty post set & remove all other nodes)
    /// </summary>
    public class UniqueEnding : PNMLModifiers.PNMLModifier {
        
        /// <summary>
        /// Applies only when exactly one node in the selection has no successor inside the
        /// selection.
        /// </summary>
        public override bool Applies(IPNMLSelectionRO sel) {
            return base.Execute(sel).IsSingleton;
        }
        
        public override void Apply(IPNMLSelection sel) {
            /// <summary>
            /// select end node of a path (node with empty post set & remove all other nodes)
            /// </summary>
            IPNMLSelection endNode = new PNMLSelection(sel.Net);
            // The postset is restricted to the selection, so a node whose arcs lead only outside
            // still counts as an end node.
            foreach (PNMLNode n in sel.Nodes) {
                if (sel.Only(From<PNMLNode>.ToSelection(n.PostsetNodes)).IsEmpty) {
                    endNode.Add(n);
                }
            }
            
            // Clearing comes after the scan, because the scan reads the selection that is being
            // replaced.
            sel.Clear();
            sel.AddRange(endNode);
        }
    }
}
