/*
 * A weighted set that stores members of weight exactly 1 in a plain PNMLs and all other weights in
 * a PNMLWeightedSet, keeping each member in at most one of the two. Weight, TotalWeight and Any
 * combine both parts, and enumeration lists the weight-1 members first.
 */
using PNMLUtilities;

namespace PNML.Collections
{
    public sealed class PNMLRarelyWeightedSet<T> : IPNMLWeightedSet<T>
        where T : class
    {
        private readonly PNMLWeightedSet<T> _weighted = new PNMLWeightedSet<T>();
        private readonly PNMLs<T> _unweighted = new PNMLs<T>();

        #region IPNMLEnumerable<T> Members

        public IPNMLEnumerator<T> GetEnumerator()
        {
            return _unweighted.AndThen(_weighted).GetEnumerator();
        }

        #endregion

        #region IPNMLWeightedSetWO<T> Members

        public void AddWeightedSet(IPNMLWeightedSetRO<T> ws)
        {
            // Members are copied first so the loop reads a fixed list even if ws is this set.
            // Weights add, so a weight-1 member added to another weight-1 member ends at 2 and
            // moves to the weighted part.
            var members = new PNMLSequence<T>();
            members.AddRange(ws);
            foreach (var o in members)
                SetWeight(o, Weight(o) + ws.Weight(o));
        }

        public void Clear()
        {
            _weighted.Clear();
            _unweighted.Clear();
        }

        public void SetWeight(T elem, double w)
        {
            // Exact weight 1 moves the member to the plain set; setting 0 on the weighted part
            // removes any old entry there. Any other weight takes the member out of the plain set,
            // and a weight of 0 or less leaves it in neither part.
            if (w == 1.0)
            {
                _unweighted.Add(elem);
                _weighted.SetWeight(elem, 0.0);
            }
            else
            {
                _unweighted.Remove(elem);
                _weighted.SetWeight(elem, w);
            }
        }
        #endregion

        #region IPNMLWeightedSetRO<T> Members

        public T Any(IUniform01RandomGenerator gen)
        {
            // First picks a part in proportion to its weight, then draws again inside it. Example:
            // 3 plain members and a weighted total of 1.5 give 4.5; a draw of 0.5 yields 2.25,
            // which is below 3, so a plain member is chosen uniformly.
            return gen.NextDouble * TotalWeight < _unweighted.Count
                ? _unweighted.Any(gen)
                : _weighted.Any(gen);
        }

        public bool IsEmpty
        {
            get { return _unweighted.IsEmpty && _weighted.IsEmpty; }
        }

        public double TotalWeight
        {
            get { return _unweighted.Count + _weighted.TotalWeight; }
        }

        public double Weight(T elem)
        {
            // The weighted part returns 0 for members it lacks, so 0 there means the member is
            // either absent or stored in the plain set.
            var tentativeWeight = _weighted.Weight(elem);
            if (tentativeWeight == 0.0 && _unweighted.Contains(elem))
                return 1.0;

            return tentativeWeight;
        }
        #endregion
    }
}
