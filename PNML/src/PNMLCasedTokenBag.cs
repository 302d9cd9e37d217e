/*
 * Token bag that groups tokens by case in a sorted list, with one sub-bag per case. Tokens without
 * a case are ignored on Add. RemoveIfPresent and RemoveAnyWithCase delete a case's entry once its
 * sub-bag empties, which lets IsEmpty test only the key count. Count, random choice and
 * enumeration walk the sub-bags in key order.
 */
using System.Collections;
using PNMLUtilities;

namespace PNML  {
    public class PNMLCasedTokenBag : IPNMLTokenBag {
        private readonly SortedList _case2bag = new SortedList();

        /// <summary>
        /// A null case yields null without querying the SortedList, whose lookup rejects null keys.
        /// </summary>
        private PNMLUniformlyCasedTokenBag this[PNMLCase tokenCase] {
            get => tokenCase == null ? null : (PNMLUniformlyCasedTokenBag) _case2bag[tokenCase];
        }


        /// <summary>
        /// Creates the sub-bag for a case on first use. The case must be non-null; Add checks this
        /// before calling.
        /// </summary>
        private PNMLUniformlyCasedTokenBag itemToAddTo(PNMLCase tokenCase) {
            if (!_case2bag.ContainsKey(tokenCase))
                _case2bag.Add(tokenCase, new PNMLUniformlyCasedTokenBag());
            return this[tokenCase];
        }

        private void removeEntryIfEmpty(PNMLCase c) {
            PNMLUniformlyCasedTokenBag bag = this[c];
            if (bag == null) return;
            if (bag.IsEmpty) _case2bag.Remove(c);
        }

        /// <summary>
        /// Picks a case weighted by its token count, then delegates to that sub-bag's Any. E.g.
        /// with cases holding 1 and 4 tokens and NextDouble at 0.3, r is 1.5; the running total is
        /// 1 and then 5, so the token comes from the second case.
        /// </summary>
        public PNMLTokenContent Any(IUniform01RandomGenerator gen) {
            if (IsEmpty) return null;
            double r = gen.NextDouble * Count;
            double n = 0.0;
            foreach (PNMLCase c in _case2bag.Keys) {
                n += this[c].Count;
                if (!(n >= r)) continue;
                return this[c].Any(gen);
            }
            return null;
        }

        public IPNMLTokenBag Clone() {
            var ptb = new PNMLCasedTokenBag();
            ptb.AddBag(this);
            return ptb;
        }

        public int Count {
            get {
                var result = 0;
                foreach (PNMLCase c in _case2bag.Keys) result += this[c].Count;
                return result;
            }
        }

        /// <summary>
        /// Relies on the removal paths deleting a case's entry when its sub-bag empties.
        /// </summary>
        public bool IsEmpty => _case2bag.Keys.Count == 0;

        public PNMLTokenContent One() {
            foreach (PNMLCase c in _case2bag.Keys) return this[c].One();
            return null;
        }

        public IPNMLTokenBagRO Cased(PNMLCase tokenCase) {
            IPNMLTokenBagRO result = this[tokenCase];
            return result ?? new PNMLUniformlyCasedTokenBag();
        }

        public PNMLTokenContent SomeTokenWithCase(PNMLCase tokenCase) {
            if (tokenCase == null) return null;
            PNMLUniformlyCasedTokenBag bag = this[tokenCase];
            if (bag == null) return null;
            return bag.One();
        }

        public void Add(PNMLTokenContent token) {
            if (token == null || token.tokenCase == null) return;
            itemToAddTo(token.tokenCase).Add(token);
        }

        public void AddBag(IPNMLTokenBag b) {
            foreach (PNMLTokenContent token in b) Add(token);
        }

        public void Clear() {
            _case2bag.Clear();
        }

        /// <summary>
        /// Every token held here has a case, so clearing the cased tokens clears the whole bag.
        /// </summary>
        public void ClearCased() {
            Clear();
        }

        public PNMLTokenContent RemoveAny(IUniform01RandomGenerator gen) {
            PNMLTokenContent toBeRemoved = Any(gen);
            if (toBeRemoved == null) return toBeRemoved;
            RemoveIfPresent(toBeRemoved);
            return toBeRemoved;
        }

        public PNMLTokenContent RemoveAnyWithCase(PNMLCase tokenCase, IUniform01RandomGenerator gen) {
            PNMLTokenContent result;
            PNMLUniformlyCasedTokenBag bag = this[tokenCase];
            if (bag == null) return null;
            result = bag.RemoveAny(gen);
            removeEntryIfEmpty(tokenCase);
            return result;
        }

        public void RemoveBag(IPNMLTokenBag b) {
            foreach (PNMLTokenContent token in b) RemoveIfPresent(token);
        }

        public bool RemoveIfPresent(PNMLTokenContent token) {
            PNMLUniformlyCasedTokenBag bag = this[token.tokenCase];
            if (bag == null) return false;
            if (!bag.RemoveIfPresent(token)) return false;
            removeEntryIfEmpty(token.tokenCase);
            return true;
        }

        /// <summary>
        /// Takes a token from the first case and removes it through RemoveIfPresent, which also
        /// drops that case's entry if it empties.
        /// </summary>
        public PNMLTokenContent RemoveOne() {
            PNMLTokenContent result = One();
            if (result != null) RemoveIfPresent(One());
            return result;
        }

        public IPNMLTokenEnumerator GetEnumerator() {
            return new PNMLTokenEnumeratorFromCasedBag(this);
        }

        public PNMLTokenContent Merged(IUniform01RandomGenerator gen) {
            return Any(gen);
        }

        /// <summary>
        /// Flattens the sub-bags. MoveNext drains the current sub-bag's enumerator, then moves to
        /// the next sub-bag and skips past empty ones. Current is valid only after a MoveNext that
        /// returned true.
        /// </summary>
        private class PNMLTokenEnumeratorFromCasedBag : IPNMLTokenEnumerator {
            private readonly IEnumerator _bagEnumerator;
            private IPNMLTokenEnumerator _tokenEnumerator;

            public PNMLTokenEnumeratorFromCasedBag(PNMLCasedTokenBag tb) {
                _bagEnumerator = tb._case2bag.Values.GetEnumerator();
            }

            public PNMLTokenContent Current => _tokenEnumerator.Current;

            public bool MoveNext() {
                while (true) {
                    if (_tokenEnumerator != null && _tokenEnumerator.MoveNext()) return true;
                    if (!_bagEnumerator.MoveNext()) return false;
                    _tokenEnumerator =
                        ((IPNMLTokenBag) _bagEnumerator.Current).GetEnumerator();
                }
            }

            /// <summary>
            /// Dropping the inner enumerator makes the next MoveNext start again from the first
            /// sub-bag.
            /// </summary>
            public void Reset() {
                _bagEnumerator.Reset();
                _tokenEnumerator = null;
            }
        }
    }

}
