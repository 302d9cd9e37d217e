/*
 * Maps nodes to integers in the inherited hashtable, tracking the largest and smallest values
 * written since the map was last empty, and can list the mapped nodes ordered by value. Reading an
 * unmapped node yields -1. sort relies on max to size a scratch array indexed by value, then
 * gathers the nodes value by value.
 */
namespace PNMLWorkflow {
    using PNML;
    
    
    /// <summary>
    /// PNMLIntegerMapping
    /// Maps any PNMLNode to integer. The getter returns -1 for unmapped nodes.
    /// </summary>
    public class PNMLIntegerMapping : PNMLMapping {
        
        protected int m_max;
        
        protected int m_min;
        
        public int max {
            get {
                return m_max;
            }
        }
        
        public int min {
            get {
                return m_min;
            }
        }
        
        /// <summary>
        /// setter and getter
        /// </summary>
        /// <param name="n">
        /// maps node -> integer
        /// </param>
        public virtual int this[PNMLNode n] {
            get {
                try {
                    return ((int)(map[n]));
                }
                catch (System.Exception ) {
                    return -1;
                }
            }
            set {
                // The first write into an empty map seeds both bounds, so after reset the bounds
                // start again from the next value instead of keeping old extremes.
                if ((map.Count == 0)) {
                    m_max = value;
                    m_min = value;
                }
                
                if (map.ContainsKey(n)) {
                    map[n] = value;
                }
                else {
                    map.Add(n, value);
                }
                // Bounds only widen, even when a node is overwritten. Example: setting a=5 and
                // then a=2 leaves max 5 and min 2.
                if ((m_max < value)) {
                    m_max = value;
                }
                else {
                    if ((m_min > value)) {
                        m_min = value;
                    }
                }
            }
        }
        
        /// <summary>
        /// @return
        ///  sorted array with no nulls contained
        /// </summary>
        public System.Array sort() {
            // The scratch array has max+1 slots so each non-negative value can serve as an index.
            // count tallies the nodes with value >= 0 and becomes the result length. Nodes with
            // negative values are left out.
            System.Array a1 = System.Array.CreateInstance(typeof(PNMLNode), (max + 1));
            int count = 0;
            foreach (object o in map.Keys) {
                PNMLNode n = ((PNMLNode)(o));
                int val = this[n];
                if ((val >= 0)) {
                    a1.SetValue(n, val);
                    ++count;
                }
            }
            
            System.Array a2 = System.Array.CreateInstance(typeof(PNMLNode), count);
            int index = 0;
            // Values 0..max are walked in order. For each value marked in a1, every key holding
            // that value is copied, so nodes that share a value end up next to each other.
            // Example: {x:2, y:0, z:2} gives y, then x and z in hashtable order.
            for (int i = 0; (i <= max); i++) {
                if ((a1.GetValue(i) != null)) {
                    foreach (object o in map.Keys) {
                        if ((this[((PNMLNode)(o))] == i)) {
                            a2.SetValue(o, index);
                            ++index;
                        }
                    }
                }
            }
            
            return a2;
        }
    }
}
