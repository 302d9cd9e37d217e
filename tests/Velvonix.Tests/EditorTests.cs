/*
 * Drives the shared running editor through its find, property, role, comment, subnet, manual-run,
 * automatic-run and command-bar jobs. Each test runs inside Editor.WithNet, so it starts on the
 * editor's thread with a freshly opened p1 -> t -> p2 net and the side panel set back to editing
 * mode. Dialogs are answered by Editor.Answering<T>, whose timer finds the shown form and fills it
 * in while the call that opened it is still waiting. Mouse clicks and bar buttons are raised by
 * calling protected handlers such as OnMouseDown and OnButtonClick through reflection, so no real
 * input is needed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using PNML;
using Velvonix.UserControls;
using Xunit;

namespace Velvonix.Tests
{
    /// <summary>
    /// Jobs of the running editor that go through the classes written for it: the command bars,
    /// the find dialog and the property dialog.
    /// </summary>
    [Collection("editor")]
    public class EditorTests
    {
        /// <summary>
        /// The one editor shared by every test of the "editor" collection, handed in by xUnit
        /// through the collection fixture.
        /// </summary>
        readonly Editor _editor;
        public EditorTests(Editor editor) { _editor = editor; }

        /// <summary>
        /// Names of the elements in the editor's current selection, sorted so that a check does not
        /// depend on the order the selection lists them in.
        /// </summary>
        static List<string> Selected(DiagramEditor editor)
        {
            var names = new List<string>();
            foreach (PNMLElement e in editor.SelectionCopy()) names.Add(e.Name);
            names.Sort();
            return names;
        }

        [Fact]
        public void FindSelectsTheElementsWhoseNameContainsTheText()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // Nothing is selected in the freshly opened net, so this also shows that find is
                // offered with an empty selection.
                Assert.True(panel.Applies("find"));
                Editor.Answering<SearchElementForm>(() => panel.Apply("find"), f =>
                {
                    // The text is upper case while the place is named "p1", so the check shows the
                    // match ignores case. Only p1 is expected to be selected, not p2 or t.
                    f.SearchText = "P1";
                    Editor.All(f).OfType<Button>().Single(b => b.Text == "Find").PerformClick();
                });
                Assert.Equal(new[] { "p1" }, Selected(editor));
            });
        }

        [Fact]
        public void NetPropertiesDialogRenamesTheNetOnOkOnlyAndTheNameIsSavedAndOpened()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // A left-button MouseEventArgs with a click count of 2 at (2, 2) stands in for a
                // double-click on empty canvas, which opens the net's own property dialog.
                Action doubleClickOnCanvas = () =>
                    typeof(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic | BindingFlags.Instance)
                        .Invoke(editor, new object[] { new MouseEventArgs(MouseButtons.Left, 2, 2, 2, 0) });
                Action<netProperties, string, string> answer = (f, name, button) =>
                {
                    // The document title is empty here, which leaves nothing after "document " in
                    // the caption.
                    Assert.Equal("Properties of document ", f.Text);
                    Editor.All(f).OfType<TextBox>().Single(t => t.Name == "tbName").Text = name;
                    Editor.All(f).OfType<Button>().Single(b => b.Text == button).PerformClick();
                };
                // Cancel must discard the typed name, so the net keeps the empty name it was
                // opened with. The OK round that follows must apply the name.
                Editor.Answering<netProperties>(doubleClickOnCanvas, f => answer(f, "not this", "Cancel"));
                Assert.Equal("", editor.SelectionCopy().Net.Name);
                Editor.Answering<netProperties>(doubleClickOnCanvas, f => answer(f, "renamed", "OK"));
                Assert.Equal("renamed", editor.SelectionCopy().Net.Name);
                // The name is then saved to a new file, and that file is reopened after "new" to
                // show the name is written to the file and read back.
                var saved = Editor.Temp("named.pnml");
                Editor.Answering(() => panel.Apply("save"), saved);
                panel.Apply("new");
                panel.SetNextFileToOpen(saved);
                panel.Apply("reopen");
                Assert.Equal("renamed", editor.SelectionCopy().Net.Name);
            });
        }

        [Fact]
        public void PlacePropertiesFromADoubleClickRenameThePlace()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // Maps the place's net position (50, 50), where NetFile put p1, through the
                // viewer's private pnmlToMe method. The result is the control point at which the
                // double-click is raised.
                var toScreen = typeof(BririBex.UserControls.DiagramViewer).GetMethod("pnmlToMe", BindingFlags.NonPublic | BindingFlags.Instance, null, new[] { typeof(System.Drawing.PointF) }, null);
                var at = (System.Drawing.PointF)toScreen.Invoke(editor, new object[] { new System.Drawing.PointF(50, 50) });
                Editor.Answering<placeProperties>(() =>
                    typeof(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic | BindingFlags.Instance)
                        .Invoke(editor, new object[] { new MouseEventArgs(MouseButtons.Left, 2, (int)at.X, (int)at.Y, 0) }),
                    f =>
                    {
                        Assert.Equal("Properties of place p1", f.Text);
                        Editor.All(f).OfType<TextBox>().Single(t => t.Name == "tbName").Text = "start";
                        Editor.All(f).OfType<Button>().Single(b => b.Text == "OK").PerformClick();
                    });
                // The renamed p1 sorts after p2, so the expected list is p2 then start.
                Assert.Equal(new[] { "p2", "start" }, Editor.Places(editor));
            });
        }

        [Fact]
        public void AManualRunFiresAClickedTransitionAndStepsBackFromItsBar()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // Selecting all and adding a token gives p1 and p2 one token each before the side
                // panel switches to hand gaming.
                panel.Apply("select all");
                panel.Apply("add token");
                Editor.All(main).OfType<VelvonixSidePanel>().Single().Mode.SetValue(InterfaceMode.handGaming);
                var player = Editor.All(panel).OfType<BririBex.UserControls.DiagramManualPlayer>().Single();
                // Counts the tokens of the named place in the player's own net, or gives -1 when
                // no place has that name.
                Func<string, int> tokens = name =>
                {
                    foreach (PNMLPlace p in player.SelectionCopy().Net.Document.AllPlaces()) if (p.Name == name) return p.Marking.Count;
                    return -1;
                };
                var toScreen = typeof(BririBex.UserControls.DiagramViewer).GetMethod("pnmlToMe", BindingFlags.NonPublic | BindingFlags.Instance, null, new[] { typeof(System.Drawing.PointF) }, null);
                // (100, 50) is where NetFile put transition t. A single click there fires it: one
                // token leaves p1 and one joins p2, so the counts go from 1 and 1 to 0 and 2.
                var at = (System.Drawing.PointF)toScreen.Invoke(player, new object[] { new System.Drawing.PointF(100, 50) });
                typeof(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(player, new object[] { new MouseEventArgs(MouseButtons.Left, 1, (int)at.X, (int)at.Y, 0) });
                Assert.Equal(0, tokens("p1"));
                Assert.Equal(2, tokens("p2"));

                // The manual game bar is invalidated before its undo button's Enabled is read.
                // Stepping back through that button returns the counts to 1 and 1.
                var bar = Editor.All(panel).OfType<ManualGameCommandBar>().Single();
                bar.Invalidate();
                var back = bar.Buttons.Cast<ToolBarButton>().Single(b => (string)b.Tag == "undo");
                Assert.True(back.Enabled);
                typeof(ToolBar).GetMethod("OnButtonClick", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(bar, new object[] { new ToolBarButtonClickEventArgs(back) });
                Assert.Equal(1, tokens("p1"));
                Assert.Equal(1, tokens("p2"));
            });
        }

        [Fact]
        public void ARoleIsDefinedAndAssignedToATask()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // Reads a private DataTable field of a dialog by name, so rows can be edited the
                // way the dialog's grid would edit them.
                Func<Form, string, System.Data.DataTable> table = (f, field) => (System.Data.DataTable)f.GetType()
                    .GetField(field, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f);
                // Role assignment is not offered before the document has any role.
                Assert.False(panel.Applies("assign roles"));
                Editor.Answering<RoleEditorForm>(() => panel.Apply("edit roles"), f =>
                {
                    var roles = table(f, "dtRoles");
                    foreach (var name in new[] { "clerk", "officer" })
                    {
                        var row = roles.NewRow();
                        row["rolename"] = name;
                        roles.Rows.Add(row);
                    }
                    Editor.All(f).OfType<Button>().Single(b => b.Text == "OK").PerformClick();
                });
                var doc = editor.SelectionCopy().Net.Document;
                // The first role added, clerk, is expected here.
                var clerk = doc.Roles.One;
                Assert.Equal("clerk", clerk.Name);

                Assert.True(panel.Applies("assign roles"));
                Editor.Answering<RoleAssignerForm>(() => panel.Apply("assign roles"), f =>
                {
                    // The net has only the one transition t, so row 0 of the assignment table is
                    // t. The column is keyed by the role's Id.
                    table(f, "dtRoleAssignment").Rows[0][clerk.Id] = true;
                    Editor.All(f).OfType<Button>().Single(b => b.Text == "OK").PerformClick();
                });
                foreach (PNMLTransition t in editor.SelectionCopy().Net.Document.AllTransitions())
                    Assert.Equal("clerk", t.PossibleRoles.One.Name);

                // The grid keeps names unique, so clerk takes officer's name only after officer is renamed.
                Editor.Answering<RoleEditorForm>(() => panel.Apply("edit roles"), f =>
                {
                    // The rows are copied to a list first, so renaming them does not disturb the
                    // collection being searched.
                    var rows = table(f, "dtRoles").Rows.Cast<System.Data.DataRow>().ToList();
                    rows.Single(r => (string)r["rolename"] == "officer")["rolename"] = "boss";
                    rows.Single(r => (string)r["rolename"] == "clerk")["rolename"] = "officer";
                    Editor.All(f).OfType<Button>().Single(b => b.Text == "OK").PerformClick();
                });
                var names = new List<string>();
                foreach (PNMLRole r in editor.SelectionCopy().Net.Document.Roles) names.Add(r.Name);
                // Role names are sorted before comparing, so the order the document keeps roles in
                // does not matter. The transition must now show the new name of the role it was
                // given, which is the former clerk.
                Assert.Equal(new[] { "boss", "officer" }, names.OrderBy(n => n));
                foreach (PNMLTransition t in editor.SelectionCopy().Net.Document.AllTransitions())
                    Assert.Equal("officer", t.PossibleRoles.One.Name);
            });
        }

        /// <summary>
        /// Raises a double-click on the viewer at a point given in net coordinates, mapped through
        /// the private pnmlToMe like the place test does.
        /// </summary>
        static void DoubleClick(BririBex.UserControls.DiagramViewer viewer, float x, float y)
        {
            var toScreen = typeof(BririBex.UserControls.DiagramViewer).GetMethod("pnmlToMe", BindingFlags.NonPublic | BindingFlags.Instance, null, new[] { typeof(System.Drawing.PointF) }, null);
            var at = (System.Drawing.PointF)toScreen.Invoke(viewer, new object[] { new System.Drawing.PointF(x, y) });
            typeof(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(viewer, new object[] { new MouseEventArgs(MouseButtons.Left, 2, (int)at.X, (int)at.Y, 0) });
        }

        [Fact]
        public void TheCommentEditorWritesTextAndSizeToTheComment()
        {
            // A document holding only a comment at (100, 120) is written to its own temp file.
            // WithNet first opens the usual test net, and this file is then opened in its place.
            var doc = new PNMLDocument();
            new PNMLComment(new System.Drawing.Point(100, 120), new System.Drawing.Size(60, 30), doc);
            var text = new System.Text.StringBuilder();
            PNMLIO.PNMLIO.Export(doc, PNMLIO.PNMLIO.XmlStringWriter(text));
            var path = Editor.Temp("comment.pnml");
            System.IO.File.WriteAllText(path, text.ToString());
            _editor.WithNet((main, panel, editor) =>
            {
                panel.SetNextFileToOpen(path);
                panel.Apply("reopen");
                DoubleClick(editor, 100, 120);
                // The dialog is looked up after DoubleClick has returned, with no timer helper, so
                // it is expected to still be open as a non-modal form. Its text and size are read
                // back into the comment when it closes.
                var form = Application.OpenForms.OfType<CommentProperties>().Single();
                Editor.All(form).OfType<TextBox>().Single().Text = "note";
                form.Size = new System.Drawing.Size(200, 100);
                form.Close();
                var comment = (PNMLComment)editor.SelectionCopy().Net.ContentAsSelection.One;
                Assert.Equal("note", comment.Description);
                // The form's actual Width is used rather than the 200 set above, and it is divided
                // by the diagram scale. At a scale of 1.25, for example, a width of 200 gives 160,
                // and 158..162 is accepted to allow for rounding.
                var width = (int)Math.Round(form.Width / editor.DiagramScale);
                Assert.InRange(comment.Dimension.Width, width - 2, width + 2);
            });
        }

        [Fact]
        public void ASubnetIsEnteredByDoubleClickAndLeftUpwards()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // Selecting all and changing to subnet turns the whole net into one page element.
                // Its centre is double-clicked to enter it, and the shown net then holds the two
                // places.
                panel.Apply("select all");
                Assert.True(panel.Applies("change to subnet"));
                panel.Apply("change to subnet");
                var page = editor.SelectionCopy().Net.Document.page.One;
                DoubleClick(editor, page.Center.X, page.Center.Y);
                Assert.Equal(page.Subnet.Id, editor.SelectionCopy().Net.Id);
                Assert.Equal(2, editor.SelectionCopy().Net.place.Count);
                // The handler is invoked directly, with a null sender, to step back up to the
                // document holding the page.
                typeof(DiagramEditor).GetMethod("miUpToReference_Click", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(editor, new object[] { null, EventArgs.Empty });
                Assert.Equal(page.Document.Id, editor.SelectionCopy().Net.Id);
            });
        }

        [Fact]
        public void AnAutomaticRunStartsFromItsBarAndFiresUntilDead()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // With one token on each place, t can fire only once: afterwards p1 is empty and
                // the net is dead, with p2 holding 2.
                panel.Apply("select all");
                panel.Apply("add token");
                Editor.All(main).OfType<VelvonixSidePanel>().Single().Mode.SetValue(InterfaceMode.autoGaming);
                var bar = Editor.All(panel).OfType<AutoGameCommandBar>().Single();
                bar.Invalidate();
                var start = bar.Buttons.Cast<ToolBarButton>().Single(b => (string)b.Tag == "Start");
                Assert.True(start.Enabled);
                typeof(ToolBar).GetMethod("OnButtonClick", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(bar, new object[] { new ToolBarButtonClickEventArgs(start) });
                // Pumps messages for up to 200 rounds of 50 ms, about 10 seconds, so the run can
                // proceed on the UI thread until Stop no longer applies.
                for (int i = 0; i < 200 && panel.Applies("Stop"); i++) { Application.DoEvents(); System.Threading.Thread.Sleep(50); }
                Assert.False(panel.Applies("Stop"));
                var run = Editor.All(panel).OfType<DiagramAutoPlayer>().Single().SelectionCopy().Net.Document;
                foreach (PNMLPlace p in run.AllPlaces()) Assert.Equal(p.Name == "p2" ? 2 : 0, p.Marking.Count);
            });
        }

        [Fact]
        public void CommandBarsShowTheModesCommandsAndApplyThem()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                var edit = Editor.All(panel).OfType<EditCommandBar>().Single();
                var delete = edit.Buttons.Cast<ToolBarButton>().Single(b => (string)b.Tag == "delete");
                var undo = edit.Buttons.Cast<ToolBarButton>().Single(b => (string)b.Tag == "undo");
                // Right after opening, nothing is selected and there is nothing to undo, so both
                // buttons are expected to be disabled.
                edit.Invalidate();
                Assert.False(delete.Enabled);
                Assert.False(undo.Enabled);
                panel.Apply("select all");
                edit.Invalidate();
                Assert.True(delete.Enabled);

                // Clicking delete through the bar with everything selected must empty the net and
                // make undo available.
                typeof(ToolBar).GetMethod("OnButtonClick", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(edit, new object[] { new ToolBarButtonClickEventArgs(delete) });
                Assert.True(editor.SelectionCopy().Net.IsEmpty);
                Assert.True(undo.Enabled);

                Editor.All(main).OfType<VelvonixSidePanel>().Single().Mode.SetValue(InterfaceMode.autoGaming);
                var auto = Editor.All(panel).OfType<AutoGameCommandBar>().Single();
                Assert.True(auto.Visible);
                Assert.False(edit.Visible);
                Assert.Equal(new[] { "Start", "StartFixed", "Stop" }, auto.Buttons.Cast<ToolBarButton>().Select(b => (string)b.Tag));
                // Every button of the automatic bar must be enabled exactly when the panel applies
                // its tagged command.
                foreach (ToolBarButton b in auto.Buttons) Assert.Equal(panel.Applies((string)b.Tag), b.Enabled);
            });
        }
    }
}
