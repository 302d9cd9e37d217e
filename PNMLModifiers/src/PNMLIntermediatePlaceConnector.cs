using PNML;
using PNML.Collections;

using PNMLModifiers.Collections;

namespace PNMLModifiers
{
    /// <summary>
    /// Intermediate places are ones both having input and output arcs.
    /// We want to connect all of such places in the given net (perhaps in a selection of it).
    /// </summary>
    public class PNMLIntermediatePlaceConnector : PNMLModifier
    {
        // A private method to use in other methods.
        private static IPNMLsRO<PNMLPlace> intermediates(IPNMLSelectionRO sel)
        {
          PNMLs<PNMLPlace> ret = new PNMLs<PNMLPlace>();
          // Stores are excluded, so only ordinary places having both input and output arcs count.
          foreach (PNMLPlace node in sel.Places) 
            if (   (!node.IsStore)
                    && (!node.InputArcs.IsEmpty)
                    && (!node.OutputArcs.IsEmpty)
               )
            {
              ret.Add(node);
            }
          return ret;
        }

        /// <summary>
        /// If there is any intermediate place, it can be connected to another also being intermediate.
        /// </summary>
        /// <param name="sel">Just a net most probably.</param>
        /// <returns>True, if there is any intermediate place, otherwise false.</returns>
        public override bool Applies(IPNMLSelectionRO sel)
        {
            return ! intermediates(sel).IsEmpty;
        }

        public override void Apply(IPNMLSelection sel)
        {
          // We need to pick two random intermediate nodes.
          PNMLPlace source = intermediates(sel).Any(rndGen);
          // The two picks are independent, so source and target can be the same place, which gives
          // a self-connection.
          PNMLPlace target = intermediates(sel).Any(rndGen);
          sel.Add(source);
          sel.Add(target);
          // The first arc of the connection result is selected.
          PNMLTransPlaceArc arc = PNMLConnectHereWithType.Connect(source, target, "inflow").Arcs.One;
          sel.Add(arc);
        }
    }
}
