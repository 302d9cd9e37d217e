/*
 * Sparse map from any key to an integer, where a key that is not stored reads as a fixed default.
 * The indexer setter keeps that rule by removing a key when it is set to the default, so the
 * backing table holds only non-default values. Domain, Clone, ElementWise and ToString all walk
 * the stored keys and read values back through the indexer.
 */
using System.Text;
using System.Collections;

namespace PNML.Collections {
    public class Map2Integer : IMap2Integer {
        public Map2Integer(int defaultValue) {
            _defaultValue = defaultValue;
        }

        public IMap2Integer Clone {
            get {
                Map2Integer clone = new Map2Integer(DefaultValue);
                foreach (object o in Domain) {
                    if (this[o] != DefaultValue) clone[o] = this[o];
                }
                return clone;
            }
        }

        public int DefaultValue => _defaultValue;

        /// <summary>
        /// Copies the keys into a new list, so a caller may set entries on this map while iterating
        /// the result without touching the table's own key collection.
        /// </summary>
        public IEnumerable Domain {
            get {
                ArrayList domain = new ArrayList();
                foreach (object o in _hash.Keys) {
                    domain.Add(o);
                }
                return domain;
            }
        }

        /// <summary>
        /// The result's default is op applied to both defaults. Keys stored here are combined
        /// first; keys stored only in map are then combined where this map holds its default. E.g.
        /// with op as addition and both defaults 0, this {a:2} and map {a:3,b:1} give {a:5,b:1}.
        /// Any result equal to the new default is dropped by the setter.
        /// </summary>
        public IMap2Integer ElementWise(IntegerOperationDelegate op, IMap2Integer map) {
            Map2Integer result = new Map2Integer(op(_defaultValue, map.DefaultValue));
            foreach (object o in Domain) {
                result[o] = op(this[o], map[o]);
            }
            foreach (object o in map.Domain) {
                if (this[o] == DefaultValue) {
                    result[o] = op(this[o], map[o]);
                }
            }
            return result;
        }

        public int this[object orig] {
            get => _hash.ContainsKey(orig) ? (int) _hash[orig] : _defaultValue;

            set {
                if (value != DefaultValue) {
                    if (_hash.ContainsKey(orig))
                        _hash[orig] = value;
                    else
                        _hash.Add(orig, value);
                }
                else if (_hash.ContainsKey(orig)) _hash.Remove(orig);
            }
        }

        public override string ToString() {
            var sb = new StringBuilder("Map2Integer [");
            var any = false;
            foreach (object o in Domain) {
                sb.Append(o);
                sb.Append(": ");
                sb.Append(this[o].ToString());
                sb.Append(", ");
                any = true;
            }
            if (!any) return sb + "]";
            // Cuts the trailing ", " by dropping the last two characters, e.g. "Map2Integer [a: 1,
            // " becomes "Map2Integer [a: 1]".
            return sb.ToString().Substring(0, sb.ToString().Length - 2) + "]";
        }

        private readonly int _defaultValue;
        private readonly Hashtable _hash = new Hashtable();
    }
}
