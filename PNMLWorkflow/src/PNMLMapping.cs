namespace PNMLWorkflow {
    using System.Collections;
    
    
    /// <summary>
    /// PNMLMapping
    /// Just maps elements from a ModelStore to some values of data types bool, int and PNMLNode.
    /// </summary>
    public abstract class PNMLMapping {
        
        /// <summary>
        /// Hashtable keys are the nodes themselves, so lookup uses node equality, not ids.
        /// </summary>
        protected Hashtable map;
        
        protected PNMLMapping() {
            map = new Hashtable();
        }
        
        /// <summary>
        /// resets to empty Mapping
        /// </summary>
        public void reset() {
            map.Clear();
        }
    }
}
