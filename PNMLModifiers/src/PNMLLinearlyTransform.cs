/*
 * Moves and resizes the positioned elements of a selection with a 2D drawing matrix; shared flip
 * and rotate matrices are offered as static members, and any matrix can be passed to the
 * constructor. Apply gathers node corners or centres and arc support points into one array and
 * transforms them in a single call. It then walks the selection again in the same order to write
 * the points back, so both passes must visit elements identically.
 */
using System.Diagnostics.CodeAnalysis;
using PNML;
using PNML.Collections;
using DR = System.Drawing.Drawing2D;

namespace PNMLModifiers
{
    /// <summary>
    /// arbitrary matrix A with (1,1,0),(0,0,1) as eigen-vectors
    /// that is must have a zero as last element in the first two rows.
    /// </summary>
    public class PNMLLinearlyTransform : PNMLModifier
    {
        /// <summary>
        /// Maps the unit square's corners (0,0), (1,0), (0,1) to (1,0), (0,0), (1,1), giving x' = 1
        /// - x and y' = y; for example (3,2) becomes (-2,2).
        /// </summary>
        private static readonly DR.Matrix
            HorizontalFlip_t
                = new DR.Matrix
                    (new System.Drawing.Rectangle(0, 0, 1, 1),
                     new[]
                     {
                         new System.Drawing.Point(+1, +0),
                         new System.Drawing.Point(+0, +0),
                         new System.Drawing.Point(+1, +1)
                     });

        /// <summary>
        /// Maps (0,0), (1,0), (0,1) to (0,1), (1,1), (0,0), giving x' = x and y' = 1 - y.
        /// </summary>
        private static readonly DR.Matrix
            VerticalFlip_t = new DR.Matrix
                (new System.Drawing.Rectangle(0, 0, 1, 1),
                 new[]
                 {
                     new System.Drawing.Point(+0, +1),
                     new System.Drawing.Point(+1, +1),
                     new System.Drawing.Point(+0, +0)
                 });

        /// <summary>
        /// Starts as identity; the LeftRotate getter turns it into a 270 degree rotation on first
        /// read, and RightRotate does the same below with 90 degrees.
        /// </summary>
        private static readonly DR.Matrix
            LeftRotate_t = new DR.Matrix();

        private static readonly DR.Matrix
            RightRotate_t = new DR.Matrix();

        public static DR.Matrix HorizontalFlip
            => HorizontalFlip_t;

        public static DR.Matrix VerticalFlip =>
            VerticalFlip_t;

        public static DR.Matrix LeftRotate
        {
            get
            {
                // The rotation is applied only while the shared matrix is still identity, so
                // repeated reads do not keep rotating it; every caller gets the same instance.
                if (LeftRotate_t.IsIdentity)
                    LeftRotate_t.Rotate(270);
                return LeftRotate_t;
            }
        }

        public static DR.Matrix RightRotate
        {
            get
            {
                if (RightRotate_t.IsIdentity)
                    RightRotate_t.Rotate(90);
                return RightRotate_t;
            }
        }

        /// <summary>
        /// Returns a new matrix on each call, unlike the shared flip and rotate matrices.
        /// </summary>
        public static DR.Matrix ScaleBy(System.Drawing.PointF scale)
        {
            var ret = new DR.Matrix();
            ret.Scale(scale.X, scale.Y);
            return ret;
        }

        private readonly DR.Matrix _transformationMatrix;

        protected virtual DR.Matrix Matrix => _transformationMatrix;

        public PNMLLinearlyTransform
            (DR.Matrix t) => _transformationMatrix = t;

        /// <summary>
        /// Needs a positioned selection and a matrix that would move something; an identity matrix
        /// counts as no change.
        /// </summary>
        public override bool Applies
            (IPNMLSelectionRO sel) => sel.HasPosition && !_transformationMatrix.IsIdentity;

        public override void Apply
            (IPNMLSelection sel)
        {
            if
                (!Applies(sel)) return;
            transform
                (sel,
                 Matrix,
                 /* useCorners */
                 true);
        } // Apply()

        protected static void transform
            (IPNMLSelectionRO sel,
             DR.Matrix t,
             bool useCorners)
        {
            // Points are collected in selection order: two corners per node when useCorners is
            // set, otherwise its centre, then every support point of each arc.
            var v = new Points();
            foreach (var n in sel)
                if (n is PNMLNode)
                {
                    var s = (PNMLNode) n;
                    if (useCorners)
                    {
                        v.Add
                            (new System.Drawing.Point
                                (s.Left,
                                 s.Top));
                        v.Add
                            (new System.Drawing.Point
                                (s.Right,
                                 s.Bottom));
                    }
                    else v.Add(s.Center);
                }
                else if (n is PNMLArc)
                {
                    var a = (PNMLArc) n;
                    v.AddRange(a.SupportPoints);
                }
            var p
                = new System.Drawing.Point
                    [v.Count + 1];
            // p[i] takes v[i + 1], so v is read from index 1 through Count, matching the 1-based
            // SupportPoints indexing used below; p has one slot more than the collected points.
            for
                (var i = 0; i <= v.Count - 1; i++)
                p[i] = v[i + 1];
            t.TransformPoints(p);
            //......Lösung für transformierte Knotenpositionen:......
            var j = 0;
            foreach (var n in sel)
                if (n is PNMLNode)
                {
                    var s = (PNMLNode) n;
                    if (useCorners)
                    {
                        // A flip or rotation can swap the corners, so min and max rebuild an
                        // upright rectangle; e.g. under HorizontalFlip the corners (2,3) and (6,5)
                        // become (-1,3) and (-5,5), giving p0 (-5,3), p1 (-1,5), width 4, height
                        // 2.
                        System.Drawing.Point p0
                            = new System.Drawing.Point
                                (System.Math.Min(p[j].X, p[j + 1].X),
                                 System.Math.Min(p[j].Y, p[j + 1].Y));
                        System.Drawing.Point p1
                            = new System.Drawing.Point
                                (System.Math.Max(p[j].X, p[j + 1].X),
                                 System.Math.Max(p[j].Y, p[j + 1].Y));
                        var r = new Drawing.RectangleByC(
                            new System.Drawing.Rectangle
                                (p0,
                                 new System.Drawing.Size
                                     (p1.X - p0.X,
                                      p1.Y - p0.Y)));
                        // Centre and size come from RectangleByC, the size being twice its Radius
                        // in each direction.
                        s.Center = r.Center;
                        s.Dimension
                            = new System.Drawing.Size
                                (r.Radius.Width * 2,
                                 r.Radius.Height * 2);
                        j += 2;
                    }
                    else
                    {
                        // Without corners only the centre moves, and the node keeps its size.
                        s.Center = p[j];
                        j++;
                    }
                }
                else if (n is PNMLArc)
                {
                    var a = (PNMLArc) n;
                    // Writes the transformed points back into the arc's 1-based support points,
                    // taking them in the order they were collected.
                    for (var k = 1; k <= a.SupportPoints.Count; k++)
                    {
                        a.SupportPoints[k] = p[j];
                        j++;
                    }
                }
        } // transform()
    } // PNMLLinearlyTransform
}
