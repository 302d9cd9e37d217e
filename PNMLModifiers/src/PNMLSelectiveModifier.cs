/*
 * Runs a wrapped modifier on only the elements of a selection that satisfy a criterion, mirroring
 * its changes back into the full selection.
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    public class PNMLSelectiveModifier : PNMLModifier
    {
        private readonly IPNMLModifier modifier;
        private readonly PNMLPredicate<PNMLElement> criterion;

        public PNMLSelectiveModifier(IPNMLModifier m, PNMLPredicate<PNMLElement> crit)
        {
            modifier = m;
            criterion = crit;
        }

        public override bool Applies(IPNMLSelectionRO sel)
        {
            return modifier.Applies(sel.Satisfying(criterion));
        }

        public override void Apply(IPNMLSelection sel)
        {
            if (!Applies(sel)) return;

            // The sub-selection forwards its add, remove and clear events to sel, so the wrapped
            // modifier's changes reach the caller's selection. The handlers are attached after
            // AddRange, so filling it is not echoed.
            PNMLObservableSelection rawSel = new PNMLObservableSelection(sel.Net);

            rawSel.AddRange(sel.Satisfying(criterion));

            rawSel.Adding += sel.Add;
            rawSel.Removing += sel.Remove;
            rawSel.Clearing += sel.RemoveRange;

            modifier.Apply(rawSel);
        }
    }
}
