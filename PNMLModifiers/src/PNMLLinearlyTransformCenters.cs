using System.Drawing.Drawing2D;

using PNML;

namespace PNMLModifiers
{
    // warning: be carefull to throw away
    //  the result of this modifier because while it is applyying
    //  it will change it.
    public class PNMLLinearlyTransformCenters : PNMLLinearlyTransform {
        public PNMLLinearlyTransformCenters(Matrix/*!*/ t) : base(t) {
            // base is fine, no need to rewrite constructor code
        }

        /// <summary>
        /// Transforms node centres only, leaving sizes untouched; the selection is changed while
        /// this runs.
        /// </summary>
        public override void Apply(IPNMLSelection sel) {
            if (!Applies(sel)) { return; }

            // "share" base() to apply the transform on centers
            transform(sel, Matrix, false);
        }
    }
}
