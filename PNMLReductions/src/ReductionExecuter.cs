/*
 * Runs a list of reductions repeatedly and pushes each returned name mapping onto a stack. Expand
 * then undoes them in reverse order, replacing each reduced Id with its recorded list. Execute
 * runs on a clone of the given selection and returns that clone. Each round of Apply runs only the
 * first applicable reduction in array order. Expand pops the stack as it goes, so the mappings
 * from one run can be expanded only once.
 */
using System.Collections.Specialized;
using PNML;
using PNMLModifiers;
using PNMLUtilities;

namespace PNMLReductions
{
    public class ReductionExecuter
    {
        private readonly IPNMLReduction[] _reductions;
        private readonly StringToStringCollectionStack _reductionstack = new StringToStringCollectionStack();

        public ReductionExecuter(IPNMLReduction[] reductions)
        {
            _reductions = reductions;
        }

        public IPNMLSelection Execute(IPNMLSelectionRO sel)
        {
            IPNMLSelection clone = sel.Clone();
            Apply(clone);
            return clone;
        }

        public void Apply(IPNMLSelection sel)
        {
            // Loops while any reduction applies; the inner loop then runs the first one that does.
            while(applies(sel))
            {
                foreach(IPNMLReduction red in _reductions)
                {
                    if(red.Applies(sel))
                    {
                        // One entry is pushed per round, so the stack depth equals the number of
                        // reductions performed.
                        _reductionstack.Push(red.Reduce(sel));
                        break;
                    }
                }
            }
        }

        public StringCollection Expand(StringCollection collection)
        {
            if (_reductionstack.IsEmpty)
                return collection;

            var expanded = new StringCollection();
            // Each call pops the most recent mapping. Example: ["p"] with the top mapping
            // {p:[p,t]} becomes ["p","t"], and that list is then expanded by the next mapping
            // down.
            var reduction = _reductionstack.Pop();

            foreach(string elem in collection)
            {
                if (reduction.Contains(elem))
                {
                    foreach (string s in reduction[elem])
                    {
                        expanded.Add(s);
                    }
                    continue;
                }
                // An Id with no entry passes through unchanged; a mapped Id is replaced in place
                // by its list, so the order is kept.
                expanded.Add(elem);
            }

            return Expand(expanded);
        }

        protected bool applies(IPNMLSelectionRO sel)
        {
            foreach (IPNMLReduction red in _reductions)
            {
                if (red.Applies(sel))
                {
                    return true;
                }
            }
            return false;
        }
    }
}
