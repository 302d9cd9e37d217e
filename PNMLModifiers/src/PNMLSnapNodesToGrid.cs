/*
 * Snaps the nodes of a selection onto the grid and drags the ends of selected arcs along with
 * them. Applies and Apply share one routine: in dry-run mode it stops at the first node whose
 * bounds would change, otherwise it moves every node. Nothing happens when the grid size or snap
 * distance is empty. Comments are skipped; hollow nodes snap by the edges the hit provider gives,
 * or all edges when it yields None, and other nodes are snapped with None.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using PNML;
using PNMLUtilities;

namespace PNMLModifiers
{
    public class PNMLSnapNodesToGrid : PNMLGridBasedModifier
    {
        private readonly RectangleHitProvider
            _where;

        /// <summary>
        /// Read on each use; yields None when no provider was given.
        /// </summary>
        private Drawing.HitTesting.RectangleHit
            @where
            => _where?.Invoke() ?? Drawing.HitTesting.RectangleHit.None;

        public PNMLSnapNodesToGrid
            (GridProvider
                 g,
                RectangleHitProvider
                 @where) : base(g) => _where = @where;

        public override bool Applies
            (IPNMLSelectionRO
                 sel) =>
            _snapNodesToGrid
                (sel,
                 reallyDoIt:
                 false);

        public override void Apply
            (IPNMLSelection
                 sel) =>
            _snapNodesToGrid
                (sel,
                 reallyDoIt:
                 true);

        private bool _snapNodesToGrid
            (IPNMLSelectionRO
                 sel,
             bool
                 reallyDoIt)
        {
            var ret = false;
            if (Grid.Size.IsEmpty) return ret;
            if (Grid.SnapDistance.IsEmpty) return ret;
            foreach (var n in sel.Nodes)
            {
                if (n is PNMLComment) continue;
                var hollow = n as IPNMLHollow;
                if (hollow != null)
                {
                    var w = @where;
                    ret = w ==
                          Drawing.HitTesting.RectangleHit.None
                        ? _snapNodeToGrid
                            (n,
                             sel,
                             Drawing.HitTesting.RectangleHit.All,
                             reallyDoIt)
                        : _snapNodeToGrid
                            (n,
                             sel,
                             @where,
                             reallyDoIt);
                }
                else
                    ret = _snapNodeToGrid
                        (n,
                         sel,
                         Drawing.HitTesting.RectangleHit.None,
                         reallyDoIt);
                // In dry-run mode the first node that would move settles the answer.
                if (ret) if (!reallyDoIt) return true;
            }
            return ret;
        }

        [SuppressMessage("ReSharper", "LocalVariableHidesMember")]
        private bool _snapNodeToGrid
            (PNMLNode
                 node,
             IPNMLSelectionRO
                 sel,
             Drawing.HitTesting.RectangleHit
                 where,
             bool
                 reallyDoIt)
        {
            bool
                ret;
            var r = Grid.Snapped
                (node.Bounds,
                 @where);
            // Bounds that are already snapped mean no change, in either mode.
            if
                (r.Equals(node.Bounds)
                ) return false;
            if
                (!reallyDoIt
                ) return true;
            ret = true;
            // first shift the node (by changing its bounds)...
            var c
                = new Drawing.RectangleByC
                    (r).Center;
            // Shift of the centre; e.g. a centre at (10,10) snapped to (12,8) gives d = (2,-2),
            // which is later added to the arc points next to the node.
            var d
                = new Point
                    (c.X -
                     node.cX,
                     c.Y -
                     node.cY);
            node.Bounds = r;
            // then shift all arcs that are connected with this node
            // as much as necessary such that they point to the same pins as before
            // but only if the arcs are "fully" selected.
            foreach (var a in node.ConnectingArcs)
            {
                // Only selected arcs with support points are adjusted; the point next to the node
                // is moved by d and then snapped again.
                if (a.SupportPoints.Count <= 0) continue;
                if
                    (!sel.Contains(a)
                    ) continue;
                if (a.sourceNode ==
                    node
                    )
                {
                    // An arc with exactly one support point and both ends selected is skipped at
                    // both ends, so that single point stays where it was.
                    if (a.SupportPoints.Count != 1 ||
                        !sel.Contains(a.targetNode))
                    {
                        var p = a.SourceAdjacentPoint;
                        p.Offset
                            (d.X,
                             d.Y);
                        a.SourceAdjacentPoint
                            = Grid.Snapped(p);
                    }
                }
                if (a.targetNode ==
                    node)
                {
                    if (a.SupportPoints.Count == 1 &&
                        sel.Contains(a.sourceNode))
                        continue;
                    var p = a.TargetAdjacentPoint;
                    p.Offset
                        (d.X,
                         d.Y);
                    a.TargetAdjacentPoint
                        = Grid.Snapped(p);
                }
            }
            return ret;
        }
    } // class PNMLSnapNodesToGrid
}
