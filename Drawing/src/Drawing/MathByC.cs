/*
 * Provides static helpers for integer and floating-point geometry: vector arithmetic, comparisons
 * within a one-unit or given tolerance, conversions to the floating-point structs, and distances
 * from a point to a line or segment. The segment distances combine ProjectsOnto, which decides
 * whether a point lies between the segment's endpoints along its direction, with DistanceToLine,
 * falling back to the endpoints otherwise. Several methods are extension methods on the
 * System.Drawing structs.
 */
using System;
using System.Drawing;

namespace Drawing
{
  public static class MathByC
  {
    public static float Half(float a) { return Convert.ToSingle(a/2.0); }
    /// <summary>
    /// Halves each operand before adding, so a+b is never formed: Avg(3,5) is 1.5+2.5=4, and values
    /// near float.MaxValue do not overflow to infinity.
    /// </summary>
    public static float Avg(float a, float b) {
      return Convert.ToSingle(a/2.0) + Convert.ToSingle(b/2.0); }
    public static PointF Avg(PointF p, PointF q) {
      return new PointF(Avg(p.X,q.X), Avg(p.Y,q.Y)); }
    /// <summary>
    /// Reflects p through q; e.g. p=(1,1), q=(3,2) gives (5,3).
    /// </summary>
    public static PointF MirroredIn(PointF p, PointF q) {
      // q'       = q - (p - q) = q - p + q = 2*q - p
      return new PointF(
       q.X - p.X + q.X,
       q.Y - p.Y + q.Y); }
    #region Easy comparison-operation
    /// <summary>
    /// True when the values differ by at most 1: 5 and 6 match, 5 and 7 do not.
    /// </summary>
    public static bool Within(int i, int j) { return Math.Abs(i - j) <= 1; }
    public static bool Within(Point p, Point q) { return Within(p.X,q.X) &&
      Within(p.Y,q.Y); }
    public static Point Plus(Point p, Point q) { return new Point(p.X+q.X,
      p.Y+q.Y); }
    public static Point Minus(Point p) { return new Point(-p.X, -p.Y); }
    public static Point Minus(Point p, Point q) { return Plus(p, Minus(q)); }
    public static bool Within(Size s, Size t) {
      return Within(s.Width,t.Width) && Within(s.Height,t.Height); }
    /// <summary>
    /// Tolerance is per axis and inclusive: a Width of 2 accepts X values 2 apart.
    /// </summary>
    public static bool AsNearAs(this Point p, Point q, Size tolerance) {
      return Math.Abs(p.X-q.X) <= tolerance.Width &&
        Math.Abs(p.Y-q.Y) <= tolerance.Height; }
    /// <summary>
    /// Compares location, right and bottom edges each within 1, so width and height may differ by
    /// up to 2.
    /// </summary>
    public static bool Within(Rectangle r, Rectangle s) {
      return Within(r.Location, s.Location) && Within(r.Right, s.Right) &&
        Within(r.Bottom, s.Bottom); }
    public static bool HasNegativeCoordinates(Point p) { return p.X < 0 ||
      p.Y < 0; }
    /// <summary>
    /// Only the top-left corner is checked.
    /// </summary>
    public static bool HasNegativeCoordinates(Rectangle r) {
      return HasNegativeCoordinates(r.Location); }
    #endregion
    #region Typecasting (integral -> floating point)
    public static PointF ToF(this Point pt) { return new PointF(pt.X,pt.Y); }
    public static SizeF ToF(this Size sz) { return new SizeF(sz.Width,sz.Height); }
    public static RectangleF ToF(this Rectangle rect) { return new RectangleF(
      rect.Left,rect.Top,rect.Width,rect.Height); }
    #endregion
    #region Vector-operation
    public static PointF PlusF(PointF p, PointF q) {
      return new PointF(p.X+q.X, p.Y+q.Y); }
    public static PointF MinF(PointF p, PointF q) {
      return new PointF(p.X-q.X, p.Y-q.Y); }
    public static PointF TimesF(float s, PointF p) {
      return new PointF(s*p.X, s*p.Y); }
    public static float LengthF(PointF v) {
      return Convert.ToSingle(Math.Sqrt(Math.Pow(v.X,2)+Math.Pow(v.Y,2))); }
    /// <summary>
    /// Math.Atan2 takes (y, x), and X is passed first, so the angle is measured from the positive Y
    /// axis: (0,1) gives 0 and (1,0) gives π/2.
    /// </summary>
    public static float AngleF(PointF v) {
      return Convert.ToSingle(Math.Atan2(v.X,v.Y)); }
    #endregion
    #region Computing distances
    public static float DistanceBetween(PointF p1, PointF p2) {
      return Convert.ToSingle(Math.Sqrt(
        Math.Pow(p2.X-p1.X,2) + Math.Pow(p2.Y-p1.Y,2))); }
    /// <summary>
    /// The expression is twice the signed triangle area; exact float equality means nearly
    /// collinear points return false.
    /// </summary>
    public static bool AreCollinear(PointF p1, PointF p2, PointF p3) {
      return p1.X*(p2.Y-p3.Y) + p2.X*(p3.Y-p1.Y) + p3.X*(p1.Y-p2.Y) == 0; }
    /// <summary>
    /// Cross product over the length of p1→p2; e.g. p0=(0,1), p1=(0,0), p2=(2,0) gives |2·(0-1)|/2
    /// = 1. Equal p1 and p2 would divide by zero, so the plain point distance is used instead.
    /// </summary>
    public static float DistanceToLine(PointF p0, PointF p1, PointF p2) {
      if (p1.Equals(p2))
        return DistanceBetween(p0, p1);
      return Convert.ToSingle(
        Math.Abs((p2.X-p1.X)*(p1.Y-p0.Y)-(p1.X-p0.X)*(p2.Y-p1.Y)) /
        Math.Sqrt(Math.Pow(p2.X-p1.X,2)+Math.Pow(p2.Y-p1.Y,2))); }
    /// <summary>
    /// Perpendicular distance when the foot of p0 falls between the endpoints, otherwise the nearer
    /// endpoint's distance.
    /// </summary>
    public static float DistanceToLineSegment(PointF p0, PointF p1, PointF p2)
    {
      if (p1.Equals(p2))
        return DistanceBetween(p0, p1);
      if (ProjectsOnto(p0, p1, p2))
        return DistanceToLine(p0, p1, p2);
      return Math.Min(DistanceBetween(p0, p1), DistanceBetween(p0, p2)); }
    /// <summary>
    /// Returns infinity instead of an endpoint distance, so a caller taking a minimum over segments
    /// skips those that p0 does not project onto.
    /// </summary>
    public static float DistanceToIfOnLineSegment(PointF p0, PointF p1,
      PointF p2) {
      if (p1.Equals(p2))
        return DistanceBetween(p0, p1);
      if (ProjectsOnto(p0, p1, p2))
        return DistanceToLine(p0, p1, p2);
      return float.PositiveInfinity; }
    /// <summary>
    /// p0 lies beyond p1 when its mirror image at p1 is nearer p2 than p0 is, and likewise for p2.
    /// E.g. p1=(0,0), p2=(10,0): p0=(-3,1) mirrors to (3,-1), about 7.1 from p2 against 13.0, so
    /// false; p0=(3,1) passes both tests.
    /// </summary>
    public static bool ProjectsOnto(PointF p0, PointF p1, PointF p2) {
      if (p0.Equals(p1))
        return true;
      // q' = q - (p - q) = q - p + q = 2*q - p (= mirroring q on p)
      if (DistanceBetween(MirroredIn(p0,p1), p2) < DistanceBetween(p0,p2))
        return false;
      if (DistanceBetween(MirroredIn(p0,p2), p1) < DistanceBetween(p0,p1))
        return false;
      return true; }
    #endregion
  } }
