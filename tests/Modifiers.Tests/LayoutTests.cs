/*
 * Tests the layout modifiers on small nets with known coordinates: align, distribute, flips and
 * rotations about the centre, grid snapping, overlap removal and one spring step. Each test
 * applies a modifier and checks the exact node centres, support points or bounding box it yields.
 * Most tests then check that Applies turns false once the layout already satisfies the modifier.
 */
using System.Drawing;
using System.Linq;
using Drawing;
using PNML;
using PNMLModifiers;
using Xunit;
using static Modifiers.Tests.TestHelpers;

namespace Modifiers.Tests
{
    public class LayoutTests
    {
        [Fact]
        public void AlignPutsCentresOnTheirMeanAndThenNoLongerApplies()
        {
            var doc = new PNMLDocument();
            var a = doc.P(0, 10); var b = doc.T(50, 20); var c = doc.P(100, 60);
            var sel = doc.ContentAsSelection;
            var align = new PNMLAlign(false);
            // With false, the y centres move to their mean, (10 + 20 + 60) / 3 = 30, and x stays
            // unchanged.
            align.Apply(sel);
            Assert.Equal(new[] { 30, 30, 30 }, new[] { a.cY, b.cY, c.cY });
            Assert.Equal(new[] { 0, 50, 100 }, new[] { a.cX, b.cX, c.cX });
            Assert.False(align.Applies(sel));
            // With true, the x centres move to their mean, (0 + 50 + 100) / 3 = 50.
            new PNMLAlign(true).Apply(sel);
            Assert.Equal(new[] { 50, 50, 50 }, new[] { a.cX, b.cX, c.cX });
        }

        [Fact]
        public void DistributeEvensTheGapsKeepingTheOuterNodes()
        {
            var doc = new PNMLDocument();
            var a = doc.P(0, 0); var b = doc.T(30, 0); var c = doc.P(200, 0);
            var distr = new PNMLDistribute(false);
            Assert.True(distr.Applies(doc.ContentAsSelection));
            // The outer nodes at 0 and 200 stay, and b moves from 30 to the midpoint 100.
            distr.Apply(doc.ContentAsSelection);
            Assert.Equal(new[] { 0, 100, 200 }, new[] { a.cX, b.cX, c.cX });
            Assert.False(distr.Applies(doc.ContentAsSelection));
            // Two nodes leave no inner gap to even out, so the modifier does not apply.
            Assert.False(new PNMLDistribute(false).Applies(Sel(a, c)));
        }

        [Fact]
        public void FlipsAndRotationsTurnTheSelectionAboutItsCentre()
        {
            var doc = new PNMLDocument();
            var a = doc.P(0, 0); var b = doc.T(100, 40);
            var sel = doc.ContentAsSelection;
            // The centre is taken before any transform, for the net-offset check at the end.
            var ctr = sel.Center;
            var hFlip = new PNMLLinearlyTransformCentered(PNMLLinearlyTransform.HorizontalFlip);
            hFlip.Apply(sel);
            // The x order is reversed while the y values stay, so a ends up 100 to the right of b.
            Assert.True(a.cX - b.cX == 100 && a.cY == 0 && b.cY == 40);
            hFlip.Apply(sel);
            // the flip matrices map the unit square onto itself, so each flip moves one pixel right
            Assert.Equal(new[] { new Point(2, 0), new Point(102, 40) }, new[] { a.Center, b.Center });
            new PNMLLinearlyTransformCentered(PNMLLinearlyTransform.VerticalFlip).Apply(sel);
            Assert.True(a.cY - b.cY == 40 && b.cX - a.cX == 100);
            new PNMLLinearlyTransformCentered(PNMLLinearlyTransform.RightRotate).Apply(sel);
            // Turning right swaps the bounding box's sides, 120 by 60 becoming 60 by 120; turning
            // left swaps them back.
            Assert.Equal(new Size(60, 120), sel.BoundingBox.Size);
            new PNMLLinearlyTransformCentered(PNMLLinearlyTransform.LeftRotate).Apply(sel);
            Assert.Equal(new Size(120, 60), sel.BoundingBox.Size);
            // After all these turns the centre has drifted by (2, 1) from where it started.
            Assert.Equal(new Point(ctr.X + 2, ctr.Y + 1), sel.Center);
        }

        [Fact]
        public void SnapMovesNodesAndSupportPointsOntoTheGrid()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            p1.Center = new Point(13, 7);
            var arc = p1.ConnectingArcs.L().Single();
            arc.SupportPoints.Add(new Point(52, 33));
            var grid = new Grid(Size.Empty, new Size(10, 10), new Size(5, 5));
            // Nodes are snapped first, then the arcs' support points.
            var snap = new PNMLSequentialModifier(new PNMLSnapNodesToGrid(() => grid, null), new PNMLSnapArcsToGrid(() => grid));
            var sel = doc.ContentAsSelection;
            Assert.True(snap.Applies(sel));
            snap.Apply(sel);
            // (13, 7) snaps to (10, 10), and the support point (52, 33) snaps to (50, 30).
            Assert.Equal(new Point(10, 10), p1.Center);
            Assert.Equal(new Point(50, 30), arc.SupportPoints[1]);
            Assert.False(snap.Applies(sel));
            // Without a grid provider, snapping does not apply.
            Assert.False(new PNMLSnapNodesToGrid(null, null).Applies(sel));

            // Snapped alone, a node takes the near support point of its selected arc along.
            p1.Center = new Point(11, 9);
            arc.SupportPoints[1] = new Point(55, 35);
            var fine = new Grid(Size.Empty, new Size(10, 10), new Size(1, 1));
            // p1 moves by (-1, +1), from (11, 9) to (10, 10). The selected arc's support point
            // moves by the same offset, from (55, 35) to (54, 36), instead of snapping on its own.
            new PNMLSnapNodesToGrid(() => fine, null).Apply(Sel(p1, arc));
            Assert.Equal(new Point(10, 10), p1.Center);
            Assert.Equal(new Point(54, 36), arc.SupportPoints[1]);
        }

        [Fact]
        public void UnoverlapPushesSelectedNodesOffEachOtherAndOffTheRest()
        {
            var doc = new PNMLDocument();
            var a = doc.P(0, 0); var b = doc.P(2, 2); var rest = doc.T(100, 100);
            var unoverlap = new PNMLSequentialModifier(new PNMLUnOverlapWithin(), new PNMLUnOverlapWithRest());
            // b keeps its place at (2, 2), and only a is moved off it.
            unoverlap.Apply(Sel(a, b));
            Assert.Equal(new Point(2, 2), b.Center);
            Assert.False(new PNMLUnOverlapWithin().Applies(Sel(a, b)));
            var moved = doc.P(101, 101);
            var sel = Sel(moved);
            Assert.True(new PNMLUnOverlapWithRest().Applies(sel));
            // The selected node is the one pushed away; the unselected rest stays at (100, 100).
            unoverlap.Apply(sel);
            Assert.Equal(new Point(100, 100), rest.Center);
            Assert.False(new PNMLUnOverlapWithRest().Applies(sel));
        }

        [Fact]
        public void SpringStepPullsLinkedNodesTowardsTheIdealDistance()
        {
            var doc = Chain(out var p1, out var t, out var p2);
            p2.Center = new Point(400, 0);
            var lone = doc.P(1000, 0);
            var step = new PNMLSpringStep(100, 0.5F);
            step.Apply(doc.ContentAsSelection);
            // p1 does not move.
            Assert.Equal(new Point(0, 0), p1.Center);
            // t goes first: pushed right by half of p2's excess 200, then p2 pulled left by half of its 100
            Assert.Equal(new Point(200, 0), t.Center);
            Assert.Equal(new Point(350, 0), p2.Center);
            // lone has no arcs, so no spring acts on it.
            Assert.Equal(new Point(1000, 0), lone.Center);
        }
    }
}
