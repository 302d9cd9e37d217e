/*
 * Limits GenFusionOfParallelPlaces to the places accepted by isOneToOne by wrapping it in a
 * PNMLSelectiveModifier with isOneToOnePlace as the filter. Applies, Apply and Reduce all delegate
 * to that wrapped modifier. A place qualifies when every connected arc, references included, is a
 * directed channel type, and it has exactly one producing arc and one consuming arc, each moving
 * at most one token. Reduce returns an empty collection, so no expansion entries are recorded.
 */
using PNML;
using PNML.Collections;

using PNMLModifiers;
using PNMLReductions.Berthelot;
using PNMLUtilities;

namespace PNMLReductions.Murata
{
    public class FusionOfParallelPlaces : PNMLReduction
    {
        /// <summary>
        /// Built once in the constructor and reused by every call.
        /// </summary>
        private readonly IPNMLModifier onOneToOnePlaces;

        public FusionOfParallelPlaces()
        {
            this.onOneToOnePlaces = new PNMLSelectiveModifier(new GenFusionOfParallelPlaces(), isOneToOnePlace);
        }

        private static bool isOneToOne(PNMLPlace place)
        {
            PNMLTransition postsetTransitionNode = null;
            PNMLTransition presetTransitionNode = null;
            foreach (PNMLTransPlaceArc connectingArc in place.ConnectingArcsInclRefs)
            {
                // Any arc that is not a directed channel disqualifies the place.
                if (!PNMLTransPlaceArc.IsDirectedChannelType(connectingArc.FullType))
                {
                    return false;
                }
                
                // An arc that produces two or more tokens disqualifies the place.
                if (connectingArc.NrTokensProduced > 1)
                {
                    return false;
                }

                if (connectingArc.NrTokensProduced > 0)
                {
                    // A second producing arc means more than one producer, so the place is
                    // rejected.
                    if (postsetTransitionNode != null)
                    {
                        return false;
                    }

                    postsetTransitionNode = connectingArc.transNode;
                }

                if (connectingArc.NrTokensConsumed > 1)
                {
                    return false;
                }

                if (connectingArc.NrTokensConsumed > 0)
                {
                    if (presetTransitionNode != null)
                    {
                        return false;
                    }

                    // One arc that both produces and consumes a token sets both variables to the
                    // same transition, so a pure self-loop place passes.
                    presetTransitionNode = connectingArc.transNode;
                }
            }

            // Both ends are required: a place with only producers or only consumers returns false.
            return postsetTransitionNode != null && presetTransitionNode != null;
        }

        private static bool isOneToOnePlace(PNMLElement elem)
        {
            return elem is PNMLPlace && isOneToOne((PNMLPlace) elem);
        }

        public override bool Applies(IPNMLSelectionRO sel)
        {
            return this.onOneToOnePlaces.Applies(sel);
        }

        /// <summary>
        /// Runs the wrapped modifier directly instead of going through Reduce; both paths apply it
        /// exactly once.
        /// </summary>
        public override void Apply(IPNMLSelection sel)
        {
            this.onOneToOnePlaces.Apply(sel);
        }
        
        public override StringToStringCollection Reduce(IPNMLSelection sel)
        {
            this.onOneToOnePlaces.Apply(sel);
            return new StringToStringCollection();
        }
    }
}
