using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    /// <summary>
    /// This make sense when one wants to add something to a net.
    /// </summary>
    public class PNMLTestedOnPrimaryModifier : PNMLOnPrimaryModifier
    {
        /// <summary>
        /// Only Apply is overridden; Applies and the primary selection come from the base class.
        /// </summary>
        public PNMLTestedOnPrimaryModifier(IPNMLModifier m, PNMLProvider<PNMLElement> primarySelector)
          : base(m, primarySelector)
        {
        }

        /// <summary>
        /// Apply the modifier without any prior test condition as the test-multiple method would imply.
        /// </summary>
        /// <remarks>
        /// This is evidently a case of<br />
        /// code-reuse-despite-bad-OO-design...</remarks>
        /// <param name="sel">Given selection.</param>
        public override void Apply(IPNMLSelection sel)
        {
            // The base's per-element or test behaviour is bypassed and the whole selection is
            // passed straight on.
            modifier.Apply(sel);
        }
    }
}
