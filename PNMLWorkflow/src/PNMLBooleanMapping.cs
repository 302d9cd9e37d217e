namespace PNMLWorkflow {
    using PNML;
    
    
    /// <summary>
    /// PNMLBooleanMapping
    /// Maps any PNMLNode to boolean. The getter returns false for unmapped nodes.
    /// </summary>
    public class PNMLBooleanMapping : PNMLMapping {
        
        /// <summary>
        /// setter and getter
        /// </summary>
        /// <param name="n">
        /// maps node -> boolean
        /// </param>
        public virtual bool this[PNMLNode n] {
            get {
                try {
                    // Unboxing null throws, so unmapped nodes read as false.
                    return ((bool)(map[n]));
                }
                catch (System.Exception ) {
                    return false;
                }
            }
            set {
                // Setting an existing key overwrites it, so the same node is never added twice.
                if (map.ContainsKey(n)) {
                    map[n] = value;
                }
                else {
                    map.Add(n, value);
                }
            }
        }
    }
}
