/*
 * Runs a wrapped modifier only on the primary element instead of on the whole selection. Applies
 * ignores the passed selection and asks the wrapped modifier about a fresh selection that holds
 * only the primary element. It is false when there is no primary element.
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    public class PNMLOnPrimaryModifier : PNMLModifierWithPrimarySelector
    {
        private readonly IPNMLModifier _modifier;

        protected IPNMLModifier modifier { get { return _modifier; } }

        public PNMLOnPrimaryModifier(IPNMLModifier m, PNMLProvider<PNMLElement> primarySelector)
            : base(primarySelector)
        {
            _modifier = m;
        }

        public PNMLOnPrimaryModifier(PNMLElementModifier em, PNMLProvider<PNMLElement> primarySelector)
            : this(new PNMLEachElementModifier(em), primarySelector) { }

        protected IPNMLSelection primarySelection
        {
            get
            {
                var primary = Primary();
                if (primary != null) return new PNMLSelection(primary);
                return null;
            }
        }

        public override bool Applies(IPNMLSelectionRO sel)
        {
            var p = primarySelection;
            if (p == null) return false;
            return modifier.Applies(p);
        }

        public override void Apply(IPNMLSelection sel)
        {
            // The primary element leaves the selection while it is modified and is added back
            // afterwards. RemoveDeleted then drops anything the wrapped modifier deleted.
            if (!Applies(sel)) return;

            var primary = primarySelection;
            sel.RemoveRange(primary);
            modifier.Apply(primary);
            sel.AddRange(primary);
            sel.RemoveDeleted();
        }
    }
}
