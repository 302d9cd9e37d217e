/*
 * Turns places into stores or out of them; for a reference place it changes the place it points
 * to.
 */
using PNML;

namespace PNMLModifiers
{
    public class PNMLSetStoreness : PNMLElementModifier 
    {
        private readonly bool _mustBeStore;

        public PNMLSetStoreness(bool mustBeStore) 
        {
            _mustBeStore = mustBeStore;
        }

        public override bool Applies(PNMLElement elem)
        {
            // The XOR makes this true only when the current store flag differs from the target
            // value.
            return elem is PNMLRefOrPlace && ((PNMLRefOrPlace)elem).MyPlace.IsStore ^ _mustBeStore;
        }

        public override void Apply(PNMLElement elem)
        {
            if (!Applies(elem)) return;
            
            ((PNMLRefOrPlace)elem).MyPlace.IsStore = _mustBeStore;            
        }
    }
}
