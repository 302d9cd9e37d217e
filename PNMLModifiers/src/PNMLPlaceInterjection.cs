/*
 * Splits one randomly chosen plain transition among the selected ones, meaning one that is not an
 * emitter, collector or xor. The transition is copied as a splitter. Its output flows are rerouted
 * to start at the splitter. The original is then connected to the splitter with type inflow, and
 * new elements join the selection.
 */
using System.Collections.Generic;
using System.Linq;
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    public class PNMLPlaceInterjection : PNMLModifier
    {
        /// <summary>
        /// Uses the same emitter, collector and xor test as Applies, so Apply only picks
        /// transitions that made Applies true.
        /// </summary>
        private static IPNMLsRO<PNMLTransition> allAnds(IPNMLSelection sel)
        {
            PNMLs<PNMLTransition> andCandidates = new PNMLs<PNMLTransition>();

            foreach (PNMLTransition trn in sel.Transitions)
                if (!trn.IsEmitter && !trn.IsCollector && !trn.IsXor)
                    andCandidates.Add(trn);

            return andCandidates;
        }

        public override bool Applies(IPNMLSelectionRO sel)
        {
            foreach (PNMLTransition trn in sel.Transitions)
                if (!trn.IsEmitter && !trn.IsCollector && !trn.IsXor)
                    return true;

            return false;
        }

        public override void Apply(IPNMLSelection sel)
        {
            // A null pick ends Apply without any change.
            PNMLTransition andToInterject = allAnds(sel).Any(rndGen);

            if (andToInterject == null) return;

            PNMLs<PNMLElement> nodes = new PNMLs<PNMLElement>();
            nodes.Add(andToInterject);

            // Copies only this transition into its container and finds the copy through the
            // returned mapping.
            PNMLTransition splitter = (PNMLTransition)andToInterject.Container.CopyFrom(nodes).Of(andToInterject);

            sel.Add(splitter);

            PNMLs<PNMLTransPlaceArc> movedOutflows = new PNMLs<PNMLTransPlaceArc>();

            foreach (PNMLTransPlaceArc oflow in andToInterject.OutputArcs)
            {
                IPNMLSelection conns = PNMLConnectHereWithType.Connect(oflow.placeNode, splitter, "outflow");

                PNMLTransPlaceArc connArc = conns.Arcs.One;

                sel.Add(connArc);

                connArc.SetNrTokensProduced(oflow.NrTokensProduced);

                // An arc that also consumes tokens, for example consumed 1 and produced 2, is kept
                // with produced set to 0. A purely producing arc is deleted once the loop over
                // OutputArcs has finished.
                if (oflow.NrTokensConsumed == 0)
                    movedOutflows.Add(oflow);
                else
                    oflow.SetNrTokensProduced(0);
            }

            foreach (PNMLTransPlaceArc moved in movedOutflows)
                moved.Delete();

            sel.AddRange(PNMLConnectHereWithType.Connect(andToInterject, splitter, "inflow"));
        }
    }
}
