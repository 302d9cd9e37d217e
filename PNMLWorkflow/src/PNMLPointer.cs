namespace PNMLWorkflow {
    using System;
    using PNML;
    
    
    /// <summary>
    /// PNMLPointer
    /// Maps any PNMLNode to any PNMLNode.
    /// </summary>
    public class PNMLPointer : PNMLMapping {
        
        /// <summary>
        /// setter and getter
        /// </summary>
        /// <param name="n">
        /// maps node -> node
        /// </param>
        public virtual PNMLNode this[PNMLNode n] {
            get {
                try {
                    // An unmapped node gives null; a value of another type throws an invalid cast,
                    // and the catch turns that into null.
                    return ((PNMLNode)(map[n]));
                }
                catch (Exception ) {
                    return null;
                }
            }
            set {
                if (map.ContainsKey(n)) {
                    map[n] = value;
                }
                else {
                    map.Add(n, value);
                }
            }
        }
        
        /// <summary>
        /// get keys from values.
        /// </summary>
        /// <param name="val">
        /// the value
        /// </param>
        /// <returns >
        /// all the keys that correspond to the value, possibly none
        /// </returns >
        public IPNMLSelection getKey(PNMLNode val) {
            // The result is built on the container of val, so val must not be null.
            IPNMLSelection sel = new PNMLSelection(val.Container);
            foreach (object o2 in map.Keys) {
                PNMLNode o = ((PNMLNode)(o2));
                if (((this[o] != null) 
                            && (this[o] == val))) {
                    sel.Add(o);
                }
            }
            return sel;
        }
        
        /// <summary>
        /// reads the id of every mapped node without any output.
        /// </summary>
        public void printDebug() {
            // Only walks the map and reads ids, and produces no output.
            foreach (object o2 in map.Keys) {
                PNMLNode o = ((PNMLNode)(o2));
                if ((this[o] != null)) {
                    string id = this[o].Id;
                }
            }
        }
    }
}
