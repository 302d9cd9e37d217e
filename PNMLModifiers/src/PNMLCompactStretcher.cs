/*
 * Passes the conditional-or base a PNML1DStretcher(true, true) conditioned on
 * LayoutUtilities.WiderThanHigh, followed by an unconditioned PNML1DStretcher(false, true).
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    public class PNMLCompactStretcher : PNMLConditionalOrModifier
    {
        public PNMLCompactStretcher()
            : base(new IPNMLModifier[]
            { 
                new PNMLSelConditionalModifier(new PNML1DStretcher(true, true), LayoutUtilities.WiderThanHigh),
                new PNML1DStretcher(false, true)
            })
        { }
    }
}
