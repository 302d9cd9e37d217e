/*
 * A weighted set stored in a Hashtable from element to a positive double weight. SetWeight
 * replaces an element's weight and drops the element when the weight is 0 or less, so enumeration
 * lists only members with positive weight, and Weight gives 0 for everything else. TotalWeight is
 * summed over the members on each read, and Any uses it to draw a member with probability
 * proportional to its weight.
 */
using System.Collections;
using PNMLUtilities;

namespace PNML.Collections
{
    public sealed class PNMLWeightedSet<T> : IPNMLWeightedSet<T> where T : class
    {
        private Hashtable _weights = new Hashtable();

        public bool IsEmpty
        {
            get { return _weights.Count == 0; }
        }

        public void Clear()
        {
            // Swaps in a fresh table rather than clearing the old one, so enumerators created
            // earlier keep walking the old table.
            _weights = new Hashtable();
        }

        public double Weight(T elem)
        {
            return _weights.ContainsKey(elem) ? (double)_weights[elem] : 0.0;
        }

        public void SetWeight(T elem, double w)
        {
            // Removing first and then adding lets Add serve both new and existing elements without
            // a duplicate-key error.
            if (_weights.Contains(elem))
                _weights.Remove(elem);

            // A weight of 0 or less leaves the element absent; the rarely weighted set calls
            // SetWeight with 0 to remove a member this way.
            if (w > 0.0)
                _weights.Add(elem, w);
        }

        public double TotalWeight
        {
            get
            {
                var tot = 0.0;
                foreach (var o in this)
                    tot += Weight(o);
                return tot;
            }
        }

        public T Any(IUniform01RandomGenerator gen)
        {
            // Example: weights a = 0.5 and b = 1.5 give a total of 2; a draw of 0.6 sets the limit
            // to 1.2, a brings the sum to 0.5 and b brings it to 2.0, so b is returned. Order is
            // the table's, and an empty set returns null.
            var limit = gen.NextDouble * TotalWeight;

            double s = 0;
            foreach (var o in this)
            {
                s += Weight(o);
                if (s >= limit)
                    return o;
            }

            return null;
        }

        public void AddWeightedSet(IPNMLWeightedSetRO<T> ws)
        {
            // Weights add per element, so a member in both sets gets the sum. The members are
            // copied first, so a set can be added to itself.
            var members = new PNMLSequence<T>();
            members.AddRange(ws);
            foreach (var o in members)
                SetWeight(o, Weight(o) + ws.Weight(o));
        }

        #region WeightedEnumerator

        /// <summary>
        /// Yields the table keys, one for each member, ignoring the stored weights.
        /// </summary>
        private class PNMLEnumerator : IPNMLEnumerator<T>
        {
            protected readonly IEnumerator _uEnumerator;

            public PNMLEnumerator(PNMLWeightedSet<T> pb)
            {
                _uEnumerator = pb._weights.GetEnumerator();
            }

            public virtual bool MoveNext()
            {
                return _uEnumerator.MoveNext();
            }

            public void Reset()
            {
                _uEnumerator.Reset();
            }

            public T Current
            {
                get { return (T)((DictionaryEntry)_uEnumerator.Current).Key; }
            }
        }
        #endregion

        #region IPNMLEnumerable<T> Members

        public IPNMLEnumerator<T> GetEnumerator()
        {
            return new PNMLEnumerator(this);
        }

        #endregion
    }
}
