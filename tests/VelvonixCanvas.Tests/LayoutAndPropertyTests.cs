/*
 * Tests the Edit menu's layout commands and the property dialogs of transitions, arcs and blocks.
 * The private WithNet writes a three-node net to a file at the centres a test gives, and reopens
 * it inside CanvasTests.WithNet so the same option setup applies. It then turns overlap fixing
 * off, selects everything and passes the body a lookup that finds a node by name in the current
 * net on each call. Dialogs are answered through Editor.Answering: the first callback opens the
 * dialog, and the second sets one named field and presses OK through Ok. Double-clicks and key
 * presses reach the editor's protected handlers by reflection.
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
    /// The Edit menu's layout commands and the property dialogs of transitions, arcs and blocks.
    /// </summary>
    [Collection("editor")]
    public class LayoutAndPropertyTests
    {
        /// <summary>
        /// Same collection fixture as in CanvasTests; passed on to a new CanvasTests to reuse its
        /// option setup.
        /// </summary>
        readonly Editor _editor;
        public LayoutAndPropertyTests(Editor editor) { _editor = editor; }

        /// <summary>Opens the net p1 -> t -> p2 at the given centres and selects all of it.</summary>
        void WithNet(Point p1, Point t, Point p2, Action<DiagramPanel, DiagramEditor, Func<string, PNMLNode>> body)
        {
            // Groups of four (kind, name, x, y); the file holds only nodes, placed at the three
            // given centres.
            var path = Canvas.NetFile("p", "p1", p1.X, p1.Y, "t", "t", t.X, t.Y, "p", "p2", p2.X, p2.Y);
            new CanvasTests(_editor).WithNet((main, panel, editor) =>
            {
                panel.SetNextFileToOpen(path);
                panel.Apply("reopen");
                // Overlap fixing is turned off after the reopen so that nodes placed on top of
                // each other, as in SnapToGridAndFixOverlapsFromTheMenu, stay that way until
                // "unoverlap" is applied.
                Canvas.Option(main, "Fix overlaps automatically", false);
                panel.Apply("select all");
                // The lookup runs each time it is called, so after a command it returns the node
                // from the current net and not a node read earlier.
                body(panel, editor, name => Canvas.List(editor.SelectionCopy().Net.ContentAsSelection).OfType<PNMLNode>().Single(n => n.Name == name));
            });
        }

        [Fact]
        public void AlignAndDistributeLineTheNodesUpEvenly()
        {
            // Centres p1 (50,50), t (70,90), p2 (150,60). HAlign gives all three the same y;
            // HDistr spaces them evenly between the outer x values 50 and 150, so t goes to x 100;
            // VAlign then gives them the same x.
            WithNet(new Point(50, 50), new Point(70, 90), new Point(150, 60), (panel, editor, node) =>
            {
                panel.Apply("HAlign");
                Assert.Equal(node("p1").Center.Y, node("t").Center.Y);
                Assert.Equal(node("p1").Center.Y, node("p2").Center.Y);
                panel.Apply("HDistr");
                Assert.Equal(100, node("t").Center.X);
                panel.Apply("VAlign");
                Assert.Equal(node("p1").Center.X, node("p2").Center.X);
            });
        }

        [Fact]
        public void FlipRotateAndSpringStepMoveTheNodes()
        {
            WithNet(new Point(50, 50), new Point(100, 50), new Point(150, 50), (panel, editor, node) =>
            {
                // HFlip mirrors about the middle x 100: p1 goes 50 -> 150 and p2 goes 150 -> 50,
                // with a range of ±1 for rounding.
                panel.Apply("HFlip");
                Assert.InRange(node("p1").Center.X, 149, 151);
                Assert.InRange(node("p2").Center.X, 49, 51);
                // RRotate turns the horizontal line vertical: p1 and p2 share an x and end about
                // 100 apart in y, as they were in x.
                panel.Apply("RRotate");
                Assert.Equal(node("p1").Center.X, node("p2").Center.X);
                Assert.InRange(Math.Abs(node("p1").Center.Y - node("p2").Center.Y), 99, 101);

                // The period key is sent through the protected OnKeyDown; the assert only requires
                // that p1 and t end further apart vertically than before.
                int before = Math.Abs(node("p1").Center.Y - node("t").Center.Y);
                typeof(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(editor, new object[] { new KeyEventArgs(Keys.OemPeriod) });
                Assert.True(Math.Abs(node("p1").Center.Y - node("t").Center.Y) > before);
            });
        }

        [Fact]
        public void SnapToGridAndFixOverlapsFromTheMenu()
        {
            // p2 at (105, 55) starts with its centre inside t, which the first assert checks.
            WithNet(new Point(50, 50), new Point(100, 50), new Point(105, 55), (panel, editor, node) =>
            {
                // Fixed means that neither centre lies properly inside the other node.
                Func<PNMLNode, PNMLNode, bool> inside = (a, b) => b.Center.X > a.Left && b.Center.X < a.Right && b.Center.Y > a.Top && b.Center.Y < a.Bottom;
                // inside uses strict comparisons, so a centre lying exactly on the other node's
                // edge counts as outside.
                Assert.True(inside(node("t"), node("p2")));
                panel.Apply("unoverlap");
                Assert.False(inside(node("t"), node("p2")) || inside(node("p2"), node("t")));

                // After snapping, p1 is selected alone by clicking its snapped centre, so the
                // arrow key below moves only p1.
                panel.Apply("Snap");
                var snapped = node("p1").Center;
                panel.Apply("clear selection");
                Canvas.Click(editor, snapped.X, snapped.Y);
                Assert.Equal(new[] { "p1" }, Canvas.Selected(editor));
                // The Right key moves the selection by exactly one pixel, and a second Snap brings
                // p1 back to the snapped point.
                typeof(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(editor, new object[] { new KeyEventArgs(Keys.Right) });
                Assert.Equal(snapped.X + 1, node("p1").Center.X);
                panel.Apply("Snap");
                Assert.Equal(snapped, node("p1").Center);
            });
        }

        /// <summary>
        /// Finds the control by Name and sets it, then presses the button labelled OK; Single
        /// throws if the name or the OK button is missing or appears twice.
        /// </summary>
        static void Ok(Form f, string field, Action<Control> set)
        {
            set(Editor.All(f).Single(c => c.Name == field));
            Editor.All(f).OfType<Button>().Single(b => b.Text == "OK").PerformClick();
        }

        /// <summary>
        /// Sends one mouse-down with a click count of 2, which the editor takes as a double-click;
        /// no mouse-up is sent.
        /// </summary>
        static void DoubleClick(DiagramEditor editor, float x, float y)
        {
            var at = Canvas.Screen(editor, x, y);
            typeof(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(editor, new object[] { new MouseEventArgs(MouseButtons.Left, 2, at.X, at.Y, 0) });
        }

        [Fact]
        public void TransitionArcAndBlockPropertiesAreKeptOnOk()
        {
            WithNet(new Point(50, 50), new Point(100, 50), new Point(150, 50), (panel, editor, node) =>
            {
                // node gives copies: the form, which no box shows, is set on the shown net's transition.
                var shown = (IPNMLSelection)typeof(BririBex.UserControls.DiagramViewer)
                    .GetProperty("Selection", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(editor);
                // t is taken from the shown net, reached by reflection on the viewer's non-public
                // Selection, so the Form set on it is the one the dialog will see.
                var t = Canvas.List(shown.Net.ContentAsSelection).OfType<PNMLTransition>().Single();
                t.Form = "invoice";
                // Double-clicking t at (100, 50) opens its dialog; after renaming to "task" on OK,
                // the Form set above must survive.
                Editor.Answering<transitionProperties>(() => DoubleClick(editor, 100, 50), f =>
                    Ok(f, "tbName", c => c.Text = "task"));
                Assert.Equal("task", t.Name);
                Assert.Equal("invoice", t.Form);

                // (75, 50) is the midpoint of the arc p1 -> t, so the double-click opens that
                // arc's dialog.
                Editor.Answering<arcProperties>(() => DoubleClick(editor, 75, 50), f =>
                    Ok(f, "nudTokensConsumed", c => ((NumericUpDown)c).Value = 2));
                var arc = Canvas.List(editor.SelectionCopy().Net.ContentAsSelection).OfType<PNMLArc>().Single(a => a.sourceNode.Name == "p1");
                Assert.Equal(2, arc.NrTokensConsumed);

                panel.Apply("select all");
                panel.Apply("wrap in block");
                var block = Canvas.List(editor.SelectionCopy().Net.ContentAsSelection).OfType<PNMLBlock>().Single();
                // One pixel inside the block's corner hits the block and not a node it wraps.
                Editor.Answering<BlockProperties>(() => DoubleClick(editor, block.Left + 1, block.Top + 1), f =>
                    Ok(f, "tbName", c => c.Text = "stage"));
                Assert.Equal("stage", Canvas.List(editor.SelectionCopy().Net.ContentAsSelection).OfType<PNMLBlock>().Single().Name);
            });
        }

        [Fact]
        public void FixedCostAndWeightTypedInTheAdvancedTabAreSavedWithTheNet()
        {
            // Temp path where the net is saved and from which it is read back.
            var saved = Editor.Temp("saved.pnml");
            WithNet(new Point(50, 50), new Point(100, 50), new Point(150, 50), (panel, editor, node) =>
            {
                Editor.Answering<transitionProperties>(() => DoubleClick(editor, 100, 50), f =>
                {
                    // The Advanced tab is selected first, then each of the two boxes has its
                    // screen rectangle mapped into the page's client area and must lie wholly
                    // inside it.
                    var page = Editor.All(f).OfType<TabPage>().Single(p => p.Text == "Advanced");
                    ((TabControl)page.Parent).SelectedTab = page;
                    foreach (var box in Editor.All(page).Where(c => c.Name == "tbCostFixed" || c.Name == "tbWeight"))
                        Assert.True(page.ClientRectangle.Contains(page.RectangleToClient(box.RectangleToScreen(box.ClientRectangle))), box.Name + " is outside the tab");
                    Editor.All(page).Single(c => c.Name == "tbCostFixed").Text = "2.5";
                    Ok(f, "tbWeight", c => c.Text = "3");
                });
                // "save" opens a file dialog, which Answering fills with the temp path.
                Editor.Answering(() => panel.Apply("save"), saved);
                // "new" empties the editor before the saved file is reopened, so the values read
                // next can only come from the file.
                panel.Apply("new");
                panel.SetNextFileToOpen(saved);
                panel.Apply("reopen");
                var t = (PNMLTransition)node("t");
                // The texts "2.5" and "3" must come back as the transition's fixed cost and
                // weight.
                Assert.Equal(2.5, t.ProcessingCostFixed);
                Assert.Equal(3, t.Weight);
            });
        }
    }
}
