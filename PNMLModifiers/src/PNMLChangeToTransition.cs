/*
 * Replaces each selected page with a single transition that stands in for the page's net. The
 * transition takes the page's position, size, container, name and description. It sums the timing
 * and cost figures of every transition returned by the net's AllTransitions and gathers their
 * roles. Each arc joining the page to a place is rebuilt on the transition, the rebuilt arcs go
 * through PNMLMergeArcs, and the page is then deleted. Apply swaps each page and its connecting
 * arcs in the selection for the new transition.
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    public class PNMLChangeToTransition : PNMLModifier
    {
        private static readonly IPNMLModifier arcMerger = new PNMLMergeArcs();

        public override bool Applies(IPNMLSelectionRO sel)
        {
            return !sel.Pages.IsEmpty;
        }

        private static PNMLTransition convertedToTransition(PNMLPage page)
        {
            var trans = new PNMLTransition(false, page.Center, page.Dimension, page.Container);
            trans.Name = page.Name;
            trans.Description = page.Description;
            // Figures are summed, not averaged: inner transitions with means 3 and 5 give the new
            // transition a mean of 8.
            double meanT = 0;
            double devT = 0;
            double fixedCost = 0;
            double varCost = 0;
            foreach (var tr in page.net.AllTransitions())
            {
                meanT += tr.ProcessingTimeMean;
                devT += tr.ProcessingTimeDeviation;
                fixedCost += tr.ProcessingCostFixed;
                varCost += tr.ProcessingCostPerTimeUnit;
                foreach (var role in tr.PossibleRoles) trans.AddRole(role);
            }
            trans.ProcessingTimeMean = meanT;
            trans.ProcessingTimeDeviation = devT;
            trans.ProcessingCostFixed = fixedCost;
            trans.ProcessingCostPerTimeUnit = varCost;

            var deleted = new PNMLSelection(page.Container);
            // The rebuilt arcs are collected here and handed to the shared merger, so parallel
            // arcs to the same place can be combined.
            foreach (var a in page.ConnectingPageArcs)
            {
                // Only page-place arcs are rebuilt; any other kind of connecting arc gets no
                // counterpart on the transition.
                if (a is PNMLPagePlaceArc)
                {
                    var plArc = (PNMLPagePlaceArc)a;
                    var newArc = new PNMLTransPlaceArc(plArc.FullType, trans, plArc.placeNode);
                    newArc.Name = plArc.Name;
                    newArc.Description = plArc.Description;
                    newArc.SupportPoints.Clear();
                    newArc.SupportPoints.AddRange(plArc.SupportPoints);
                    newArc.SetNrTokensConsumed(plArc.NrTokensConsumed);
                    newArc.SetNrTokensProduced(plArc.NrTokensProduced);
                    deleted.Add(newArc);
                }
            }

            arcMerger.Apply(deleted);

            // The page is deleted last because the loop above still reads its connecting arcs.
            page.Delete();
            return trans;
        }

        public override void Apply(IPNMLSelection sel)
        {
            // Iterates over a clone because the loop body removes pages from the selection it
            // walks.
            foreach (var page in sel.Pages.Clone())
            {
                // The page and its arcs leave the selection before the page is deleted, so the
                // selection ends up holding only the new transition.
                sel.Remove(page);
                foreach (var arc in page.ConnectingArcsWithVirtual) sel.Remove(arc);
                sel.Add(convertedToTransition(page));
            }
        }
    }
}
