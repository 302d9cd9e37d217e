namespace Velvonix.Registry
{
    using System.Collections;
    using System.Collections.Specialized;

    /// <summary>
    /// Most recently used strings, newest first, at most a given number, kept in the registry as
    /// one multi-string value. Adding a string already listed moves it to the front.
    /// </summary>
    public class HCKUStringList : IEnumerable
    {
        private readonly string _key;
        private readonly int _max;
        private readonly StringCollection _items = new StringCollection();

        public HCKUStringList(string key, int max)
        {
            _key = key;
            _max = max;
            string[] stored = ObjectByString.Default[key] as string[];
            if (stored == null) return;
            foreach (string s in stored)
                if (_items.Count < _max && !_items.Contains(s)) _items.Add(s);
        }

        public int Count { get { return _items.Count; } }

        public void Add(string s)
        {
            _items.Remove(s);
            _items.Insert(0, s);
            while (_items.Count > _max) _items.RemoveAt(_items.Count - 1);
            store();
        }

        public void RemoveIfPresent(string s)
        {
            if (!_items.Contains(s)) return;
            _items.Remove(s);
            store();
        }

        /// <summary>
        /// Enumerates a copy, so the list may be changed while it is enumerated.
        /// </summary>
        public IEnumerator GetEnumerator()
        {
            string[] copy = new string[_items.Count];
            _items.CopyTo(copy, 0);
            return copy.GetEnumerator();
        }

        private void store()
        {
            string[] all = new string[_items.Count];
            _items.CopyTo(all, 0);
            ObjectByString.Default[_key] = all;
        }
    }
}
