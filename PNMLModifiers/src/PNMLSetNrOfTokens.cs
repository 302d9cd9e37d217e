/*
 * Adds or removes a fixed number of tokens on a place, or on the place a reference place points
 * to. A positive count adds new tokens, a negative count removes tokens one at a time through
 * RemoveAny, and zero never applies.
 */
using PNML;

namespace PNMLModifiers
{
    public class PNMLSetNrOfTokens : PNMLElementModifier 
    {
        private readonly int _nrTokensToAdd;

        public PNMLSetNrOfTokens(int nrTokensToAdd)
        {
            _nrTokensToAdd = nrTokensToAdd;
        }

        public override bool Applies(PNMLElement elem)
        {
            if (elem is PNMLRefOrPlace == false) return false;
             
            var p = ((PNMLRefOrPlace) elem).MyPlace;
            if (!p.CanHaveTokens) return false;
            // Case-sensitive places can lose tokens here but cannot receive them.
            if (p.IsCaseSensitive && _nrTokensToAdd > 0) return false;
            if (_nrTokensToAdd == 0) return false;
            // The marking may not go below zero: a count of 2 with -3 gives -1 and is refused.
            return p.Marking.Count + _nrTokensToAdd >= 0;
        }

        public override void Apply(PNMLElement elem)
        {
            if (!Applies(elem)) return;

            var p = ((PNMLRefOrPlace)elem).MyPlace;
            if (_nrTokensToAdd > 0)
            {
                for (int i = 1; i <= _nrTokensToAdd; i++)
                     p.Marking.Add(new PNMLTokenContent());
            }
            else
            {
                for (int i = 1; i <= -_nrTokensToAdd; i++)
                     p.Marking.RemoveAny(rndGen);
            }
        }
    }
}
