/*
 * Decides whether a selection is path-like. It needs at least one node with no predecessor and one
 * with no successor inside the selection, and optionally exactly one of each. Every node must also
 * be reachable forward from the start nodes and backward from the end nodes, with arcs leaving the
 * selection ignored. The start and end candidates come from UniqueStarting and UniqueEnding
 * instances held in static fields.
 */
namespace PNMLWorkflow {
    using PNML;
    using PNML.Collections;
    
    /// <summary>
    /// PathProperty
    /// Returns whether it is a path.
    /// </summary>
    public class PathProperty : PNMLProperties.PNMLProperty {
        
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
        
        private bool _mustHaveSingleStartNode;
        
        private bool _mustHaveSingleEndNode;
        
        /// <summary>
        /// With this constructor both flags stay false, so several start or end nodes are accepted.
        /// </summary>
        public PathProperty() {
        }
        
        public PathProperty(bool mustHaveSingleStartNode, bool mustHaveSingleEndNode) {
            this._mustHaveSingleStartNode = mustHaveSingleStartNode;
            this._mustHaveSingleEndNode = mustHaveSingleEndNode;
        }
        
        public override bool Applies(PNML.IPNMLSelectionRO sel) {
            PNML.IPNMLSelection start = calculateStartingPoints.Execute(sel);
            if (start.IsEmpty || (_mustHaveSingleStartNode && !start.IsSingleton)) {
                return false;
            }
            PNML.IPNMLSelection end = calculateEndPoints.Execute(sel);
            if (end.IsEmpty || (_mustHaveSingleEndNode && !end.IsSingleton)) {
                return false;
            }
            
            // Each step moves to successors, cut down by Only to members of sel, so the forward
            // search cannot leave the selection.
            PNMLConverter<PNMLElement, IPNMLEnumerable<PNMLElement>> postSetInSel = delegate(PNMLElement elem) {
                return new PNMLSelection(elem).PostSet.Only(sel);
            };
            PNML.IPNMLSelection reachableFromStart = start.Closure(postSetInSel);
            // Any node of sel that remains after removing the reachable set cannot be reached from
            // a start node, so the selection fails.
            if (!From<PNMLNode>.ToSelection(sel.Nodes).Except(reachableFromStart).IsEmpty) {
                return false;
            }
            
            PNMLConverter<PNMLElement, IPNMLEnumerable<PNMLElement>> preSetInSel = delegate(PNMLElement elem) {
                return new PNMLSelection(elem).PreSet.Only(sel);
            };
            PNML.IPNMLSelection reachableToEnd = end.Closure(preSetInSel);
            // Same test in reverse: every node must lead, through predecessors within sel, back
            // from some end node.
            if (!From<PNMLNode>.ToSelection(sel.Nodes).Except(reachableToEnd).IsEmpty) {
                return false;
            }
            
            return true;
        }
    }
}
