/*
 * An ordered collection backed by a List<T> that keeps insertion order and allows repeats; PNMLs,
 * the stacks and the sortable sets build on it through the virtual Add and the protected list.
 * Bulk operations go element by element through Add, Remove and Contains, so an override of Add
 * also governs AddRange. Membership and removal use the list's default equality, and Remove drops
 * only the first matching element.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using PNMLUtilities;

namespace PNML.Collections
{
    public class PNMLSequence<T> : PNMLEnumerable<T>, IPNMLsCountable<T>, IPNMLsCountableRO<T>, IPNMLs<T>, IPNMLsWO<T> where T : class
    {
        private readonly List<T> m_list = new List<T>();

        #region IPNMLCollectionRW<T,IPNMLEnumerator> Members

        public virtual void Add(T item)
        {
            m_list.Add(item);
        }

        public virtual void Remove(T item)
        {
            m_list.Remove(item);
        }

        protected internal List<T> list
        {
            get { return m_list; }
        }

        protected internal void RemoveAt(int i)
        {
            list.RemoveAt(i);
        }

        #region IPNMLCollectionRO<T,IPNMLEnumerator> Members

        public T One
        {
            get
            {
                // Returns the first member in list order, or null when the sequence is empty.
                foreach (var el in this)
                    return el;

                return null;
            }
        }

        public T Any(IUniform01RandomGenerator gen)
        {
            var m_count = list.Count;
            switch (m_count)
            {
                case 0:
                    return null;
                case 1:
                    return list[0];
                default:
                    // Scales the draw to an index; with a draw in [0, 1) the index stays below the
                    // count, e.g. 0.75 with 4 members gives index 3.
                    var i = Convert.ToInt32(Math.Floor(gen.NextDouble * m_count));
                    return list[i];
            }
        }

        public bool Contains(T item)
        {
            return m_list.Contains(item);
        }

        public bool IsEmpty
        {
            get { return m_list.Count == 0; }
        }

        public bool IsSingleton
        {
            get { return m_list.Count == 1; }
        }

        public int Count
        {
            get { return list.Count; }
        }

        #region Bulk operations

        public void AddRange(IPNMLEnumerable<T> items)
        {
            foreach (var el in items)
                Add(el);
        }

        public void RemoveRange(IPNMLEnumerable<T> items)
        {
            foreach (var el in items)
                Remove(el);
        }

        /// <summary>
        /// An empty items argument counts as included, so the result is true.
        /// </summary>
        public bool Includes(IPNMLEnumerable<T> items)
        {
            foreach (var el in items)
                if (!Contains(el))
                    return false;

            return true;
        }

        /// <summary>
        /// Mutual inclusion ignores order and repeats: [a, b, a] matches {b, a}. Items that are not
        /// IPNMLsRO are walked again to fill a PNMLs, so the reverse test can use Contains.
        /// </summary>
        public bool HasSameElementsAs(IPNMLEnumerable<T> items)
        {
            if (!Includes(items))
                return false;

            if (items is IPNMLsRO<T>)
                return (items as IPNMLsRO<T>).Includes(this);

            var tmp = new PNMLs<T>();
            tmp.AddRange(items);
            return tmp.Includes(this);
        }

        public PNMLs<T> Clone()
        {
            // The copy is a PNMLs, so repeated members appear once in it, and it shares no storage
            // with this sequence.
            var copy = new PNMLs<T>();
            copy.AddRange(this);
            return copy;
        }

        public virtual void Clear()
        {
            list.Clear();
        }

        #endregion

        #endregion

        #endregion

        #region IPNMLEnumerable<T,IPNMLEnumerable> Members

        public override IPNMLEnumerator<T> GetEnumerator()
        {
            // Each call makes a new enumerator over the list, so separate loops do not share a
            // position, unlike the views from Only or AndThen.
            return new PNMLEnumeratorFromElements(this);
        }

        #endregion

        #region Private implementation of this Collection type

        private class PNMLEnumeratorFromElements : IPNMLEnumerator<T>
        {
            private readonly System.Collections.IEnumerator uEnumerator;

            public PNMLEnumeratorFromElements(PNMLSequence<T> nodes)
            {
                uEnumerator = nodes.list.GetEnumerator();
            }

            public virtual bool MoveNext()
            {
                return uEnumerator.MoveNext();
            }

            public void Reset()
            {
                uEnumerator.Reset();
            }

            public T Current
            {
                get { return (T)uEnumerator.Current; }
            }
        }
        #endregion
    }
}
