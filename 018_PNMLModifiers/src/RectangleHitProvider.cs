using Drawing;
using Drawing.HitTesting;

namespace PNMLModifiers
{
    /// <summary>
    /// Supplies a rectangle hit-test result on demand.
    /// </summary>
    public delegate RectangleHit RectangleHitProvider();
}
