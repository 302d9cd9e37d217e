/*
 * Drives the shared editor of the "editor" collection by clicking its main menu items and applying
 * command strings, then checks the files, places, scale, clipboard, title and settings that
 * result. Item opens a top-level menu the way a person would and returns one of its items.
 * MouseDown turns net coordinates into control coordinates through the viewer's private pnmlToMe
 * and sends a press and a release there. Dialogs that menu items open are answered through
 * Editor.Answering and Editor.Clicking. The editor is reused by later tests, so tests that switch
 * a mode or setting switch it back before they end.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using PNML;
using Velvonix.UserControls;
using Xunit;

namespace Velvonix.Tests
{
    /// <summary>
    /// Import, print, clipboard, undo, zoom and view jobs of the running editor, started from its
    /// menus or through the command strings they apply.
    /// </summary>
    [Collection("editor")]
    public class MenuJobTests
    {
        readonly Editor _editor;
        /// <summary>
        /// xUnit hands in the collection's fixture, so every test in the "editor" collection works
        /// on the same running editor.
        /// </summary>
        public MenuJobTests(Editor editor) { _editor = editor; }

        /// <summary>
        /// Looks up the top-level menu and then one of its items by exact text, including any
        /// ampersand, as in "&amp;Print ...". Single throws if no item or more than one item has
        /// that text.
        /// </summary>
        internal static MenuItem Item(MainForm main, string menu, string text)
        {
            var m = main.Menu.MenuItems.Cast<MenuItem>().Single(x => x.Text == menu);
            // Raising Popup runs the menu's own handlers, as when a person opens it, so items that
            // those handlers add, check or enable are current before the lookup.
            typeof(MenuItem).GetMethod("OnPopup", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(m, new object[] { EventArgs.Empty });
            return m.MenuItems.Cast<MenuItem>().Single(x => x.Text == text);
        }

        /// <summary>
        /// A left press at net point (400, 300) lands wherever pnmlToMe maps it at the current
        /// scale and scroll, so it hits the same diagram spot whatever the zoom.
        /// </summary>
        static void MouseDown(DiagramEditor editor, MouseButtons button, float x, float y)
        {
            var toScreen = typeof(BririBex.UserControls.DiagramViewer).GetMethod("pnmlToMe", BindingFlags.NonPublic | BindingFlags.Instance, null, new[] { typeof(PointF) }, null);
            var at = (PointF)toScreen.Invoke(editor, new object[] { new PointF(x, y) });
            var e = new MouseEventArgs(button, 1, (int)at.X, (int)at.Y, 0);
            typeof(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(editor, new object[] { e });
            typeof(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(editor, new object[] { e });
        }

        [Fact]
        public void ImportPnmlAndBpmnAndExportToCpnFromTheFileMenu()
        {
            var net = Editor.NetFile();
            var bpmn = Editor.Temp("order.bpmn");
            File.WriteAllText(bpmn, "<definitions xmlns=\"http://www.omg.org/spec/BPMN/20100524/MODEL\"><process id=\"order\">" +
                "<startEvent id=\"s\" name=\"received\"/><task id=\"a\" name=\"ship\"/><endEvent id=\"e\" name=\"done\"/>" +
                "<sequenceFlow id=\"f1\" sourceRef=\"s\" targetRef=\"a\"/><sequenceFlow id=\"f2\" sourceRef=\"a\" targetRef=\"e\"/></process></definitions>");
            var cpn = Editor.Temp("net.cpn");
            _editor.WithNet((main, panel, editor) =>
            {
                // The export dialog is answered with cpn, and the written file must then name
                // place p1.
                Editor.Answering(Item(main, "File", "Export ...").PerformClick, cpn);
                Assert.Contains("p1", File.ReadAllText(cpn));
                // "new" empties the editor, so the places checked next come only from the import.
                panel.Apply("new");
                Editor.Answering(Item(main, "File", "Import ...").PerformClick, bpmn);
                // The BPMN start and end events come back as places named after them, and the task
                // adds none.
                Assert.Equal(new[] { "done", "received" }, Editor.Places(editor));
                // A second import replaces the BPMN net rather than adding to it.
                Editor.Answering(Item(main, "File", "Import ...").PerformClick, net);
                Assert.Equal(new[] { "p1", "p2" }, Editor.Places(editor));
            });
        }
            [Fact]
        public void PrintLandsAsPdfWithTheNamesAndPreviewShowsThePageWhateverCameBefore()
        {
            // Print jobs are expected to appear as PDF files in the PDF folder under the user's
            // personal folder, and count is zero while that folder does not exist.
            var pdfs = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "PDF");
            Func<int> count = () => Directory.Exists(pdfs) ? Directory.GetFiles(pdfs, "*.pdf").Length : 0;
            _editor.WithNet((main, panel, editor) =>
            {
                // Prints from the menu and waits for the PDF; returns its text.
                Func<string> print = () =>
                {
                    int before = count();
                    Editor.Clicking(Item(main, "File", "&Print ...").PerformClick, "OK");
                    // Waits up to 60 × 500 ms = 30 s for one more PDF, and the assert below fails
                    // if none came.
                    for (int i = 0; i < 60 && count() == before; i++) System.Threading.Thread.Sleep(500);
                    Assert.True(count() > before);
                    // Gives the printer time to finish writing the file before it is read.
                    System.Threading.Thread.Sleep(500);
                    var newest = Directory.GetFiles(pdfs, "*.pdf").OrderBy(File.GetLastWriteTimeUtc).Last();
                    // pdftotext given "-" as its output writes the extracted text to standard
                    // output, which is read to the end.
                    var text = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("pdftotext", "\"" + newest + "\" -")
                        { UseShellExecute = false, RedirectStandardOutput = true });
                    return text.StandardOutput.ReadToEnd();
                };
                // The page that the preview dialog shows.
                Func<Bitmap> page = () =>
                {
                    Bitmap shown = null;
                    Editor.Answering<PrintPreviewDialog>(() => panel.Apply("print preview"), f =>
                    {
                        // page_infos is a private field of PrintPreviewControl that stays null
                        // until the preview has rendered, so messages are pumped for up to 50 ×
                        // 100 ms while it is null.
                        var infos = typeof(PrintPreviewControl).GetField("page_infos", BindingFlags.NonPublic | BindingFlags.Instance);
                        for (int i = 0; i < 50 && infos.GetValue(f.PrintPreviewControl) == null; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(100); }
                        // The first page image is copied into a new Bitmap so the picture outlives
                        // the dialog that is closed next.
                        shown = new Bitmap(((System.Drawing.Printing.PreviewPageInfo[])infos.GetValue(f.PrintPreviewControl))[0].Image);
                        f.Close();
                    });
                    return shown;
                };
                // Split with no separator splits on white space, and the empty strings are
                // dropped, so the sorted words of the page must be exactly p1, p2 and t.
                Assert.Equal(new[] { "p1", "p2", "t" }, print().Split().Where(w => w != "").OrderBy(w => w));
                // printed is the count after one print. The preview, a second print and a 2 s wait
                // follow, and the count must then be printed + 1, so the preview itself wrote no
                // PDF.
                int printed = count();
                var net = page();
                Assert.Contains("p1", print());
                System.Threading.Thread.Sleep(2000);
                Assert.Equal(printed + 1, count());
                // Previews the same net once in UML activity diagram style, then switches back to
                // Petri net so later tests see the usual mode.
                var technique = Item(main, "View", "Diagram technique ...").MenuItems.Cast<MenuItem>().ToList();
                technique.Single(m => m.Text == "UML Activity Diagram").PerformClick();
                var uml = page();
                technique.Single(m => m.Text == "Petri net").PerformClick();
                Assert.False(panel.InUmlAdMode.Value);
                // Samples every second pixel in both directions and counts those darker than 0.9
                // brightness; a 100 × 100 page gives 2500 samples.
                Func<Bitmap, int> inked = b =>
                {
                    int n = 0;
                    for (int x = 0; x < b.Width; x += 2) for (int y = 0; y < b.Height; y += 2) if (b.GetPixel(x, y).GetBrightness() < 0.9) n++;
                    return n;
                };
                Assert.True(inked(net) > 0);
                // Both previews must show ink, and the two counts must differ, so the diagram
                // technique changes what the preview draws.
                Assert.NotEqual(inked(net), inked(uml));
                bool setup = false;
                // Page setup must open a dialog that has the "&Printer..." button.
                Editor.Answering<Form>(Item(main, "File", "Pa&ge setup ...").PerformClick, f =>
                {
                    setup = Editor.All(f).OfType<Button>().Any(b => b.Text == "&Printer...");
                    f.Close();
                });
                Assert.True(setup);
                // Fitting paper to the diagram disables Page setup. The second click switches
                // fitting off again for later tests.
                Item(main, "File", "Printing fits paper to diagram").PerformClick();
                Assert.False(Item(main, "File", "Pa&ge setup ...").Enabled);
                Item(main, "File", "Printing fits paper to diagram").PerformClick();
            });
        }

        [Fact]
        public void CutPasteHereAndCopyAsBitmap()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // Cutting everything must leave no places on the diagram.
                panel.Apply("select all");
                Item(main, "Edit", "Cut").PerformClick();
                Assert.Empty(Editor.Places(editor));
                // The press at net point (400, 300) gives the point at which "paste here" pastes.
                MouseDown(editor, MouseButtons.Left, 400, 300);
                Assert.True(panel.Applies("paste here"));
                panel.Apply("paste here");
                Assert.Equal(new[] { "p1", "p2" }, Editor.Places(editor));
                var center = editor.SelectionCopy().Net.ContentAsSelection.Center;
                // The pasted content is centred on that point, allowing 10 units either way in X.
                Assert.InRange(center.X, 390, 410);

                // Mono's X11 clipboard keeps a bitmap only as a claim: it reports an image (the
                // text put there before is gone) but gives no picture back.
                Clipboard.SetText("x");
                Item(main, "Edit", "Copy as Bitmap Image").PerformClick();
                Assert.True(Clipboard.ContainsImage());
                Assert.False(Clipboard.ContainsText());

            });
        }

        [Fact]
        public void UndoAndRedoFromTheEditMenuFollowTheTitlesUnsavedMark()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // Returns the X of p1's centre, or -1 if no place is named p1. It reads a fresh
                // selection copy on each call, so it sees the state after each undo or redo.
                Func<float> p1 = () =>
                {
                    foreach (PNMLPlace p in editor.SelectionCopy().Net.Document.AllPlaces()) if (p.Name == "p1") return p.Center.X;
                    return -1;
                };
                // The title ends in " *" while the net has unsaved changes.
                Assert.False(main.Text.EndsWith(" *"));
                float before = p1();
                panel.Apply("select all");
                panel.Apply("HFlip");
                Assert.EndsWith(" *", main.Text);
                float flipped = p1();
                Assert.NotEqual(before, flipped);
                // Selecting is a step of its own: the second undo reaches the saved state.
                Item(main, "Edit", "Undo").PerformClick();
                Assert.Equal(before, p1());
                // After both undos the net is back at its saved state, so the mark is gone.
                Item(main, "Edit", "Undo").PerformClick();
                Assert.False(main.Text.EndsWith(" *"));
                // Two redos replay the selection and the flip, which brings back the flipped X and
                // the unsaved mark.
                Item(main, "Edit", "Redo").PerformClick();
                Item(main, "Edit", "Redo").PerformClick();
                Assert.Equal(flipped, p1());
                Assert.EndsWith(" *", main.Text);
            });
        }

        /// <summary>Runs <paramref name="open"/>, which pops up the menu; a person picks the item from it.</summary>
        static void Pick(ContextMenu menu, string text, Action open)
        {
            bool picked = false;
            // A Windows Forms timer ticks from the message loop, so the pick still happens if
            // showing the menu runs its own loop until the menu closes.
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                timer.Stop();
                menu.MenuItems.Cast<MenuItem>().Single(m => m.Text == text).PerformClick();
                // Hide is private. Calling it closes the shown menu after the click, as the click
                // of a person would.
                typeof(ContextMenu).GetMethod("Hide", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(menu, null);
                picked = true;
            };
            EventHandler popup = (s, e) => timer.Start();
            menu.Popup += popup;
            // If open returns before the timer has ticked, pumping for up to 50 × 20 ms = 1 s lets
            // the pick happen. The finally unhooks the handler so later pop-ups of the same menu
            // do not start the disposed timer.
            try
            {
                open();
                for (int i = 0; i < 50 && !picked; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(20); }
            }
            finally { menu.Popup -= popup; timer.Dispose(); }
        }

        [Fact]
        public void ZoomFromTheMenuAndItsPresetsAndCenterOnTheDiagram()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // With auto zoom off, the scale stays at whatever preset is picked.
                panel.AutoZoom = false;
                // The preset menu pops up at the pointer.
                Pick(panel.CmZoomValues, "200 %", Item(main, "View", "Scale by ...").PerformClick);
                // Scale 2 is compared to 3 decimal places, and the picked preset is shown checked
                // in the menu.
                Assert.Equal(2, editor.DiagramScale, 3);
                Assert.True(panel.CmZoomValues.MenuItems.Cast<MenuItem>().Single(m => m.Text == "200 %").Checked);

                // The press at net point (900, 900) gives the point that "center here" scrolls to.
                // After that, "center" applies, and once it has been applied it no longer applies.
                MouseDown(editor, MouseButtons.Left, 900, 900);
                panel.Apply("center here");
                Assert.True(panel.Applies("center"));
                panel.Apply("center");
                Assert.False(panel.Applies("center"));

                // Turning auto zoom on fits the diagram: both corners of its bounding box must map
                // inside the client area, and the scale must no longer be 2. The second
                // "AutoZoom?" switches it off again.
                panel.Apply("AutoZoom?");
                var box = editor.SelectionCopy().Net.ContentAsSelection.BoundingBox;
                var toScreen = typeof(BririBex.UserControls.DiagramViewer).GetMethod("pnmlToMe", BindingFlags.NonPublic | BindingFlags.Instance, null, new[] { typeof(PointF) }, null);
                foreach (var corner in new[] { new PointF(box.Left, box.Top), new PointF(box.Right, box.Bottom) })
                    Assert.True(editor.ClientRectangle.Contains(Point.Round((PointF)toScreen.Invoke(editor, new object[] { corner }))));
                Assert.NotEqual(2, editor.DiagramScale, 3);
                panel.Apply("AutoZoom?");
            });
        }

        [Fact]
        public void ZoomInOutAndAPresetFromTheZoomBar()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // Auto zoom is switched off so that the zoom buttons alone change the scale.
                panel.AutoZoom = false;
                var scale = editor.DiagramScale;
                Editor.Press(main, "ZoomIn");
                Assert.True(editor.DiagramScale > scale);
                // Two zoom-out presses are made so the scale ends below the starting value and not
                // just back at it.
                Editor.Press(main, "ZoomOut");
                Editor.Press(main, "ZoomOut");
                Assert.True(editor.DiagramScale < scale);
                // Pressing the zoom bar with null is expected to pop up CmZoomValues, which Pick
                // then answers.
                Pick(panel.CmZoomValues, "200 %", () => Editor.Press(main, null));
                Assert.Equal(2, editor.DiagramScale, 3);
            });
        }

        /// <summary>
        /// View and Options toggles and the diagram font chosen from the menus come back in a
        /// restarted editor: a second main window whose settings are read anew from the registry.
        /// The user guide's item is enabled there once the guide is installed.
        /// </summary>
        [Fact]
        public void ViewAndOptionTogglesAndTheFontAreKeptAcrossARestart()
        {
            var items = new[] { "View/Show grid", "View/Show names", "Options/Snap to grid automatically", "Options/New transitions will be timed" };
            // _me is the private static instance of Globals.General. Clearing it makes the next
            // main window read its settings again rather than reuse those already loaded.
            var settings = typeof(Globals.General).GetField("_me", BindingFlags.NonPublic | BindingFlags.Static);
            // The user guide is looked for under UserGuide beside the PNMLUtilities assembly.
            var guide = Path.Combine(Path.GetDirectoryName(typeof(PNMLUtilities.Installation).Assembly.Location), "UserGuide", "Velvonix_User_Guide.pdf");
            _editor.WithNet((main, panel, editor) =>
            {
                Func<MainForm, string, MenuItem> item = (form, path) => Item(form, path.Split('/')[0], path.Split('/')[1]);
                // Each toggle's state is kept before one click flips all four, so the test does
                // not depend on the states earlier tests left.
                var before = items.Select(i => item(main, i).Checked).ToArray();
                foreach (var i in items) item(main, i).PerformClick();
                Assert.Equal(before.Select(b => !b), items.Select(i => item(main, i).Checked));
                var font = PNMLImaging.visitEPNMLAndDraw.RegularFont;
                // The size list is the list box with a "72" entry. The size is matched as text, so
                // a font size of 10 + 2 selects the entry "12", and a size missing from the list
                // gives index -1.
                Action<float> pickSize = size => Editor.Answering<Form>(Item(main, "View", "Diagram text font ...").PerformClick, f =>
                {
                    var sizes = Editor.All(f).OfType<ListBox>().First(l => l.Items.Cast<object>().Any(x => x.ToString() == "72"));
                    sizes.SelectedIndex = sizes.Items.Cast<object>().Select(x => x.ToString()).ToList().IndexOf(size.ToString());
                    Editor.All(f).OfType<Button>().Single(b => b.Text == "OK").PerformClick();
                });
                pickSize(font.Size + 2);
                Assert.Equal(font.Size + 2, PNMLImaging.visitEPNMLAndDraw.RegularFont.Size);
                // The loaded settings object is kept so the first window's settings can be put
                // back in the finally.
                var kept = settings.GetValue(null);
                Directory.CreateDirectory(Path.GetDirectoryName(guide));
                // A file holding only a PDF header is enough for the guide to count as installed.
                File.WriteAllText(guide, "%PDF-1.4");
                MainForm second = null;
                try
                {
                    settings.SetValue(null, null);
                    // The font is set back to the old size, so the new size can only come from the
                    // saved settings when the second window starts.
                    PNMLImaging.visitEPNMLAndDraw.RegularFont = font;
                    Editor.Answering(() => { second = new MainForm(); second.Show(); });
                    Assert.Equal(before.Select(b => !b), items.Select(i => item(second, i).Checked));
                    Assert.True(font.Size + 2 == PNMLImaging.visitEPNMLAndDraw.RegularFont.Size);
                    Assert.True(Item(second, "Help", "User guide ...").Enabled);
                }
                finally
                {
                    // Puts back the settings object, removes the guide, flips the toggles back and
                    // restores the old font size for later tests.
                    if (second != null) second.Dispose();
                    settings.SetValue(null, kept);
                    File.Delete(guide);
                    foreach (var i in items) item(main, i).PerformClick();
                    pickSize(font.Size);
                }
            });
        }
    }
}
