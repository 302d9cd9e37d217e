/*
 * Drives the shared running editor through saving, multi-page files, closing, recent files,
 * dropping, LoLA export and import, image export, clipboard, undo all, zoom, view options and the
 * Help menu. The jobs are mostly run through the panel's command strings or by clicking menu
 * items. File dialogs get their paths from Editor.Answering, and each path lies in a fresh temp
 * folder from Editor.Temp. Tests that flip a shared setting flip it back before they end, because
 * every test of the collection uses the same editor.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using PNML;
using Velvonix.Registry;
using Velvonix.UserControls;
using Xunit;

namespace Velvonix.Tests
{
    /// <summary>
    /// File, export, clipboard, undo, zoom, view and help jobs of the running editor, through the
    /// command strings its menus and bars apply.
    /// </summary>
    [Collection("editor")]
    public class FileAndViewTests
    {
        readonly Editor _editor;
        public FileAndViewTests(Editor editor) { _editor = editor; }

        [Fact]
        public void SaveAsMarksTheNetSavedAndReopensIt()
        {
            var saved = Editor.Temp("saved.pnml");
            _editor.WithNet((main, panel, editor) =>
            {
                panel.Apply("select all");
                // Flipping the selection makes the net unsaved, which the title shows with a
                // trailing " *". After saving, the title must end with the saved path instead.
                panel.Apply("HFlip");
                Assert.EndsWith(" *", main.Text);
                Editor.Answering(() => panel.Apply("save"), saved);
                Assert.EndsWith(" - " + saved, main.Text);
                panel.Apply("new");
                Assert.Empty(Editor.Places(editor));
                panel.SetNextFileToOpen(saved);
                panel.Apply("reopen");
                Assert.Equal(new[] { "p1", "p2" }, Editor.Places(editor));
            });
        }

        [Fact]
        public void TwoPagesAreSavedAsTwoNetsAndOpenAgainAsTwoPages()
        {
            var saved = Editor.Temp("pages.pnml");
            _editor.WithNet((main, panel, editor) =>
            {
                // Built again on each call, so the menu items are looked up fresh after every
                // change.
                Func<MenuItem[]> multi = () => new[] { MenuJobTests.Item(main, "File", "Save (as multiple nets)"),
                    MenuJobTests.Item(main, "File", "Save (as multiple nets) As ...") };
                panel.Apply("select all");
                panel.Apply("change to subnet");
                // With a single page the two multiple-net save items are hidden. Copying and
                // pasting the page makes two pages, and they show.
                Assert.Equal(new[] { false, false }, multi().Select(m => m.Visible));
                panel.Apply("select all");
                panel.Apply("copy");
                panel.Apply("paste");
                Assert.Equal(new[] { true, true }, multi().Select(m => m.Visible));
                // Index 1 is the "As ..." item, whose file dialog gets the saved path. The file
                // must then hold two <net elements.
                Editor.Answering(() => multi()[1].PerformClick(), saved);
                Assert.Equal(2, Regex.Matches(File.ReadAllText(saved), "<net ").Count);
                panel.Apply("new");
                panel.SetNextFileToOpen(saved);
                panel.Apply("reopen");
                Assert.Equal(2, editor.SelectionCopy().Net.Document.page.Count);
                // The places of both pages are listed and sorted, so each name appears twice.
                Assert.Equal(new[] { "p1", "p1", "p2", "p2" }, Editor.Places(editor));
            });
        }

        [Fact]
        public void ClosingWithUnsavedChangesCanBeCancelled()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                panel.Apply("select all");
                // The deletion leaves unsaved changes, so closing asks first. Cancel must keep the
                // window open and leave the net as it was, still empty.
                panel.Apply("delete");
                Editor.Clicking(main.Close, "Cancel");
                Assert.True(main.Visible);
                Assert.Empty(Editor.Places(editor));
            });
        }

        [Fact]
        public void ARecentDocumentAndADroppedFileAreOpened()
        {
            // Each NetFile lies in a folder of its own, so the folder named in the recent entry
            // tells the first file apart from the dropped one.
            var first = Editor.NetFile();
            var dropped = Editor.NetFile();
            _editor.WithNet((main, panel, editor) =>
            {
                panel.SetNextFileToOpen(first);
                panel.Apply("reopen");
                panel.Apply("new");
                var file = main.Menu.MenuItems.Cast<MenuItem>().Single(m => m.Text == "File");
                // Raises the File menu's popup handler so that its recent-documents part is built,
                // as on a real opening of the menu.
                typeof(MenuItem).GetMethod("OnPopup", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(file, new object[] { EventArgs.Empty });
                var items = file.MenuItems.Cast<MenuItem>().ToList();
                var mru = items.FindIndex(m => m.IsParent && m.Text.StartsWith("Recent"));
                // A shown submenu is a visible item, so the separator after it shows too.
                Assert.True(items[mru].Visible && items[mru + 1].Visible);
                var recent = file.MenuItems.Cast<MenuItem>().SelectMany(m => m.MenuItems.Cast<MenuItem>())
                    .First(m => m.Visible && m.Text == "net.pnml in " + Path.GetDirectoryName(first));
                recent.PerformClick();
                Assert.Equal(first, editor.SelectionCopy().Net.Document.FilePath);

                panel.Apply("new");
                // Drops a FileDrop data object naming one file on the editor. It must open that
                // file in place of the empty net.
                typeof(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(editor, new object[] {
                    new DragEventArgs(new DataObject(DataFormats.FileDrop, new[] { dropped }), 0, 10, 10, DragDropEffects.Copy, DragDropEffects.Copy) });
                Assert.Equal(dropped, editor.SelectionCopy().Net.Document.FilePath);
                Assert.Equal(new[] { "p1", "p2" }, Editor.Places(editor));
            });
        }

        [Fact]
        public void ExportToLolaAndImportItBack()
        {
            var lola = Editor.Temp("net.lola");
            _editor.WithNet((main, panel, editor) =>
            {
                Editor.Answering(() => panel.Apply("export"), lola);
                // The exported file must contain the PLACE keyword. Importing it back into a new
                // net must give two places again.
                Assert.Contains("PLACE", File.ReadAllText(lola));
                panel.Apply("new");
                Editor.Answering(() => panel.Apply("import"), lola);
                Assert.Equal(2, Editor.Places(editor).Count);
            });
        }

        [Fact]
        public void ExportAsImageWritesEachFormat()
        {
            // Only the extension differs between these paths. Each one is saved by its own "save
            // as image" call, and every file must exist and not be empty once WithNet has
            // returned.
            var files = new[] { "n.png", "n.bmp", "n.gif", "n.jpg", "n.tif", "n.eps", "n.vdx" }.Select(Editor.Temp).ToArray();
            _editor.WithNet((main, panel, editor) =>
            {
                foreach (var f in files) Editor.Answering(() => panel.Apply("save as image"), f);
            });
            foreach (var f in files) Assert.True(new FileInfo(f).Length > 0, f);
        }

        [Fact]
        public void CopyPasteAndUndoRedoAll()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                panel.Apply("select all");
                panel.Apply("copy");
                panel.Apply("paste");
                // Paste adds copies of p1 and p2, giving four places.
                Assert.Equal(4, Editor.Places(editor).Count);
                panel.Apply("select all");
                panel.Apply("delete");
                Assert.Empty(Editor.Places(editor));
                // Nothing has been undone yet, so "redo all" is not offered.
                Assert.False(panel.Applies("redo all"));
                // "Undo all" goes back past the delete and the paste to the net as it was opened.
                // "Redo all" then repeats both steps, leaving it empty again.
                panel.Apply("undo all");
                Assert.Equal(new[] { "p1", "p2" }, Editor.Places(editor));
                Assert.True(panel.Applies("redo all"));
                panel.Apply("redo all");
                Assert.Empty(Editor.Places(editor));
            });
        }

        [Fact]
        public void ZoomStepsAndAutoZoomToggle()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                var zoom = Globals.General.Settings.zoom;
                // AutoZoom is switched off and the zoom set to 1, so the steps start from a known
                // scale.
                panel.AutoZoom = false;
                zoom.Value = 1;
                panel.Apply("ZoomIn");
                // One zoom step from 1 gives 1.11, both in the setting and in the editor's scale.
                // ZoomOut brings it back to 1.
                Assert.Equal(1.11, zoom.Value, 3);
                Assert.Equal(1.11, editor.DiagramScale, 3);
                panel.Apply("ZoomOut");
                Assert.Equal(1, editor.DiagramScale, 3);
                // The text is taken as a percentage: "150" gives a scale of 1.5.
                Editor.All(panel).OfType<BaseControls.CorrectingDoubleTextBox>().Single().Text = "150";
                Assert.Equal(1.5, editor.DiagramScale, 3);
                bool auto = panel.AutoZoom;
                // Toggled twice, so the shared editor keeps the AutoZoom state it had.
                panel.Apply("AutoZoom?");
                Assert.NotEqual(auto, panel.AutoZoom);
                panel.Apply("AutoZoom?");
            });
        }

        [Fact]
        public void AViewOptionFromTheMenuIsKeptInTheRegistry()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                var view = main.Menu.MenuItems.Cast<MenuItem>().Single(m => m.Text == "View");
                var shadows = view.MenuItems.Cast<MenuItem>().Single(m => m.Text == "Show shadows");
                bool was = shadows.Checked;
                shadows.PerformClick();
                Assert.Equal(!was, shadows.Checked);
                Assert.Equal(!was, PNMLImaging.Features.DrawShadows.Value);
                // The option must reach the imaging feature and also the registry, where it is
                // stored as bool.ToString text, "True" or "False". A second click restores it for
                // the other tests.
                Assert.Equal((!was).ToString(), ObjectByString.Default["drawShadows"]);
                shadows.PerformClick();
            });
        }

        [Fact]
        public void AboutAndTipsOpenAndTheMissingGuideIsDisabled()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                var help = main.Menu.MenuItems.Cast<MenuItem>().Single(m => m.Text == "Help").MenuItems.Cast<MenuItem>().ToList();
                var shown = new List<string>();
                foreach (var item in new[] { "About ...", "Tips ..." })
                {
                    // A fresh timer for each item closes the first dialog shown by the click and
                    // records its type name. It fires while PerformClick is still waiting on that
                    // dialog.
                    var timer = new Timer { Interval = 100 };
                    timer.Tick += (s, e) =>
                    {
                        var f = Application.OpenForms.Cast<Form>().FirstOrDefault(x => !(x is MainForm) && x.Visible);
                        if (f == null) return;
                        timer.Stop();
                        shown.Add(f.GetType().Name);
                        f.Close();
                    };
                    timer.Start();
                    help.Single(m => m.Text == item).PerformClick();
                    timer.Dispose();
                }
                Assert.Equal(new[] { "about", "TipsForm" }, shown);
                // "User guide ..." must be present but disabled.
                Assert.False(help.Single(m => m.Text == "User guide ...").Enabled);
            });
        }

        /// <summary>
        /// Help > About of an editor in a domain of its own, where its exe is the entry assembly as
        /// when it is started: the product's version and build, and the date of the build.
        /// </summary>
        [Fact]
        public void AboutShowsTheProductsVersionAndBuildDate()
        {
            // A separate domain is used with its base at the exe's folder. Inside it a new Editor
            // is started, so the exe is that domain's entry assembly.
            var exe = typeof(MainForm).Assembly.Location;
            var domain = AppDomain.CreateDomain("about", null, new AppDomainSetup { ApplicationBase = Path.GetDirectoryName(exe) });
            domain.DoCallBack(() =>
            {
                var editor = new Editor();
                // The callback captures no locals. The label text comes back through the domain's
                // data slot, which is read before the domain is unloaded.
                editor.Run(main => Editor.Answering<about>(
                    () => main.Menu.MenuItems.Cast<MenuItem>().Single(m => m.Text == "Help").MenuItems.Cast<MenuItem>().Single(m => m.Text == "About ...").PerformClick(),
                    f => { AppDomain.CurrentDomain.SetData("shown", Editor.All(f).Single(c => c.Name == "lblVersion").Text); f.Close(); }));
                editor.Dispose();
            });
            var shown = (string)domain.GetData("shown");
            AppDomain.Unload(domain);
            // The build date expected is the exe's last write time in the short date format of the
            // current culture.
            Assert.Equal("Version: 2.1r4075" + Environment.NewLine + "Build: 2.1.4075.0" + Environment.NewLine
                + "Built on: " + File.GetLastWriteTime(exe).ToString("d"), shown);
        }
    }
}
