/*
 * Maps strings to ints with two parallel lists searched linearly. An unknown key reads as 0, so a
 * missing key cannot be told apart from one stored as 0; exists makes that distinction. The
 * depth-first searches in this namespace use it for node colours keyed by node id.
 */
namespace PNMLWorkflow {
    using System.Collections;
    
    
    /// <summary>
    /// PNMLStringToIntMapping
    /// Maps strings to ints, like a hashtable.
    /// </summary>
    public class StringToIntMapping {
        
        private readonly ArrayList keys = new ArrayList();
        
        private readonly ArrayList ints = new ArrayList();
        
        public void Clear() {
            keys.Clear();
            ints.Clear();
        }
        
        public int this[string key] {
            get {
                return getValue(key);
            }
            set {
                setValue(key, value);
            }
        }
        
        public bool exists(string key) {
            return (keys.IndexOf(key) >= 0);
        }
        
        /// <summary>
        /// private unsafe set
        /// </summary>
        /// <param name="key"></param>
        /// <param name="value"></param>
        private void setValue(string key, int value) {
            // A new key is appended to both lists together. A known key is overwritten at its
            // index, so each key occurs once.
            int index = keys.IndexOf(key);
            if ((index < 0)) {
                keys.Add(key);
                ints.Add(value);
            }
            else {
                ints[index] = value;
            }
        }
        
        /// <summary>
        ///@return value at key, 0 if the key is unknown
        /// </summary>
        private int getValue(string key) {
            int index = keys.IndexOf(key);
            if ((index < 0)) {
                return 0;
            }
            return ((int)(ints[index]));
        }
        
        public void remove(string key) {
            int index = keys.IndexOf(key);
            if ((index >= 0)) {
                // Both lists lose the same index, keeping them aligned. An unknown key is ignored.
                keys.RemoveAt(index);
                ints.RemoveAt(index);
            }
        }
    }
}
