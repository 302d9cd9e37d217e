/*
 * Drives the editor's token game through its own controls and checks the outcome on the net as the
 * run shows it. Each test opens a small net through Menus and sets node options through context
 * menus. It sets run options either through MainForm menu items read by reflection or through the
 * side panel. It then switches the side panel to a manual or automatic run and fires or starts it.
 * Every test switches the mode back to editing in a finally block and undoes the options it
 * changed, because the Editor instance is shared by the "editor" collection.
 */
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using PNML;
using Velvonix.UserControls;
using Xunit;

namespace Velvonix.Tests
{
    /// <summary>The manual run as the side panel and the Options menu set it up.</summary>
    [Collection("editor")]
    public class TokenGameTests
    {
        readonly Editor _editor;
        /// <summary>
        /// The same Editor is handed to every test of the collection, so no test may leave a mode
        /// or option changed.
        /// </summary>
        public TokenGameTests(Editor editor) { _editor = editor; }

        [Fact]
        public void ATimelessManualRunFiresATimedTransitionAndStepsBackAndForward()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                Menus.Open(panel, "p1*>t t>p2");
                // t is made timed in the editor so that the run below can show the timeless option
                // dropping that timing.
                Menus.Choose(editor, Menus.Node(editor, "t"), "timed");
                // The option item is a private MainForm field; it is switched on only if it is
                // off, and was keeps the old state for the finally block.
                var timeless = (MenuItem)typeof(MainForm).GetField("miInteractiveTokenGameIsTimeless", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(main);
                bool was = timeless.Checked;
                if (!was) timeless.PerformClick();
                var side = Editor.All(main).OfType<VelvonixSidePanel>().Single();
                try
                {
                    side.Mode.SetValue(InterfaceMode.handGaming);
                    var player = Editor.All(panel).OfType<BririBex.UserControls.DiagramManualPlayer>().Single();
                    // t is read from the player's viewer, not the editor's: under the timeless
                    // option it is untimed there although it is timed in the editor.
                    Assert.False(((PNMLTransition)Menus.Node(player, "t")).IsTimed);
                    // A single left mouse-down on an enabled transition fires it in a manual run,
                    // moving p1's one token through t into p2.
                    Menus.Mouse(player, "OnMouseDown", Menus.At(Menus.Node(player, "t")), MouseButtons.Left, 1);
                    System.Func<int> p2 = () => ((PNMLPlace)Menus.Node(player, "p2")).Marking.Count;
                    Assert.Equal(1, p2());
                    Editor.Press(main, "undo");
                    Assert.Equal(0, p2());
                    // That firing was the only step, so once it is undone there is nothing left to
                    // undo.
                    Assert.False(Editor.Button(main, "undo").Enabled);
                    Editor.Press(main, "redo");
                    Assert.Equal(1, p2());
                }
                finally
                {
                    side.Mode.SetValue(InterfaceMode.editing);
                    // Clicked again only if this test switched it on, restoring the user's
                    // setting.
                    if (!was) timeless.PerformClick();
                }
            });
        }
    
        [Fact]
        public void AManualRunIsFifoUnlessTheOptionSaysNonFifo()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // a case in p1 is older than the next case of the emitter e
                Menus.Open(panel, "e>p1 p1>a");
                // Making p1 case sensitive makes e an emitter, so its tokens in p1 are cases.
                Menus.Choose(editor, Menus.Node(editor, "p1"), "case sensitive");
                var nonFifo = (MenuItem)typeof(MainForm).GetField("miInteractiveTokenGameIsNonFifo", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(main);
                bool was = nonFifo.Checked;
                // Switched off so that the run starts FIFO.
                if (was) nonFifo.PerformClick();
                var side = Editor.All(main).OfType<VelvonixSidePanel>().Single();
                try
                {
                    side.Mode.SetValue(InterfaceMode.handGaming);
                    var player = Editor.All(panel).OfType<BririBex.UserControls.DiagramManualPlayer>().Single();
                    System.Func<int> p1 = () => ((PNMLPlace)Menus.Node(player, "p1")).Marking.Count;
                    System.Action fireE = () => Menus.Mouse(player, "OnMouseDown", Menus.At(Menus.Node(player, "e")), MouseButtons.Left, 1);
                    // Under FIFO, e's second firing adds no case while the older one waits in p1,
                    // so p1 holds one token after two clicks.
                    fireE();
                    fireE();
                    Assert.Equal(1, p1());
                    // The option takes effect during the running game: the next firing of e adds a
                    // second case.
                    nonFifo.PerformClick();
                    Assert.True(nonFifo.Checked);
                    fireE();
                    Assert.Equal(2, p1());
                }
                finally
                {
                    side.Mode.SetValue(InterfaceMode.editing);
                    // Clicked only when the state differs from was, since the option ends on here
                    // but may have started either way.
                    if (nonFifo.Checked != was) nonFifo.PerformClick();
                }
            });
        }

        [Fact]
        public void AManualRunFiresATaskPickedFromItsRolesList()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // The net is built in code rather than opened from a spec so that a role with an
                // actor can be put on t first.
                var doc = new PNMLDocument();
                var t = (PNMLTransition)Menus.Build(doc, "p1*>t t>p2")["t"];
                var clerk = new PNMLRole("clerk", doc, "r1");
                clerk.AddActor("ann");
                t.AddRole(clerk);
                Menus.Open(panel, doc);
                var side = Editor.All(main).OfType<VelvonixSidePanel>().Single();
                try
                {
                    side.Mode.SetValue(InterfaceMode.handGaming);
                    var player = Editor.All(panel).OfType<BririBex.UserControls.DiagramManualPlayer>().Single();
                    // For a transition with a role, the manual run shows exactly one visible
                    // RoleFire box, titled with the role's name and listing its tasks.
                    var box = Editor.All(panel).OfType<BririBex.UserControls.RoleFire>().Single(b => b.Visible);
                    Assert.Equal("clerk", Editor.All(box).OfType<GroupBox>().Single().Text);
                    var tasks = Editor.All(box).OfType<ListBox>().Single();
                    Assert.Single(tasks.Items);
                    // Selecting the one task fires t without any mouse click on the net: p1's
                    // token moves to p2.
                    tasks.SelectedIndex = 0;
                    Assert.Equal(0, ((PNMLPlace)Menus.Node(player, "p1")).Marking.Count);
                    Assert.Equal(1, ((PNMLPlace)Menus.Node(player, "p2")).Marking.Count);
                }
                finally
                {
                    side.Mode.SetValue(InterfaceMode.editing);
                }
            });
        }

        [Fact]
        public void AnAutomaticRunOfAnEmitterStopsByItselfAtTheSidePanelsLimitOfGeneratedCases()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // only cased tokens of an emitter (an output place that is case sensitive) are generated cases
                Menus.Open(panel, "t>p1");
                Menus.Choose(editor, Menus.Node(editor, "p1"), "case sensitive");
                var side = Editor.All(main).OfType<VelvonixSidePanel>().Single();
                // The limit counts only while IsDefined is true; the finally block clears it
                // again.
                side.MaxNrCasesGenerated.Value = 3;
                side.MaxNrCasesGenerated.IsDefined = true;
                try
                {
                    side.Mode.SetValue(InterfaceMode.autoGaming);
                    panel.Apply("Start");
                    // Waits up to about five seconds (100 times 50 ms), pumping messages so the
                    // run can proceed, until Stop no longer applies.
                    for (int i = 0; i < 100 && panel.Applies("Stop"); i++) { Application.DoEvents(); System.Threading.Thread.Sleep(50); }
                    Assert.False(panel.Applies("Stop"));
                    var run = Editor.All(panel).OfType<DiagramAutoPlayer>().Single();
                    // Only cased tokens count, so three generated cases leave exactly three tokens
                    // in p1.
                    Assert.Equal(3, ((PNMLPlace)Menus.Node(run, "p1")).Marking.Count);
                    // A run ended by the limit cannot be started again.
                    Assert.False(panel.Applies("Start"));
                }
                finally
                {
                    side.Mode.SetValue(InterfaceMode.editing);
                    side.MaxNrCasesGenerated.IsDefined = false;
                }
            });
        }

        [Fact]
        public void AFixedStartOfAGeneratorRunsUntilStoppedAndShowsItsReport()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // p1 is not case sensitive here, so no case limit stops the generator; only Stop
                // does.
                Menus.Open(panel, "t>p1");
                var side = Editor.All(main).OfType<VelvonixSidePanel>().Single();
                try
                {
                    side.Mode.SetValue(InterfaceMode.autoGaming);
                    Editor.Press(main, "StartFixed");
                    // Lets the run go for about half a second with the message loop pumped.
                    for (int i = 0; i < 10; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(50); }
                    Editor.Press(main, "Stop");
                    for (int i = 0; i < 100 && panel.Applies("Stop"); i++) { Application.DoEvents(); System.Threading.Thread.Sleep(50); }
                    Assert.False(Editor.Button(main, "Stop").Enabled);
                    // a fixed run is resumed as a fixed run only
                    Assert.True(Editor.Button(main, "StartFixed").Enabled);
                    Assert.False(Editor.Button(main, "Start").Enabled);
                    var run = Editor.All(panel).OfType<DiagramAutoPlayer>().Single();
                    // The run is read from the auto player's own viewer.
                    Assert.True(((PNMLPlace)Menus.Node(run, "p1")).Marking.Count > 0);

                    // Switching the view to the report makes the auto game panel report; the
                    // switch is put back afterwards.
                    Editor.All(panel).OfType<AutoGameViewSwitch>().Single().ViewingReport = true;
                    Assert.True(Editor.All(panel).OfType<DiagramAutoGamePanel>().Single().Reporting);
                    Editor.All(panel).OfType<AutoGameViewSwitch>().Single().ViewingReport = false;
                }
                finally
                {
                    side.Mode.SetValue(InterfaceMode.editing);
                }
            });
        }
    }
}
