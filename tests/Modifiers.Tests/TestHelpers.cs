/*
 * Short-hand builders for the modifier tests, all built on the fixed node size S. L copies a PNML
 * collection or a Points set into a List so LINQ and xUnit asserts can be used. P and T place
 * nodes at given coordinates in a net, and Arc connects two nodes and insists that exactly one
 * transition-place arc came out. Sel gathers elements into a selection, and Chain uses these to
 * build the three-node net p1 -> t -> p2.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using PNML;
using PNML.Collections;

namespace Modifiers.Tests
{
    static class TestHelpers
    {
        public static readonly Size S = new Size(20, 20);

        /// <summary>The members of a PNML collection, in its order.</summary>
        public static List<T> L<T>(this IPNMLEnumerable<T> items) where T : class
        {
            var list = new List<T>();
            foreach (var item in items)
                list.Add(item);
            return list;
        }

        public static List<Point> L(this Points points)
        {
            var list = new List<Point>();
            foreach (Point p in points)
                list.Add(p);
            return list;
        }

        public static PNMLPlace P(this IPNMLNet net, int x, int y, string name = null)
        {
            return new PNMLPlace(false, false, new Point(x, y), S, net) { Name = name };
        }

        public static PNMLTransition T(this IPNMLNet net, int x, int y, string name = null)
        {
            return new PNMLTransition(false, new Point(x, y), S, net) { Name = name };
        }

        public static PNMLTransPlaceArc Arc(PNMLNode from, PNMLNode to)
        {
            // Connecting.Connect returns what it added, and Single throws unless that is exactly
            // one arc. So Arc must be given a place and a transition: two places get a new
            // transition and two arcs between them, which makes Single fail.
            return Connecting.Connect(from, to).Arcs.L().Cast<PNMLTransPlaceArc>().Single();
        }

        public static IPNMLSelection Sel(params PNMLElement[] elems)
        {
            // The selection is seeded with elems[0], so an empty argument list throws before any
            // Add runs.
            var sel = new PNMLSelection(elems[0]);
            foreach (var e in elems) sel.Add(e);
            return sel;
        }

        /// <summary>p1 -> t -> p2, left to right.</summary>
        public static PNMLDocument Chain(out PNMLPlace p1, out PNMLTransition t, out PNMLPlace p2)
        {
            var doc = new PNMLDocument();
            p1 = doc.P(0, 0, "p1");
            t = doc.T(100, 0, "t");
            p2 = doc.P(200, 0, "p2");
            Arc(p1, t);
            Arc(t, p2);
            return doc;
        }
    }
}
