/*
 * A multiset of class references, with a count for each element, backed by a non-generic Hashtable
 * from element to a positive int. Apart from Clear, counts change only in SetCount. Add, Remove
 * and AddBag all route through it, and it keeps the running total in step and deletes entries that
 * reach zero. Enumeration therefore yields each distinct element once, and only elements with a
 * positive count. Any draws an element with probability proportional to its count, and Equals
 * compares counts for each element in both directions.
 */
using System.Collections;
using System.Diagnostics.CodeAnalysis;
using PNMLUtilities;

namespace PNML.Collections
{
    public class PNMLBag<T> : IPNMLBag<T> where T : class
    {
        /// <summary>
        /// Zero counts are never stored, so IsEmpty can test the table size and Count returns 0 for
        /// absent elements.
        /// </summary>
        private Hashtable _counts = new Hashtable();
        /// <summary>
        /// Sum of all counts, adjusted by differences in SetCount rather than recomputed.
        /// </summary>
        private int _totalCount;

        #region IPNMLBagRW<T> Members

        public bool IsEmpty
        {
            get { return _counts.Count == 0; }
        }

        public void Clear()
        {
            _counts = new Hashtable();
            _totalCount = 0;
        }

        public int TotalCount
        {
            get { return _totalCount; }
        }

        public int Count(T elem)
        {
            return _counts.Contains(elem) ? (int)_counts[elem] : 0;
        }

        public void SetCount(T elem, int n)
        {
            if (n < 0)
                n = 0;

            // Adjusts the total by new minus old count; e.g. old 3 and new 1 lowers TotalCount by
            // 2, after a negative n has been clamped to 0.
            _totalCount += n - Count(elem);
            if (n == 0 && _counts.Contains(elem))
                _counts.Remove(elem);

            if (n > 0)
                _counts[elem] = n;
        }

        public void AddBag(IPNMLBagRO<T> bag)
        {
            foreach (var el in bag)
                SetCount(el, Count(el) + bag.Count(el));
        }

        public void Add(T elem)
        {
            SetCount(elem, Count(elem) + 1);
        }

        public void Remove(T elem)
        {
            // Removing an absent element is a no-op, so counts never go below zero.
            if (Count(elem) > 0)
                SetCount(elem, Count(elem) - 1);
        }

        public T Any(IUniform01RandomGenerator gen)
        {
            // Cumulative pick: with counts a = 1 and b = 3 the total is 4; a draw of 0.5 gives
            // limit 2, a brings the sum to 1 (less than 2) and b brings it to 4, so b is returned.
            // The walk follows the table's order, and an empty bag returns null.
            var limit = gen.NextDouble * TotalCount;
            double s = 0;
            foreach (var o in this)
            {
                s += Count(o);
                if (s >= limit)
                    return o;
            }
            return null;
        }

        #region PNMLBagEnumerator

        /// <summary>
        /// Walks the Hashtable entries and exposes only their keys, so each distinct element is
        /// seen once whatever its count.
        /// </summary>
        private class PNMLEnumerator : IPNMLEnumerator<T>
        {
            protected readonly IEnumerator _uEnumerator;

            public PNMLEnumerator(PNMLBag<T> pb)
            {
                _uEnumerator = pb._counts.GetEnumerator();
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

        #endregion

        #region Bag equivalence/comparability

        /// <summary>
        /// An object that is not an IPNMLBagRO&lt;T&gt; is unequal; otherwise the typed overload
        /// decides.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0"), SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        public override bool Equals(object obj)
        {
            return obj is IPNMLBagRO<T> ? Equals(obj as IPNMLBagRO<T>) : false;
        }

        /// <summary>
        /// The first pass checks every element of this bag against bag's count and tallies the
        /// distinct ones. The second pass subtracts one for each element with a positive count in
        /// bag, and fails as soon as bag has more of them. Example: this {a:2} and bag {a:2, b:1}:
        /// the first pass succeeds with total 1, and the second reaches -1 on b and returns false.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "System.BitConverter.GetBytes(System.Boolean)")]
        public bool Equals(IPNMLBagRO<T> bag)
        {
            if (bag == null)
                return false;

            var total = 0;

            // then that the sets are equal
            foreach (var el in this)
            {
                var thisnumel = Count(el);
                var bagnumel = bag.Count(el);

                if (thisnumel != bagnumel)
                    return false;

                if (thisnumel > 0)
                    total++;
            }

            foreach (var el in bag)
                if (bag.Count(el) > 0)
                {
                    total--;
                    if (total < 0)
                        return false;
                }

            return true;
        }

        #endregion
    }
}
