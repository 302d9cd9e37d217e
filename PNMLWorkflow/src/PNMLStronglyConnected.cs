namespace PNMLWorkflow {
    using System.Collections;
    using PNML;
    
    
    /// <summary>
    /// PNMLStronglyConnected
    /// Does operations on strongly connnected components in a ModelStore like search for a red place...
    /// </summary>
    public class PNMLStronglyConnected {
        
        /// <summary>
        /// @param s
        ///  selection where to search a strongly connected component
        /// @param o
        ///  element, where to search concerned strongly connected component
        /// @return
        ///  an empty Selection if no strongly connected component was found, otherwise the SCC
        /// 
        /// without remebering a visisted place twice==strongly connected component for the root node
        /// </summary>
        public IPNMLSelection giveStronglyConnectedComponent(IPNMLSelection sel, PNMLNode start) {
            // The forward search from start fills reached and returns nodes in finishing order,
            // with the last one finished on top.
            IPNMLSelection sccNodes = new PNMLSelection(sel.Net);
            IPNMLSelection reached = new PNMLSelection(sel.Net);
            bool found = false;
            
            Stack visitDepth /* finishedNodes */ = visitDFSForward(sel, ref reached, start);
            
            // Following Kosaraju's method, nodes are popped in reverse finishing order, and a
            // backward search from each one is tried until it reaches start.
            while (((visitDepth.Count > 0)
                        && !found)) {
                PNMLNode n = ((PNMLNode)(visitDepth.Pop()));
                // Each backward search starts from empty, so the result holds only the last tried
                // component.
                sccNodes.Clear();
                visitDFSBackward(reached, ref sccNodes, n);
                
                found = sccNodes.Contains(start);
            }
            
            if (found) {
                return sccNodes;
            }
            else {
                // An empty selection means no component holding start was found, for example when
                // start is not in sel.
                return new PNMLSelection(sel.Net);
            }
        }
        
        /// <summary>
        /// @param s
        ///  selection where to search strongly connected components
        /// @return
        ///  the nodes visited by a backward depth first search over the selection
        /// </summary>
        public IPNMLSelection findAllStronglyConnectedComponents(IPNMLSelectionRO sel) {
            // The forward search leaves only sccNodes, which is cleared, so the returned selection
            // is the union of the backward searches from every node, which is every node of sel.
            IPNMLSelection sccNodes = new PNMLSelection(sel.Net);
            
            visitDFSForward(sel, ref sccNodes, null);
            sccNodes.Clear();
            visitDFSBackward(sel, ref sccNodes, null);
            
            return sccNodes;
        }
        
        protected Stack visitDFSForward(IPNMLSelectionRO sel, ref IPNMLSelection visitedNodes, PNMLNode visitNode) {
            // Colours are keyed by node id; ids missing from the map read as 0, that is, not
            // visited.
            StringToIntMapping color = new StringToIntMapping();
            Stack finishedNodes = new Stack();
            Stack visitNext = new Stack();
            
            foreach (PNMLNode n in sel.Nodes) {
                color[n.Id] = 0;
                // 0 = not visited, 1 = visited, 2 = finished
            }
            
            // who to start with?
            if ((visitNode == null)) {
                // With no given start, every node is a root, so nodes the first search leaves out
                // are still covered.
                foreach (PNMLNode n in sel.Nodes) {
                    visitNext.Push(n);
                }
            }
            else {
                visitNext.Push(visitNode);
            }
            
            /// <summary>
            /// start node
            /// </summary>
            while ((visitNext.Count > 0)) {
                // from current color grey process with visitDFSNode
                PNMLNode n = ((PNMLNode)(visitNext.Pop()));
                // Nodes already reached from an earlier root are skipped, so each node is finished
                // once.
                if ((color[n.Id] == 0)) {
                    visitDFSNodeForward(n, ref visitedNodes, ref color, ref finishedNodes, sel);
                }
            }
            
            return finishedNodes;
        }
        
        // could be private
        protected void visitDFSNodeForward(PNMLNode n, ref IPNMLSelection visitedNodes, ref StringToIntMapping color, ref Stack finishedNodes, IPNMLSelectionRO sel) {
            
            // The search is recursive, so a long chain of nodes makes the call stack as deep as
            // the chain.
            color[n.Id] = 1;
            visitedNodes.Add(n);
            
            foreach (PNMLNode succ in n.PostsetNodes) {
                // Successors outside sel are ignored, so the search stays inside the selection.
                if (sel.Nodes.Contains(succ) && (color[succ.Id] == 0)) {
                    visitDFSNodeForward(succ, ref visitedNodes, ref color, ref finishedNodes, sel); // visit all postset nodes
                }
            }
            
            // handle finishing
            color[n.Id] = 2;
            // A node is pushed only after all its successors are finished, which gives the
            // finishing order that Kosaraju needs.
            finishedNodes.Push(n);
        }
        
        protected Stack visitDFSBackward(IPNMLSelectionRO sel, ref IPNMLSelection visitedNodes, PNMLNode visitNode) {
            StringToIntMapping color = new StringToIntMapping();
            Stack finishedNodes = new Stack();
            Stack visitNext = new Stack();
            
            foreach (PNMLNode n in sel.Nodes) {
                color[n.Id] = 0;
                // 0 = not visited, 1 = visited, 2 = finished
            }
            
            // who to start with?
            if ((visitNode == null)) {
                foreach (PNMLNode n in sel.Nodes) {
                    visitNext.Push(n);
                }
            }
            else {
                visitNext.Push(visitNode);
            }
            
            /// <summary>
            /// start node
            /// </summary>
            while ((visitNext.Count > 0)) {
                // from current color grey process with visitDFSNode
                PNMLNode n = ((PNMLNode)(visitNext.Pop()));
                if ((color[n.Id] == 0)) {
                    visitDFSNodeBackward(n, ref visitedNodes, ref color, ref finishedNodes, sel);
                }
            }
            
            return finishedNodes;
        }
        
        // could be private
        protected void visitDFSNodeBackward(PNMLNode n, ref IPNMLSelection visitedNodes, ref StringToIntMapping color, ref Stack finishedNodes, IPNMLSelectionRO sel) {
            
            color[n.Id] = 1;
            visitedNodes.Add(n);
            
            // Same search as forward, but along preset nodes, which amounts to a search on the
            // reversed graph.
            foreach (PNMLNode succ in n.PresetNodes) {
                if (sel.Nodes.Contains(succ) && (color[succ.Id] == 0)) {
                    visitDFSNodeBackward(succ, ref visitedNodes, ref color, ref finishedNodes, sel); // visit all preset nodes
                }
            }
            
            // handle finishing
            color[n.Id] = 2;
            finishedNodes.Push(n);
        }
    }
}
