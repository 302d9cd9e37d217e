namespace PNMLWorkflow {
    using PNML;
    using PNML.Collections;
    
    
    /// <summary>
    /// WorkflowInserter
    /// Replaces the provided node by the selected workflow.
    /// </summary>
    public partial class WorkflowInserter<Node> {
        
        /// <summary>
        /// calculateStartingPoints
        /// Apply UniqueStarting
        /// </summary>
        private static PNMLModifiers.IPNMLModifier calculateStartingPoints = new UniqueStarting();
        
        /// <summary>
        /// calculateEndPoints
        /// Apply UniqueEnding
        /// </summary>
        private static PNMLModifiers.IPNMLModifier calculateEndPoints = new UniqueEnding();
        
        /// <summary>
        /// The input arcs of the primary node are moved to the start node of the workflow, its
        /// output arcs to the end node, and the primary node is deleted. A primary node of the
        /// other kind is first split by injectedDual, and its dual is replaced instead.
        /// </summary>
        public override void Apply(IPNMLSelection sel) {
            PNMLNode primary = Primary() as PNMLNode;
            PNMLNode start = getStartNode(sel);
            PNMLNode end = getEndNode(sel);
            if ((primary == null) || (start == null) || (end == null)) {
                return;
            }
            if (!(primary is Node)) {
                primary = injectedDual(primary);
                if (primary == null) {
                    return;
                }
            }
            
            foreach (PNMLArc arc in primary.ConnectingArcsWithVirtual.Clone()) {
                bool isInput = primary.InputArcsWithVirtual.Contains(arc);
                bool isOutput = primary.OutputArcsWithVirtual.Contains(arc);
                // A biflow arc is both, and is split into its input part and its output part;
                // arcs that are neither (inhibitor, reset, store) go with the input.
                if (isInput || !isOutput) {
                    PNMLArc toStart = copiedTo(arc, primary, start);
                    if (isOutput) {
                        keepOnly(toStart, primary, true);
                    }
                    sel.Add(toStart);
                }
                if (isOutput) {
                    PNMLArc fromEnd = copiedTo(arc, primary, end);
                    if (isInput) {
                        keepOnly(fromEnd, primary, false);
                    }
                    sel.Add(fromEnd);
                }
            }
            // Deleting the node also deletes its old arcs.
            primary.Delete();
        }
        
        /// <summary>
        /// The single node of the selection without predecessor in it, if it is of type Node;
        /// else null.
        /// </summary>
        protected static PNMLNode getStartNode(IPNMLSelectionRO sel) {
            return uniqueNode(calculateStartingPoints.Execute(sel));
        }
        
        /// <summary>
        /// The single node of the selection without successor in it, if it is of type Node;
        /// else null.
        /// </summary>
        protected static PNMLNode getEndNode(IPNMLSelectionRO sel) {
            return uniqueNode(calculateEndPoints.Execute(sel));
        }
        
        private static PNMLNode uniqueNode(IPNMLSelectionRO ends) {
            if (!ends.Nodes.IsSingleton) {
                return null;
            }
            return ends.Nodes.One as Node;
        }
        
        /// <summary>
        /// Copies arc with node from replaced by node to, keeping its other end.
        /// </summary>
        private static PNMLArc copiedTo(PNMLArc arc, PNMLNode from, PNMLNode to) {
            PNMLBijection<PNMLElement, PNMLElement> old2New = new PNMLBijection<PNMLElement, PNMLElement>();
            old2New.SetOf(arc.sourceNode, arc.sourceNode);
            old2New.SetOf(arc.targetNode, arc.targetNode);
            old2New.SetOf(from, to);
            arc.CopyToUsing(arc.Container, old2New);
            return (PNMLArc)old2New.Of(arc);
        }
        
        /// <summary>
        /// Reduces a biflow arc copied from node to its input part (input) or output part.
        /// Seen from a transition the input is what it consumes, seen from a place what the
        /// transition produces.
        /// </summary>
        private static void keepOnly(PNMLArc arc, PNMLNode node, bool input) {
            PNMLTransPlaceArc a = arc as PNMLTransPlaceArc;
            if (a == null) {
                return;
            }
            if ((node is PNMLTransition) == input) {
                a.SetNrTokensProduced(0);
            }
            else {
                a.SetNrTokensConsumed(0);
            }
        }
    }
}
