/*
 * Names the regions of a rectangle as a 3×3 layout of eight handles around Inside, plus Outside
 * and All. Horizontally and Vertically map a region to its column and row as -1, 0 or 1, and every
 * Left/Right/Top/Bottom predicate is derived from them. Grid and RectangleByC use these values to
 * pick which edges to snap, where to place handles and how to scale.
 */
namespace Drawing
{
  public static class HitTesting
  {
    public static RectangleHit[] RectangleHits { get { return _all; } }
    /// <summary>
    /// Corners come first, then edge middles, then Inside and Outside; RectangleByC.HandleHit
    /// returns the first handle containing the point, so a corner wins wherever handles overlap.
    /// </summary>
    private static readonly RectangleHit[] _all = new RectangleHit[] {
      RectangleHit.LeftTop, RectangleHit.RightTop, RectangleHit.LeftBottom,
      RectangleHit.RightBottom, RectangleHit.CenterTop, RectangleHit.LeftMiddle,
      RectangleHit.RightMiddle, RectangleHit.CenterBottom, RectangleHit.Inside,
      RectangleHit.Outside };
    /// <summary>
    /// Listed row by row like the handles on screen; None, OUTSIDE and AtCenter are aliases with
    /// the same values as Outside and Inside, so they land in the same switch cases.
    /// </summary>
    public enum RectangleHit { Outside,
      LeftTop, CenterTop,  RightTop,
      LeftMiddle, Inside, RightMiddle,
      LeftBottom, CenterBottom, RightBottom,
      All, None = Outside, OUTSIDE = Outside, AtCenter = Inside }
    /// <summary>
    /// Returns -1 for the left column and 1 for the right; center handles, Inside, Outside and All
    /// all give 0.
    /// </summary>
    public static int Horizontally(RectangleHit dir) {
      switch (dir) {
      case RectangleHit.LeftTop:
      case RectangleHit.LeftMiddle:
      case RectangleHit.LeftBottom:
        return -1;
      case RectangleHit.RightTop:
      case RectangleHit.RightMiddle:
      case RectangleHit.RightBottom:
        return 1;
      default: return 0; } }
    public static int Vertically(RectangleHit dir) {
      switch (dir) {
      case RectangleHit.LeftTop:
      case RectangleHit.CenterTop:
      case RectangleHit.RightTop:
        return -1;
      case RectangleHit.LeftBottom:
      case RectangleHit.CenterBottom:
      case RectangleHit.RightBottom:
        return 1;
      default: return 0; } }
    public static bool Hit(RectangleHit dir) { return dir != RectangleHit.Outside; }
    public static bool Left(RectangleHit dir) { return Horizontally(dir) == -1; }
    /// <summary>
    /// Also true for Inside, Outside and All, since Horizontally returns 0 for them; Middle behaves
    /// the same way vertically.
    /// </summary>
    public static bool Center(RectangleHit dir) { return Horizontally(dir) == 0; }
    public static bool Right(RectangleHit dir) { return Horizontally(dir) == 1; }
    public static bool Top(RectangleHit dir) { return Vertically(dir) == -1; }
    public static bool Middle(RectangleHit dir) { return Vertically(dir) == 0; }
    public static bool Bottom(RectangleHit dir) { return Vertically(dir) == 1; } }
}
