/*
 * Applies the base transform around the selection's center rather than the origin, working on a
 * clone of Matrix.
 */
using System.Linq;
using PNML;

namespace PNMLModifiers
{
    public class PNMLLinearlyTransformCentered : PNMLLinearlyTransform
    {
        public PNMLLinearlyTransformCentered(System.Drawing.Drawing2D.Matrix t)
            : base(t)
        {
        }

        public override void Apply(IPNMLSelection sel)
        {
            System.Drawing.Drawing2D.Matrix full = Matrix.Clone();

            System.Drawing.Point ctr = sel.Center;

            // Prepend puts the shift to the origin before Matrix and Append puts the shift back
            // after it. For example, with center (10,20) a point has (10,20) subtracted, Matrix
            // applied, then (10,20) added.
            full.Translate(-ctr.X, -ctr.Y, System.Drawing.Drawing2D.MatrixOrder.Prepend);
            full.Translate(ctr.X, ctr.Y, System.Drawing.Drawing2D.MatrixOrder.Append);

            transform(sel, full, true);

            full.Dispose();
        }
    }
}
