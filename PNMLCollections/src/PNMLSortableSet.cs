/*
 * Sorting built on the set type. PNMLSortables wraps a PNMLComparator in an IComparer and sorts
 * its own list in place. PNMLSorter copies any enumerable into a fresh PNMLSortables, which drops
 * repeats, sorts it and returns it read-only, leaving the input unchanged.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace PNML.Collections
{
    public class PNMLSortables<T> : PNMLs<T> where T : class
    {
        private readonly PNMLComparer _comparer;

        public PNMLSortables(PNMLComparator<T> crit)
        {
            _comparer = new PNMLComparer(crit);
        }

        public void Sort()
        {
            list.Sort(_comparer);
        }

        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
        private class PNMLComparer : IComparer<T>
        {
            private readonly PNMLComparator<T> _crit;

            public PNMLComparer(PNMLComparator<T> crit)
            {
                _crit = crit;
            }

            public int Compare(T x, T y)
            {
                // A null comparator makes every pair compare equal, so it imposes no order.
                return _crit != null ? _crit(x,y) : 0;
            }
        }
    }

    public class PNMLSorter<T> where T : class
    {
        readonly PNMLComparator<T> _crit;

        public PNMLSorter(PNMLComparator<T> crit)
        {
            _crit = crit;
        }

        public IPNMLsCountableRO<T> Sorted(IPNMLEnumerable<T> elems)
        {
            var res = new PNMLSortables<T>(_crit);
            // Repeats are removed during AddRange, before sorting, because the target is a set.
            res.AddRange(elems);
            res.Sort();

            return res;
        }
    }
}
