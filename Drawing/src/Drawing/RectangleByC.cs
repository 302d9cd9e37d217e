/*
 * Stores an integer rectangle as a center and a half-extent (Radius), deriving its edges from
 * them; setting an edge moves the center and keeps the radius. Conversion from Rectangle halves
 * with shifts, so odd sizes lose one unit. Handle and HandleHit place square grips at the corners,
 * edge middles and center and find which one a point touches, checking them in
 * HitTesting.RectangleHits order. Transform turns a drag by dxy on one of these regions into a
 * Matrix: a translation for Inside, or a scaling that keeps the opposite handle fixed.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Drawing
{
  public class RectangleByC
  {
    Point _center;
    Size _radius;
    public Point Center {
      get { return _center; }
      set { _center = value; } }
    public Size Radius { get {
      return _radius; }
      set { _radius = value; } }
    /// <summary>
    /// Moves the rectangle; the radius is unchanged.
    /// </summary>
    public void Offset(Point dxy) { CenterX += dxy.X; CenterY += dxy.Y; }
    public RectangleByC() { }
    public RectangleByC(Point c, Size r) { _center = c; _radius = r; }
    /// <summary>
    /// + binds tighter than &gt;&gt;, so this is (Left+Right)&gt;&gt;1; e.g. (0,0,5,3) gives center
    /// (2,1) and radius (2,1), which converts back to (0,0,4,2).
    /// </summary>
    public RectangleByC(Rectangle rect) {
      _center = new Point(rect.Left+rect.Right >> 1, rect.Top+rect.Bottom >> 1);
      _radius = new Size(rect.Width >> 1, rect.Height >> 1); }
    /// <summary>
    /// Returns a new instance on each access, so callers may modify it.
    /// </summary>
    public static RectangleByC Origin {
      get { return new RectangleByC(Point.Empty, Size.Empty); } }
    public bool IsOrigin {
      get { return Center.IsEmpty && Radius.IsEmpty; } }
    public override bool Equals(object obj) {
      if (!(obj is RectangleByC))
        return false;
      RectangleByC rectByC = (RectangleByC)obj;
      return Center.Equals(rectByC.Center) && Radius.Equals(rectByC.Radius); }
    /// <summary>
    /// Writes through the field because the Center property returns a copy of the Point struct.
    /// </summary>
    public int CenterX { get { return _center.X; } set { _center.X = value; } }
    public int CenterY { get { return _center.Y; } set { _center.Y = value; } }
    /// <summary>
    /// Edge setters translate the whole rectangle: setting Left to 10 when it is 4 adds 6 to
    /// CenterX and moves Right by 6 as well.
    /// </summary>
    public int Left { get { return CenterX - Radius.Width; } set {
      CenterX += (value - Left); } }
    public int Right { get { return Center.X + Radius.Width; } set {
      CenterX += (value - Right); } }
    public int Top { get { return Center.Y - Radius.Height; } set {
      CenterY += (value - Top); } }
    public int Bottom { get { return Center.Y + Radius.Height; } set {
      CenterY += (value - Bottom); } }
    public Point LeftTop { get { return new Point(Left, Top); } }
    public Size Dimension { get { return new Size(Right-Left, Bottom-Top); } }
    public Rectangle ToRectangle {
      get { return new Rectangle(Left, Top, Right-Left, Bottom-Top); } }
    public RectangleByC Clone { get { return new RectangleByC(Center,Radius); }
    }
    /// <summary>
    /// Round-trips through Rectangle, so an odd width or height in the union loses one unit.
    /// </summary>
    public RectangleByC Union(RectangleByC rect) {
      return new RectangleByC(Rectangle.Union(ToRectangle, rect.ToRectangle));
    }
    public Matrix Transform(Point dxy, HitTesting.RectangleHit dir) {
      // p --> f1(p)                    surface         p/q/r/s: upstream points/surfaces
      //       | involves              f1(.): upstream transformation
      //       v                       f(.): transformation (to be calculated)
      // q --> f2(q)                    p'/q'/r'/s': downstream points/surfaces
      //       | involves              h(.): transformation because of downstream cause
      //       h(q)                     think (as a "healing").            
      //       | leads to              h(rect) = (f2-1(h(q)))(f2(f1(p))))
      //       v                       f(p) = f2(f1(p))     -> givens
      //       ~~~                     h(q) = f2(q) = f2(h(rect)(f1-1(f2(-1(p)))))
      //       q'                      see http://www.matheboard.de/thread.php?postid=569036
      Matrix m = new Matrix();
      // An empty rectangle or a zero drag yields the identity matrix.
      if (IsOrigin || dxy.IsEmpty)
        return m;
      switch (dir) {
      case HitTesting.RectangleHit.Outside: return m;
      case HitTesting.RectangleHit.Inside:
        m.Translate(dxy.X, dxy.Y);
        return m;
      // f1 is the dragged handle's offset from the center, so Center - f1 is the opposite handle,
      // which A1 moves to the origin so that the scaling keeps it fixed.
      default:
        // A: union of A1 + A2
        Point f1 = new Point(
          HitTesting.Horizontally(dir) * Radius.Width,
          HitTesting.Vertically(dir) * Radius.Height);
        // A1: translation
        m.Translate(-CenterX + f1.X, -CenterY + f1.Y, MatrixOrder.Append);
        // A2: scale & translation
        float scaleX = 1, scaleY = 1;
        // dims is the signed span from the fixed handle to the dragged one; an edge-middle handle
        // has 0 on one axis, and that scale stays 1. E.g. center (50,50), radius (10,20),
        // RightBottom, dxy (5,0): scaleX=25/20=1.25, and the corner at x=60 maps to 40+20·1.25=65.
        PointF dims = (PointF)new Point(2 * f1.X, 2 * f1.Y);
        if (dims.X != 0)
          scaleX = Convert.ToSingle((dims.X+dxy.X) / dims.X);
        if (dims.Y != 0)
          scaleY = Convert.ToSingle((dims.Y+dxy.Y) / dims.Y);
        // Append applies each step after the previous one: translate to the fixed handle, scale,
        // then translate back.
        m.Scale(scaleX, scaleY, MatrixOrder.Append);
        m.Translate(CenterX - f1.X, CenterY - f1.Y, MatrixOrder.Append);
        return m; } }
    /// <summary>
    /// Builds a square of half-size radius centered on the handle position; Inside, Outside and All
    /// have no offset and give the center handle.
    /// </summary>
    public RectangleByC Handle(HitTesting.RectangleHit dir, int radius) {
      Size hSize = new Size(radius, radius);
      RectangleByC centralHandle = new RectangleByC(Center, hSize);
      RectangleByC handle = centralHandle.Clone;
      handle.Offset(new Point(
        Radius.Width * HitTesting.Horizontally(dir),
        Radius.Height * HitTesting.Vertically(dir)));
      return handle;
    }
    /// <summary>
    /// The first handle containing p wins; otherwise it returns Inside for the body or Outside.
    /// Rectangle.Contains excludes the right and bottom edges.
    /// </summary>
    public HitTesting.RectangleHit HandleHit(Point p, int radius) {
      foreach (HitTesting.RectangleHit dir in HitTesting.RectangleHits) {
        Rectangle handle = Handle(dir, radius).ToRectangle;
        if (handle.Contains(p))
          return dir; }
      if (ToRectangle.Contains(p))
        return HitTesting.RectangleHit.Inside;
      return HitTesting.RectangleHit.Outside; } } }
