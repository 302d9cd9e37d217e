/*
 * Tests mouse editing on the diagram editor, with each fact run inside WithNet. WithNet takes the
 * shared Editor fixture's net, sets the Options (all automatic adjustments off except overlap
 * fixing), runs the test body and then sets the options again in a finally block. The facts drive
 * the editor with clicks, drags, dropped drag data, menu items and panel commands through the
 * Canvas helpers. They then read the net back, by node name or through the current selection copy,
 * and assert on centres, counts, arcs and which nodes are selected. Because of the xunit
 * collection attribute, these facts share the fixture with the other "editor" classes and do not
 * run in parallel with them.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using PNML;
using Velvonix.UserControls;
using Xunit;

namespace Velvonix.Tests
{
    /// <summary>
    /// Editing on the canvas with the mouse, on the test net p1 (50,50) -> t (100,50) -> p2 (150,50).
    /// </summary>
    [Collection("editor")]
    public class CanvasTests
    {
        /// <summary>
        /// The collection fixture that xunit injects; every fact here and in LayoutAndPropertyTests
        /// goes through its WithNet.
        /// </summary>
        readonly Editor _editor;
        public CanvasTests(Editor editor) { _editor = editor; }

        /// <summary>Runs <paramref name="body"/> with the Options' automatic adjustments off but fixing overlaps.</summary>
        internal void WithNet(Action<MainForm, DiagramPanel, DiagramEditor> body)
        {
            // Overlap fixing is the only adjustment left on, so a node dropped onto another is
            // pushed off it rather than merged or snapped, as the first step of
            // TheOptionsFixOverlaps... checks.
            _editor.WithNet((main, panel, editor) =>
            {
                Canvas.Option(main, "Merge node under pointer automatically", false);
                Canvas.Option(main, "Replace node under pointer with workflow automatically", false);
                Canvas.Option(main, "Snap to grid automatically", false);
                Canvas.Option(main, "Select block contents automatically", false);
                Canvas.Option(main, "Nodes are resizable", false);
                Canvas.Option(main, "Fix overlaps automatically", true);
                Canvas.Option(main, "Center to diagram automatically", false);
                Canvas.Option(main, "Scale to diagram automatically", false);
                // The body runs inside try so the options are set back even when an assertion
                // inside it throws.
                try { body(main, panel, editor); }
                finally
                {
                    // The finally leaves merge and replace on, overlap fixing on, and snapping,
                    // block selection and resizing off; centring and scaling are not set here, so
                    // a test that turns them on must turn them off itself.
                    Canvas.Option(main, "Merge node under pointer automatically", true);
                    Canvas.Option(main, "Replace node under pointer with workflow automatically", true);
                    Canvas.Option(main, "Fix overlaps automatically", true);
                    Canvas.Option(main, "Snap to grid automatically", false);
                    Canvas.Option(main, "Select block contents automatically", false);
                    Canvas.Option(main, "Nodes are resizable", false);
                }
            });
        }

        [Fact]
        public void EachBuildingBlockDraggedFromTheSidePanelIsDroppedWhereTheMouseIs()
        {
            WithNet((main, panel, editor) =>
            {
                // Single fails if the form holds no stencil viewer or more than one.
                var stencil = Editor.All(main).OfType<BririBex.UserControls.DiagramStencilViewer>().Single();
                // A place, a transition, a block and a comment.
                var x = 0;
                // Each iteration drops one stencil item 80 pixels right of the last (x = 80, 160,
                // 240, ...), so a drop never lands on a node dropped before it.
                foreach (var item in Canvas.List(stencil.SelectionCopy().Net.ContentAsSelection.Nodes))
                {
                    x += 80;
                    // Clicking the item in the stencil selects it, so SelectionCopy then yields a
                    // one-node document, which the next assert checks by type.
                    Canvas.Click(stencil, item.Center.X, item.Center.Y);
                    var block = stencil.SelectionCopy().AsDocument;
                    Assert.Equal(item.GetType(), Canvas.List(block.ContentAsSelection.Nodes).Single().GetType());
                    // The copy is centred on the item and its origins shifted to that centre
                    // before it becomes drag data, and the drop is checked against the node's
                    // centre below.
                    block.Center = item.Center;
                    block.ShiftOriginsToCenter();
                    var data = BririBex.CopyPaste.PNMLDataObject(block);

                    // The drag handlers are protected members of Control, so they are called by
                    // reflection; DragEventArgs carries screen coordinates, so the editor-client
                    // point is mapped with PointToScreen first.
                    Action<string, Point> send = (handler, at) =>
                    {
                        var screen = editor.PointToScreen(at);
                        typeof(Control).GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(editor,
                            new object[] { new DragEventArgs(data, 0, screen.X, screen.Y, DragDropEffects.Copy, DragDropEffects.Copy) });
                    };
                    var before = Canvas.List(editor.SelectionCopy().Net.ContentAsSelection.Nodes).Count(n => n.GetType() == item.GetType());
                    // Enter happens at y 150 but over and drop at y 180; the later range check
                    // (170..190) shows that the drop position, not the enter position, places the
                    // node.
                    send("OnDragEnter", Canvas.Screen(editor, x, 150));
                    send("OnDragOver", Canvas.Screen(editor, x, 180));
                    send("OnDragDrop", Canvas.Screen(editor, x, 180));
                    // Only nodes of the item's type are counted, so the p1, t and p2 already in
                    // the net don't disturb the check; before + 1 requires exactly one new node
                    // per drop.
                    Assert.Equal(before + 1, Canvas.List(editor.SelectionCopy().Net.ContentAsSelection.Nodes).Count(n => n.GetType() == item.GetType()));
                    // After a drop the editor's selection is the dropped node alone; Single fails
                    // otherwise.
                    var dropped = Canvas.List(editor.SelectionCopy().Nodes).Single();
                    Assert.Equal(item.GetType(), dropped.GetType());
                    Assert.InRange(dropped.Center.Y, 170, 190);
                }
            });
        }

        [Fact]
        public void AltClickConnectsTheSelectionToTheClickedNode()
        {
            WithNet((main, panel, editor) =>
            {
                // (150, 50) is p2's centre, so this plain click selects p2 alone.
                Canvas.Click(editor, 150, 50);
                Assert.Equal(new[] { "p2" }, Canvas.Selected(editor));
                // Alt-clicking t joins the selection to it: t's preset goes from {p1} to {p1, p2},
                // and the names are sorted so the order of the preset does not matter.
                Canvas.Click(editor, 100, 50, Keys.Alt);
                var t = Canvas.Node<PNMLTransition>(editor, "t");
                Assert.Equal(new[] { "p1", "p2" }, Canvas.List(t.Preset).Select(n => n.Name).OrderBy(n => n).ToArray());
            });
        }

        [Fact]
        public void DraggingANodeMovesItAndDraggingACornerResizesIt()
        {
            WithNet((main, panel, editor) =>
            {
                // Dragging t's centre 70 pixels down moves it to exactly (100, 120) with no
                // snapping, and leaves t selected.
                Canvas.Drag(editor, 100, 50, 100, 120);
                var t = Canvas.Node<PNMLTransition>(editor, "t");
                Assert.Equal(new Point(100, 120), t.Center);
                Assert.Equal(new[] { "t" }, Canvas.Selected(editor));

                // Resizing is turned on only after the move, so the first drag could only move t.
                Canvas.Option(main, "Nodes are resizable", true);
                var box = editor.SelectionCopy().BoundingBox;
                // The drag starts on the bottom-right corner of the selection's bounding box,
                // which is t's, and pulls it 20 pixels out each way.
                Canvas.Drag(editor, box.Right, box.Bottom, box.Right + 20, box.Bottom + 20);
                // t is looked up again after the drag rather than reusing the node read before it.
                t = Canvas.Node<PNMLTransition>(editor, "t");
                Assert.True(t.Dimension.Width > 30 && t.Dimension.Height > 30, t.Dimension.ToString());
            });
        }

        [Fact]
        public void CtrlDragDuplicatesAndAltDragExtendsWithADualNode()
        {
            WithNet((main, panel, editor) =>
            {
                // t is selected first so the Ctrl-drag below starts on a selected node.
                Canvas.Click(editor, 100, 50);
                // Ctrl-drag copies: the original t stays at (100, 50) and the copy, which becomes
                // the selection, lands at the drop point (100, 150).
                Canvas.Drag(editor, 100, 50, 100, 150, Keys.Control);
                Assert.Equal(2, Canvas.Count<PNMLTransition>(editor));
                Assert.Equal(new Point(100, 50), Canvas.Node<PNMLTransition>(editor, "t").Center);
                var copy = Canvas.List(editor.SelectionCopy().Nodes).Single();
                Assert.Equal(new Point(100, 150), copy.Center);

                Canvas.Click(editor, 150, 50);
                // Alt-drag from place p2 makes a transition at the drop point (200, 50) joined by
                // an arc from p2; the count of 3 is t, its copy and this new transition.
                Canvas.Drag(editor, 150, 50, 200, 50, Keys.Alt);
                Assert.Equal(3, Canvas.Count<PNMLTransition>(editor));
                var dual = Canvas.List(editor.SelectionCopy().Nodes).Single();
                Assert.IsType<PNMLTransition>(dual);
                Assert.Equal(new Point(200, 50), dual.Center);
                Assert.Contains(Canvas.List(editor.SelectionCopy().Net.ContentAsSelection).OfType<PNMLArc>(),
                    a => a.sourceNode.Name == "p2" && a.targetNode.Center == dual.Center);
            });
        }

        [Fact]
        public void DraggingAnArcAddsAPointAndTheMenuRemovesIt()
        {
            WithNet((main, panel, editor) =>
            {
                // The arc from p1 is looked up afresh on each call, so each assert reads the
                // current net.
                Func<PNMLArc> arc = () => Canvas.List(editor.SelectionCopy().Net.ContentAsSelection).OfType<PNMLArc>().Single(a => a.sourceNode.Name == "p1");
                int points = arc().SupportPoints.Count;
                // (75, 50) lies on the arc p1 -> t, halfway between the centres 50 and 100;
                // dragging it to (75, 90) must add one support point at that spot.
                Canvas.Drag(editor, 75, 50, 75, 90);
                Assert.Equal(points + 1, arc().SupportPoints.Count);
                bool there = false;
                foreach (Point q in arc().SupportPoints) there |= q == new Point(75, 90);
                Assert.True(there);

                // Clicking the new point and choosing miRemovePoint from elemMenu must bring the
                // count back to what it was before the drag.
                Canvas.Click(editor, 75, 90);
                Canvas.MenuItem(editor, "elemMenu", "miRemovePoint");
                Assert.Equal(points, arc().SupportPoints.Count);
            });
        }
        [Fact]
        public void TheOptionsFixOverlapsMergeSnapAndSelectBlockContentsAfterADrag()
        {
            WithNet((main, panel, editor) =>
            {
                // p2 is dropped at (108, 55), inside t's area; with overlap fixing on, p2 is moved
                // until t's bounds no longer contain p2's centre.
                Canvas.Drag(editor, 150, 50, 108, 55);
                Assert.False(Canvas.Node<PNMLTransition>(editor, "t").Bounds.Contains(Canvas.Node<PNMLPlace>(editor, "p2").Center));

                // With merge on, dropping p2 onto p1 at (52, 52) merges them, leaving one place;
                // p2 is read again first because overlap fixing moved it.
                Canvas.Option(main, "Merge node under pointer automatically", true);
                var p2 = Canvas.Node<PNMLPlace>(editor, "p2");
                Canvas.Drag(editor, p2.Center.X, p2.Center.Y, 52, 52);
                Assert.Equal(1, Canvas.Count<PNMLPlace>(editor));

                Canvas.Option(main, "Snap to grid automatically", true);
                // (103, 127) is off the grid, so with snapping on t does not stay there; applying
                // Snap afterwards must leave it unmoved, showing the drag had already snapped it.
                Canvas.Drag(editor, 100, 50, 103, 127);
                var snapped = Canvas.Node<PNMLTransition>(editor, "t").Center;
                Assert.NotEqual(new Point(103, 127), snapped);
                panel.Apply("Snap");
                Assert.Equal(snapped, Canvas.Node<PNMLTransition>(editor, "t").Center);

                // All of the net is wrapped in a block and the selection is cleared before block
                // selection is turned on.
                panel.Apply("select all");
                panel.Apply("wrap in block");
                panel.Apply("clear selection");
                Canvas.Option(main, "Select block contents automatically", true);
                var block = Canvas.List(editor.SelectionCopy().Net.ContentAsSelection).OfType<PNMLBlock>().Single();
                // The click lands one pixel inside the block's top-left corner to hit the block
                // and not a node in it; with the option on it selects the block and its two nodes
                // (p1 and t after the merge), so 3.
                Canvas.Click(editor, block.Left + 1, block.Top + 1);
                Assert.Equal(3, Canvas.List(editor.SelectionCopy().Nodes).Count);
            });
        }

        [Fact]
        public void AWorkflowDroppedOnATransitionReplacesItWhenTheOptionIsOn()
        {
            // Arguments come in groups of four (kind, name, x, y), giving six nodes: the usual
            // three on y 50 and t2, p3, t3 on y 150.
            var path = Canvas.NetFile("p", "p1", 50, 50, "t", "t", 100, 50, "p", "p2", 150, 50,
                "T", "t2", 100, 150, "p", "p3", 150, 150, "t", "t3", 200, 150);
            WithNet((main, panel, editor) =>
            {
                // The file is queued for the next open and then reopened, replacing the fixture's
                // net.
                panel.SetNextFileToOpen(path);
                panel.Apply("reopen");
                Canvas.Option(main, "Replace node under pointer with workflow automatically", true);
                Canvas.Click(editor, 100, 150);
                panel.Apply("select components");
                // t2's components are dragged so t2 lands at (100, 52), over t; with replacement
                // on, t is gone and p1 now feeds t2 alone.
                Canvas.Drag(editor, 100, 150, 100, 52);
                Assert.Null(Canvas.Node<PNMLTransition>(editor, "t"));
                Assert.Equal(new[] { "t2" }, Canvas.List(Canvas.Node<PNMLPlace>(editor, "p1").Postset).Select(n => n.Name));
            });
        }

        [Fact]
        public void CenterAndScaleToTheDiagramAutomatically()
        {
            WithNet((main, panel, editor) =>
            {
                Canvas.Option(main, "Center to diagram automatically", true);
                Canvas.Option(main, "Scale to diagram automatically", true);
                float scale = editor.DiagramScale;
                // Dragging p2 down to y 400 makes the diagram taller; with both options on the
                // view zooms out, and "center" no longer applies because the view is already
                // centred.
                Canvas.Drag(editor, 150, 50, 150, 400);
                Assert.False(panel.Applies("center"));
                Assert.True(editor.DiagramScale < scale);
                // Both options are turned off again here because WithNet's finally does not set
                // them.
                Canvas.Option(main, "Center to diagram automatically", false);
                Canvas.Option(main, "Scale to diagram automatically", false);
            });
        }

        [Fact]
        public void SelectAllComponentsMembersAndClear()
        {
            WithNet((main, panel, editor) =>
            {
                panel.Apply("select all");
                // Selected gives the selected names in the order p1, p2, t, which the asserts here
                // rely on.
                Assert.Equal(new[] { "p1", "p2", "t" }, Canvas.Selected(editor));
                panel.Apply("clear selection");
                Assert.Empty(Canvas.Selected(editor));
                // After clicking p1, "select components" widens the selection to everything joined
                // to it: all three nodes.
                Canvas.Click(editor, 50, 50);
                panel.Apply("select components");
                Assert.Equal(new[] { "p1", "p2", "t" }, Canvas.Selected(editor));

                panel.Apply("wrap in block");
                panel.Apply("clear selection");
                var block = Canvas.List(editor.SelectionCopy().Net.ContentAsSelection).OfType<PNMLBlock>().Single();
                // With block selection off, a click inside the block's corner selects the block
                // alone; "select members" then adds p1, p2 and t, giving 4.
                Canvas.Click(editor, block.Left + 1, block.Top + 1);
                Assert.Single(Canvas.List(editor.SelectionCopy().Nodes));
                panel.Apply("select members");
                Assert.Equal(4, Canvas.List(editor.SelectionCopy().Nodes).Count);
            });
        }
    }
}
