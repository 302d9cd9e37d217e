namespace PNMLWorkflow {
    using PNML;
    
    
    /// <summary>
    /// UniqueStarting
    /// selects (Applies == unique) start node of a paht (node with empty pre set & remove all other nodes)
    /// </summary>
    public class UniqueStarting : PNMLModifiers.PNMLModifier {
        
        /// <summary>
        /// Applies only when exactly one node in the selection has no predecessor inside it.
        /// </summary>
        public override bool Applies(IPNMLSelectionRO sel) {
            return base.Execute(sel).IsSingleton;
        }
        
        public override void Apply(IPNMLSelection sel) {
            /// <summary>
            /// select start node of a path (node with empty pre set & remove all other nodes)
            /// </summary>
            IPNMLSelection startNode = new PNMLSelection(sel.Net);
            foreach (PNMLNode n in sel.Nodes) {
                // The preset is restricted to the selection, so predecessors outside it are
                // ignored.
                if (sel.Only(From<PNMLNode>.ToSelection(n.PresetNodes)).IsEmpty) {
                    startNode.Add(n);
                }
            }
            
            sel.Clear();
            sel.AddRange(startNode);
        }
    }
}
