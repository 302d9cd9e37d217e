/*
 * Declares a parameterless callback type that returns a RectangleHit from Drawing.HitTesting.
 */
using Drawing;
using static Drawing.HitTesting;

namespace PNMLModifiers
{
    public delegate RectangleHit RectangleHitProvider();
}
