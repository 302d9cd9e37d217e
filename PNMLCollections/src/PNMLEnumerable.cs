/*
 * Base class for the enumerable collections, adding lazy filter, map and concatenation views over
 * GetEnumerator. Each view wraps a single enumerator, taken when Only, WithAll or AndThen is
 * called. PNMLEnumerableFromEnumerator returns that same object from every GetEnumerator call, so
 * a view is read in one pass and must be Reset before another. Nothing is copied: elements are
 * pulled from the source, and the predicate or transformer runs, only as the view is walked.
 */
using System.Diagnostics.CodeAnalysis;
using PNMLUtilities;

namespace PNML.Collections
{
    /// <summary>
    /// Implementation of an enumerable collection with PNML-specific methods.
    /// This is kind of an inverted enumerator.
    /// </summary>
    public abstract class PNMLEnumerable<T> : IPNMLEnumerable<T> where T : class
    {
        #region IPNMLEnumerable<T> Members

        public abstract IPNMLEnumerator<T> GetEnumerator();

        /// <summary>
        /// Example: over [a, b, c] with a predicate true for a and c, the view yields a and then c.
        /// </summary>
        public PNMLEnumerable<T> Only(PNMLPredicate<T> crit)
        {
            return new PNMLEnumerableFromEnumerator(new PNMLSelector(GetEnumerator(), crit));
        }

        public PNMLEnumerable<T> WithAll(PNMLTransformer<T> modified)
        {
            return new PNMLEnumerableFromEnumerator(new PNMLMapper(GetEnumerator(), modified));
        }

        public PNMLEnumerable<T> AndThen(IPNMLEnumerable<T> another)
        {
            // Both enumerators are created now; the second source is walked only after the first
            // ends.
            return new PNMLEnumerableFromEnumerator(new PNMLTwoEnumerators(GetEnumerator(), another.GetEnumerator()));
        }

        #endregion

        #region Private implementation of this Collection type

        private class PNMLEnumerableFromEnumerator : PNMLEnumerable<T>
        {
            private readonly IPNMLEnumerator<T> _enumerator;

            public PNMLEnumerableFromEnumerator(IPNMLEnumerator<T> enumerator)
            {
                _enumerator = enumerator;
            }

            public override IPNMLEnumerator<T> GetEnumerator()
            {
                return _enumerator;
            }
        }

        private class PNMLSelector : IPNMLEnumerator<T>
        {
            private readonly IPNMLEnumerator<T> _enumerator;
            private readonly PNMLPredicate<T> _crit;

            public PNMLSelector(IPNMLEnumerator<T> enumerator, PNMLPredicate<T> crit)
            {
                _enumerator = enumerator;
                _crit = crit;
            }

            public T Current
            {
                get { return _enumerator.Current; }
            }

            public bool MoveNext()
            {
                // Advances the source until the predicate accepts its Current; when the source
                // runs out, the selector ends too.
                while (_enumerator.MoveNext())
                    if (_crit(Current))
                        return true;

                return false;
            }

            public void Reset()
            {
                _enumerator.Reset();
            }
        }

        private class PNMLMapper : IPNMLEnumerator<T>
        {
            private readonly IPNMLEnumerator<T> _enumerator;
            private readonly PNMLTransformer<T> _modified;

            public PNMLMapper(IPNMLEnumerator<T> enumerator, PNMLTransformer<T> modified)
            {
                _enumerator = enumerator;
                _modified = modified;
            }

            public T Current
            {
                // The transformer runs on every read of Current, so reading it twice calls it
                // twice.
                get { return _modified(_enumerator.Current); }
            }

            public bool MoveNext()
            {
                return _enumerator.MoveNext();
            }

            public void Reset()
            {
                _enumerator.Reset();
            }
        }

        private class PNMLTwoEnumerators : IPNMLEnumerator<T>
        {
            private readonly IPNMLEnumerator<T> _first, _second;
            private IPNMLEnumerator<T> _current;

            public PNMLTwoEnumerators(IPNMLEnumerator<T> first, IPNMLEnumerator<T> second)
            {
                _first = first;
                _second = second;
                _current = _first;
            }

            public T Current
            {
                get { return _current.Current; }
            }

            /// <summary>
            /// Moves on within the current source. When the first runs out, it switches once to the
            /// second and tries to advance that, so an empty first source still lets the second's
            /// elements through. Once the second is exhausted, the result is false.
            /// </summary>
            public bool MoveNext()
            {
                if (_current.MoveNext())
                    return true;

                if (_current == _first)
                {
                    _current = _second;
                    return _current.MoveNext();
                }

                return false;
            }

            public void Reset()
            {
                _first.Reset();
                _second.Reset();

                // Both sources are reset and reading restarts at the first, as the constructor set
                // it up.
                _current = _first;
            }
        }
        #endregion
    }
}
