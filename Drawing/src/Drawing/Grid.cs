/*
 * Snaps points and rectangles to a regular grid given per axis by Offset (where a grid line sits),
 * Size (the spacing) and SnapDistance (how far a coordinate may be pulled). Every adjustment comes
 * from diffToGrid, which yields the signed move to the nearest grid line, or zero when that line
 * is beyond the snap distance or the spacing is zero. Snapped(Rectangle, where) uses the
 * HitTesting region being dragged to choose which corners or edges snap, while Expanded pushes the
 * edges outward onto grid lines instead of to the nearest one.
 */
using System;
using System.Drawing;

namespace Drawing
{
  public class Grid
  {
    /// <summary>
    /// Each Size holds a horizontal value in Width and a vertical value in Height, so both axes are
    /// configured independently.
    /// </summary>
    Size _offset, _size, _snapDistance;
    public Size Offset { get { return _offset; } set { _offset = value; } }
    public Size Size { get { return _size; } set { _size = value; } }
    public Size SnapDistance { get { return _snapDistance; }
      set { _snapDistance = value; } }
    public Grid(Size os, Size sz, Size sd) { Offset = os; Size = sz;
      SnapDistance = sd; }
    /// <summary>
    /// Size is a struct, so the clone's values can be changed without affecting this grid.
    /// </summary>
    public Grid Clone { get { return new Grid(Offset, Size, SnapDistance); } }
#region hitting
#region private: horizontal/vertical
    /// <summary>
    /// Rounds (l-offset)/spacing to the nearest integer (Convert.ToInt32 rounds ties to even) and
    /// returns the signed move to that grid line; e.g. l=23, spacing 10, offset 2, snap 3 gives
    /// round(2.1)=2, so 22-23=-1, while l=27 gives round(2.5)=2, so -5, which exceeds 3 and yields
    /// 0.
    /// </summary>
    private static int diffToGrid(int l, int spacing, int offset,
      int snapDistance) {
      if (spacing == 0)
        return 0;
      int diff = Convert.ToInt32((l-offset)/(float)spacing)*spacing+offset-l;
      if (Math.Abs(diff) > snapDistance) // Too far away ...
        return 0;  // ... -> No movement will be done.
      return diff; }
    private Point hSnapped(Point p) { return new Point(
      p.X+diffToGrid(p.X, Size.Width, Offset.Width, SnapDistance.Width), p.Y); }
    private Point vSnapped(Point p) { return new Point(p.X,
      p.Y+diffToGrid(p.Y, Size.Height, Offset.Height, SnapDistance.Height)); }
#endregion private: horizontal/vertical
    /// <summary>
    /// The axes are snapped independently, so the order of the vertical and horizontal steps does
    /// not change the result.
    /// </summary>
    public Point Snapped(Point p) { return hSnapped(vSnapped(p)); }
    /// <summary>
    /// Returns the argument with the smaller magnitude; on a tie it returns i1.
    /// </summary>
    private static int CloserTo0(int i1, int i2) {
      if (Math.Abs(i1) > Math.Abs(i2))
        return i2;
      return i1; }
public Rectangle Snapped(Rectangle rect, HitTesting.RectangleHit where) {
      Point lt = rect.Location;
      Point rb = new Point(rect.Right, rect.Bottom);
      switch (where) {
      // Moves the rectangle without resizing it: both corners are shifted by the same per-axis
      // amount, the smaller of the two corners' snap moves. A corner that is out of snap range
      // contributes 0, which then wins.
      case HitTesting.RectangleHit.Outside: {
          // The left-upper point snaps to this grid-point,
          // the same will be done with the right-lower point.
          Point ltS = Snapped(lt);
          Point rbS = Snapped(rb);
          // Find the closer grid-corresponding bbox-coordinate.
          Point diff = new Point(CloserTo0(ltS.X-lt.X, rbS.X-rb.X),
                                 CloserTo0(ltS.Y-lt.Y, rbS.Y-rb.Y));
          // Move shape by this difference until noticing the grid.
          lt = Snapped(new Point(lt.X+diff.X, lt.Y+diff.Y));
          rb = Snapped(new Point(rb.X+diff.X, rb.Y+diff.Y));
          break; }
      // The center snaps and the radius is kept, so only position changes; RectangleByC halves
      // with a shift, so an odd width or height shrinks by one.
      case HitTesting.RectangleHit.Inside: {
          // The center-coords will snap.
          RectangleByC rectByC = new RectangleByC(rect);
          return new RectangleByC(Snapped(rectByC.Center),
            rectByC.Radius).ToRectangle; }
      // Both corners snap on their own, so the size may change.
      case HitTesting.RectangleHit.All:
        lt = Snapped(lt);
        rb = Snapped(rb);
        break;
      // For a handle, only the dragged edges move: a left or top handle moves lt, a right or
      // bottom handle moves rb, and the middle handles leave the other axis untouched.
      default:
        switch (HitTesting.Horizontally(where)) {
          case -1: lt = hSnapped(lt); break;
          case 1: rb = hSnapped(rb); break; }
        switch (HitTesting.Vertically(where)) {
          case -1: lt = vSnapped(lt); break;
          case 1: rb= vSnapped(rb); break; }
        break; }
      return new Rectangle(lt, new Size(rb.X-lt.X, rb.Y-lt.Y)); }
#endregion hitting
    /// <summary>
    /// Moves each edge outward to a grid line, but only when that line is within the snap distance.
    /// E.g. spacing 10, offset 0, snap 5, lt.X=17: diffToGrid gives +3 toward 20, which points
    /// inward, so 10 is subtracted to reach 10; lt.X=13 gives -3 and stays at 10.
    /// </summary>
    public Rectangle Expanded(Rectangle rect) {
      Point lt = rect.Location;
      Point rb = new Point(rect.Right, rect.Bottom);
      int diffX = diffToGrid(lt.X, Size.Width, Offset.Width,
        SnapDistance.Width);
      if (diffX > 0)
        diffX -= Size.Width;
      int diffY = diffToGrid(lt.Y, Size.Height, Offset.Height,
        SnapDistance.Height);
      if (diffY > 0)
        diffY -= Size.Height;
      // The right and bottom edges mirror the left and top: a negative (inward) move is turned
      // outward by adding one spacing.
      int diffX2 = diffToGrid(rb.X, Size.Width, Offset.Width,
        SnapDistance.Width);
      if (diffX2 < 0)
        diffX2 += Size.Width;
      int diffY2 = diffToGrid(rb.Y, Size.Height, Offset.Height,
        SnapDistance.Height);
      if (diffY2 < 0)
        diffY2 += Size.Height;
      lt = new Point(lt.X+diffX, lt.Y+diffY);
      rb = new Point(rb.X+diffX2, rb.Y+diffY2);
      return new Rectangle(new Point(lt.X,lt.Y),new Size(rb.X-lt.X,rb.Y-lt.Y));
    }
  }
}
