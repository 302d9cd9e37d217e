namespace PNMLWorkflow {
    using PNML;
    
    
    /// <summary>
    /// PNMLWorkflowReduction
    /// Tries to reduce a workflow net to a single place. The place is put at the center of the selection and gets the dimension and case sensitivity of the former start node of the workflow net.
    /// </summary>
    public class PNMLWorkflowReduction : PNMLModifiers.PNMLModifier {
        
        protected PNMLNode fNode;
        
        protected PNMLNode iNode;
        
        /// <summary>
        /// Always false, so this modifier never reports itself as applicable; Apply carries its own
        /// checks.
        /// </summary>
        public override bool Applies(PNML.IPNMLSelectionRO sel) {
            return false;
        }
        
        public PNMLNode f {
            get {
                return fNode;
            }
            set {
                fNode = value;
            }
        }
        
        public PNMLNode i {
            get {
                return iNode;
            }
            set {
                iNode = value;
            }
        }
        
        public override void Apply(IPNMLSelection sel) {
            /// <summary>
            /// only one starting and ending node
            /// </summary>
            PNMLModifiers.IPNMLModifier startingmodifier = new UniqueStarting();
            // When there are several start nodes, the last one enumerated is kept.
            foreach (PNMLNode n in startingmodifier.Execute(sel).Nodes) {
                i = n;
            }
            PNMLModifiers.IPNMLModifier endingmodifier = new UniqueEnding();
            foreach (PNMLNode n in endingmodifier.Execute(sel).Nodes) {
                f = n;
            }
            
            /// <summary>
            /// preSet i= {} / postSet f= {}
            /// </summary>
            if ((i == null) || (f == null)) {
                return;
            }
            
            STNetCheck stNetCheck = new STNetCheck();
            PNMLProperties.IPNMLProperty gprop = new GeneralSound();
            
            // GeneralSound always returns false, so only the STNetCheck result decides here.
            if (stNetCheck.Applies(sel, i, f) || gprop.Applies(sel)) {
                
                IPNMLSelection selectionres = new PNMLSelection(sel.Net);
                
                // The casts assume that i and f are places; a transition there would throw
                // InvalidCastException.
                PNMLPlace res = new PNMLPlace(false, // marked
                        ((PNMLPlace)i).IsCaseSensitive, // case sensitive
                        sel.Center, i.Dimension, sel.Net);
                
                selectionres.Add(res);
                
                /// <summary>
                /// input places with outgoing arcs
                /// </summary>
                foreach (PNMLTransition t in ((PNMLPlace)i).Preset) {
                    selectionres.AddRange(PNMLModifiers.PNMLConnectHereWithType.Connect(res, t,"outflow"));
                }
                
                /// <summary>
                /// output places with ingoing arcs
                /// </summary>
                foreach (PNMLTransition t in ((PNMLPlace)f).Postset) {
                    selectionres.AddRange(PNMLModifiers.PNMLConnectHereWithType.Connect(res, t, "inflow"));
                }
                
                // Everything in the old selection is deleted, and afterwards sel holds only the
                // new place and its arcs.
                foreach (PNMLElement e in sel) {
                    e.Delete();
                }
                sel.Clear();
                sel.AddRange(selectionres);
            }
        }
    }
}
