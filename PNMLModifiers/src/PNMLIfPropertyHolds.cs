using PNML;
using PNML.Collections;

using PNMLProperties;

namespace PNMLModifiers
{
    /// <summary>
    /// Applies the member modifiers only if the given property holds for the selection
    /// </summary>
    public class PNMLIfPropertyHolds : PNMLCompositeModifier
    {
        private readonly IPNMLProperty _property;

        /// <summary>
        /// The given modifiers are chained
        /// </summary>
        /// <param name="members"> the modifiers given</param>
        /// <param name="prop">Property to check</param>
        public PNMLIfPropertyHolds(IPNMLProperty prop, params IPNMLModifier[] members)
            : base(members)
        { _property = prop; }

        /// <summary>
        /// checks whether the property holds and any member is applicable
        /// </summary>
        /// <param name="sel">selection of PNMLObjects</param>
        /// <returns>true if the property holds and at least one member is applicable</returns>
        public override bool Applies(IPNMLSelectionRO sel)
        {
            // The property is checked on the selection as it stood before any member ran.
            if (!_property.Applies(sel))
                return false;

            foreach (IPNMLModifier modifier in Members)
                if (modifier.Applies(sel))
                    return true;

            return false;
        }

        /// <summary>
        /// each modifiers applied if that applies, thus the apply consequently modifies
        /// </summary>
        /// <param name="sel">selection of PNMLObjects</param>
        public override void Apply(IPNMLSelection sel)
        {
            // Each member's Applies is checked again just before it runs, so an earlier member's
            // changes to the selection can enable or skip later ones.
            if (Applies(sel))
              foreach (IPNMLModifier modifier in Members)
                  if (modifier.Applies(sel))
                      modifier.Apply(sel);
        }
    }
}
