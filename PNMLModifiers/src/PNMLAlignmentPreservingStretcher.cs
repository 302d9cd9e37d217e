/*
 * Passes the conditional-or base a PNML1DStretcher(true, false) conditioned on
 * LayoutUtilities.WiderThanHigh, followed by an unconditioned PNML1DStretcher(false, false).
 */
using PNML;
using PNML.Collections;

namespace PNMLModifiers
{
    public class PNMLAlignmentPreservingStretcher : PNMLConditionalOrModifier
    {
        public PNMLAlignmentPreservingStretcher()
            : base(new IPNMLModifier[]
            { 
                new PNMLSelConditionalModifier(new PNML1DStretcher(true, false), LayoutUtilities.WiderThanHigh),
                new PNML1DStretcher(false, false)
            })
        { }
    }
}
