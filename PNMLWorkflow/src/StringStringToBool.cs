/*
 * Stores booleans under pairs of strings by joining the two strings with a fixed separator into
 * one key. The keys are kept in a list parallel to the list of values, and the two stay aligned
 * index by index. Lookups are linear searches, and reading a missing pair throws instead of
 * returning a default.
 */
namespace PNMLWorkflow {
    using System.Collections;
    
    
    /// <summary>
    /// PNMLStringStringToBool
    /// Maps pairs of strings to booleans, like a hashtable
    /// </summary>
    public class StringStringToBool {
        
        private readonly ArrayList keys1 = new ArrayList();
        
        private readonly ArrayList bools = new ArrayList();
        
        /// <summary>
        /// as in hashtable
        /// </summary>
        public void clear() {
            keys1.Clear();
            bools.Clear();
        }
        
        /// <summary>
        /// Alias for layman
        /// </summary>
        public bool this[string key1, string key2] {
            get {
                return getValue(key1, key2);
            }
            set {
                setValue(key1, key2, value);
            }
        }
        
        /// <summary>
        /// as in Hashtable
        /// </summary>
        public void Remove(string key1, string key2) {
            int index = keys1.IndexOf(createkey(key1, key2));
            if ((index >= 0)) {
                // Both lists lose the same index so they stay parallel.
                keys1.RemoveAt(index);
                bools.RemoveAt(index);
            }
        }
        
        /// <summary>
        /// Example: ("p", "t") becomes "p#####t". Any two pairs that join to the same text share
        /// one entry.
        /// </summary>
        private string createkey(string key1, string key2) {
            return ((key1 + "#####")
                        + key2);
        }
        
        /// <summary>
        /// private unsafe set
        /// </summary>
        private void setValue(string key1, string key2, bool value) {
            string key = createkey(key1, key2);
            // An existing key is overwritten in place, so each key appears only once and its value
            // index stays fixed.
            if (keys1.Contains(key)) {
                int index = keys1.IndexOf(key);
                bools[index] = value;
            }
            else {
                keys1.Add(key);
                bools.Add(value);
            }
        }
        
        private bool getValue(string key1, string key2) {
            int index = keys1.IndexOf(createkey(key1, key2));
            // A missing pair raises ArgumentOutOfRangeException, so callers must set a pair before
            // reading it.
            if ((index >= 0)) {
                return ((bool)(bools[index]));
            }
            // else
            throw new System.ArgumentOutOfRangeException("(key1, key2)");
        }
    }
}
