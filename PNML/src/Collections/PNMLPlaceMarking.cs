/*
 * Maps each place to a token bag and creates the bags lazily through the indexer. The bag's type
 * follows the place's case sensitivity: when the flag no longer matches the stored bag's kind, the
 * indexer copies the tokens into a new bag of the other kind. Enumeration runs over places that
 * were ever given a bag, so counts, equality and random choice all go through the indexer and can
 * see empty bags. Clear empties the table but leaves that place list as it is.
 */
using System.Collections;
using PNMLUtilities;

namespace PNML.Collections  {
    public class PNMLPlaceMarking : IPNMLPlaceMarking {
        private readonly Hashtable _placeMarking = new Hashtable();
        private readonly PNMLs<PNMLPlace> _possiblyMarkedPlaces = new PNMLs<PNMLPlace>();

        /// <summary>
        /// Never returns null: a missing or null entry gets a new bag of the matching kind, and the
        /// place is recorded for enumeration. A conversion to a cased bag goes through
        /// PNMLCasedTokenBag.Add, which drops tokens that have no case.
        /// </summary>
        public virtual IPNMLTokenBag this[PNMLPlace place] {
            get {
                IPNMLTokenBag bag;
                if (_placeMarking.Contains(place))
                    bag = (IPNMLTokenBag) _placeMarking[place];
                else
                    bag = null;
                if (bag == null) {
                    if (place.IsCaseSensitive)
                        bag = new PNMLCasedTokenBag();
                    else
                        bag = new PNMLUncasedTokenBag();
                    _placeMarking[place] = bag;
                    _possiblyMarkedPlaces.Add(place);
                }
                else if (bag is PNMLUncasedTokenBag && place.IsCaseSensitive) {
                    var castedBag = new PNMLCasedTokenBag();
                    castedBag.AddBag(bag);
                    _placeMarking[place] = castedBag;
                    bag = castedBag;
                }
                else if (bag is PNMLCasedTokenBag && !place.IsCaseSensitive) {
                    var uncastedBag = new PNMLUncasedTokenBag();
                    uncastedBag.AddBag(bag);
                    _placeMarking[place] = uncastedBag;
                    bag = uncastedBag;
                }
                return bag;
            }
        }

        public bool HasPlaces {
            get {
                // True as soon as any place has been given a bag, even an empty one. IsEmpty is
                // its negation, so it reflects places, not tokens.
                foreach (PNMLPlace _ in this) return true;
                return false;
            }
        }

        public bool HasNoTokens {
            get {
                foreach (PNMLPlace p in this) {
                    if (!this[p].IsEmpty)
                        return false;
                }
                return true;
            }
        }

        public bool HasTokensInMultiplePlaces {
            get {
                var n = 0;
                foreach (PNMLPlace p in this) {
                    if (!this[p].IsEmpty) {
                        n++;
                        if (n > 1)
                            return true;
                    }
                }
                return false;
            }
        }

        public PNMLTokenContent SomeTokenFor(PNMLCase tokenCase) {
            PNMLTokenContent casedToken;
            foreach (PNMLPlace place in this) {
                casedToken = this[place].SomeTokenWithCase(tokenCase);
                if (casedToken != null) return casedToken;
            }
            return null;
        }

        public PNMLTokenContent SomeCasedToken {
            get {
                PNMLTokenContent casedToken;
                foreach (PNMLPlace place in this) {
                    if (place.IsCaseSensitive) {
                        casedToken = this[place].One();
                        if (casedToken != null) return casedToken;
                    }
                }
                return null;
            }
        }

        public void Clear() {
            _placeMarking.Clear();
        }

        public void ClearCased() {
            // Iterates over a copy of the keys because the indexer may replace a bag in the table
            // during the loop.
            foreach (PNMLPlace place in new ArrayList(_placeMarking.Keys)) this[place].ClearCased();
        }

        public void RecursivelyClear() {
            foreach (IPNMLTokenBag bag in _placeMarking.Values) bag.Clear();
            _placeMarking.Clear();
        }

        public void AddBag(IPNMLBagRO<PNMLPlace> bag) {
            // Counts are added per place through SetCount, so for case-sensitive places an
            // increase has no effect.
            foreach (PNMLPlace p in bag) SetCount(p, Count(p) + bag.Count(p));
        }

        public int TotalCount {
            get {
                var n = 0;
                foreach (PNMLPlace place in this) n += Count(place);
                return n;
            }
        }

        public int Count(PNMLPlace place) {
            return this[place].Count;
        }

        /// <summary>
        /// Raising the count only adds new uncased tokens, and only for case-insensitive places;
        /// for a case-sensitive place an increase does nothing. Lowering removes tokens one at a
        /// time with RemoveOne. Each Count call goes through the indexer and may create a bag.
        /// </summary>
        public void SetCount(PNMLPlace place, int n) {
            if (n > Count(place)) {
                if (!place.IsCaseSensitive) {
                    while (n > Count(place))
                        this[place].Add(new PNMLTokenContent());
                    return;
                }
            }
            else if (n < Count(place)) {
                while (n < Count(place))
                    this[place].RemoveOne();
            }
        }

        public bool IsEmpty => !HasPlaces;

        /// <summary>
        /// Roulette choice weighted by token count: r is gen.Next times the total, and the first
        /// place whose running count reaches r is returned. E.g. with counts 2 and 3 and gen.Next
        /// at 0.5, r is 2.5; the first running count is 2, the second is 5, so the second place is
        /// returned. With no tokens r is 0, so the first place is returned; with no places the
        /// result is null.
        /// </summary>
        public PNMLPlace Any(IUniform01RandomGenerator gen) {
            var r = gen.Next * TotalCount;
            double n = 0;
            foreach (PNMLPlace place in this) {
                n += Count(place);
                if (n >= r) return place;
            }
            return null;
        }

        /// <summary>
        /// Copies tokens into the places of doc that have the same Id; a place whose Id does not
        /// resolve to a place in doc is skipped.
        /// </summary>
        public IPNMLPlaceMarking CloneTo(PNMLDocument doc) {
            IPNMLPlaceMarking inclone = new PNMLPlaceMarking();
            PNMLElement elem;
            foreach (PNMLPlace place in this) {
                elem = doc.NetElementByID(place.Id);
                if (elem != null && elem is PNMLPlace)
                    inclone[(PNMLPlace) elem].AddBag(this[place]);
            }
            return inclone;
        }

        /// <summary>
        /// Returns the first token found that has a case. Otherwise it returns the uncased token
        /// seen last among the places' One() results, or null.
        /// </summary>
        public PNMLTokenContent Merged {
            get {
                PNMLTokenContent uncasedToken = null;
                PNMLTokenContent casedToken;
                foreach (PNMLPlace place in this) {
                    casedToken = this[place].One();
                    if (casedToken != null) {
                        if (casedToken.tokenCase != null) return casedToken;
                        uncasedToken = casedToken;
                    }
                }
                return uncasedToken;
            }
        }

        public IPNMLEnumerator<PNMLPlace> GetEnumerator() => _possiblyMarkedPlaces.GetEnumerator();

        public bool Equals(IPNMLBagRO<PNMLPlace> bag) => shallowlyEquals(bag);

        public bool shallowlyEquals(IPNMLBagRO<PNMLPlace> bag) => Equals((object) bag);

        /// <summary>
        /// First checks that the per-place counts match for this marking's places, counting the
        /// places that have tokens. Then it subtracts one for each place with tokens in the other
        /// bag and fails once the other bag has more such places. E.g. this {p:1} against
        /// {p:1,q:2}: n becomes 1, p brings it to 0, q to -1, so the result is false.
        /// </summary>
        public override bool Equals(object obj) {
            if (!(obj is IPNMLBagRO<PNMLPlace>)) return false;
            var oBag = (IPNMLBagRO<PNMLPlace>)obj;
            var n = 0;
            int thisCount;
            foreach (PNMLPlace p in this) {
                thisCount = Count(p);
                if (thisCount != oBag.Count(p)) return false;
                if (thisCount > 0) n++;
            }
            foreach (PNMLPlace p in oBag) {
                if (oBag.Count(p) > 0)
                    n--;
                if (n < 0) return false;
            }
            return true;
        }
    }
}
