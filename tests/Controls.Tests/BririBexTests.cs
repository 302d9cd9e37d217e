/*
 * Checks the WinForms controls against a small net: the diagram viewer's drawing and hit test,
 * firing and undo/redo in the manual player, saving and reopening a file, copy and paste, and
 * print preview. Each test builds its own net with Ui.Net, so no state is shared between tests.
 * The click and hit coordinates expect that net's layout, with t at (100, 50) and p1 at (55, 45).
 * The save test writes saver-test.pnml in the temp folder.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using BririBex;
using BririBex.UserControls;
using PNML;
using Xunit;

namespace Controls.Tests
{
    public class BririBexTests
    {
        /// <summary>The hit test a viewer's subclasses (editor, players) use for the mouse.</summary>
        class HitViewer : DiagramViewer
        {
            /// <summary>
            /// Returns the names of the nodes VisibleElements reports at the point, so a test
            /// compares plain strings; an empty list means nothing lies there.
            /// </summary>
            public List<string> At(int x, int y)
            {
                return Ui.L(VisibleElements(new Point(x, y))).Cast<PNMLNode>().Select(n => n.Name).ToList();
            }
        }

        /// <summary>
        /// The assertions expect zero before Initialize and more than 100 after it. The three
        /// probes then expect transition t, place p1, and nothing at (300, 250).
        /// </summary>
        [Fact]
        public void DiagramViewerDrawsTheNetAndHitsItsNodes()
        {
            var viewer = new HitViewer();
            Ui.Shown(viewer, () =>
            {
                Assert.Equal(0, Ui.Drawn(viewer));
                viewer.Initialize(Ui.Net().ContentAsSelection);
                Assert.True(Ui.Drawn(viewer) > 100, "the net is drawn");
                Assert.Equal(new[] { "t" }, viewer.At(100, 50));
                Assert.Equal(new[] { "p1" }, viewer.At(55, 45));
                Assert.Empty(viewer.At(300, 250));
            });
        }

        /// <summary>
        /// Clicking at (100, 50), where the viewer test finds t, fires t: p1 goes from 2 tokens to
        /// 1 and p2 from 0 to 1. Undo restores 2 and 0, and redo replays the firing to 1 and 1.
        /// </summary>
        [Fact]
        public void ManualPlayerFiresTheClickedTransitionAndStepsBackAndForward()
        {
            var panel = new DiagramManualGamePanel();
            var player = panel.DiagramViewer;
            Ui.Shown(panel, () =>
            {
                player.Initialize(Ui.Net().ContentAsSelection);
                // Nothing has fired yet, so there is nothing to undo.
                Assert.False(player.Applies("undo"));

                Ui.Mouse(player, "OnMouseDown", 100, 50);
                Assert.Equal(1, Ui.Tokens(player.SelectionCopy(), "p1"));
                Assert.Equal(1, Ui.Tokens(player.SelectionCopy(), "p2"));

                Assert.True(player.Applies("undo"));
                player.Apply("undo");
                Assert.Equal(2, Ui.Tokens(player.SelectionCopy(), "p1"));
                Assert.Equal(0, Ui.Tokens(player.SelectionCopy(), "p2"));

                player.Apply("redo");
                Assert.Equal(1, Ui.Tokens(player.SelectionCopy(), "p1"));
                Assert.Equal(1, Ui.Tokens(player.SelectionCopy(), "p2"));
            });
        }

        [Fact]
        public void SaverWritesAFileAndOpenerReadsItBack()
        {
            var path = Path.Combine(Path.GetTempPath(), "saver-test.pnml");
            // Deleting first means the file read back can only come from this run.
            File.Delete(path);
            var doc = Ui.Net();
            var saver = new PNMLSaver();
            bool saved = false;
            // "save as": the dialog asks for the name
            Ui.During(() => saved = saver.Save(new PNMLSelection(doc)),
                () => { var d = Ui.OpenForm(f => true); return d != null && Ui.Answer(d, path, "Save"); });
            Assert.True(saved);
            // The first save stores the chosen path in the document, and the second save relies on
            // that path.
            Assert.Equal(path, doc.FilePath);

            // "save": the known file is written without asking
            Ui.Place(doc, "p3").Marking.Add(new PNMLTokenContent());
            // With asking off, Save has to use the FilePath set by the first save. The token added
            // to p3 in between shows up on reopening only if this second write happened.
            saver.AlwaysAskFilename = false;
            Assert.True(saver.Save(new PNMLSelection(doc)));

            var back = new PNMLOpener().Open(path, false, true);
            Assert.Equal(new[] { "p1", "p2", "p3" }, Ui.Names(back.AllPlaces()));
            Assert.Equal(1, Ui.Tokens(back.ContentAsSelection, "p3"));
            Assert.Equal(path, back.FilePath);
        }

        /// <summary>
        /// The selection is p1 grown to its weakly connected closure, so t and p2 are copied too.
        /// The pasted document keeps the names and p1's two tokens.
        /// </summary>
        [Fact]
        public void CopyPasterCopiesASelectionAndPastesItBack()
        {
            var doc = Ui.Net();
            var sel = new PNMLSelection(doc);
            sel.AddRange(new PNMLSelection(Ui.Place(doc, "p1")).WeaklyConnectedClosure);
            var copier = new PNMLCopyPaster();

            copier.Copy(sel.AsDocument);
            var pasted = copier.Copied();

            Assert.Equal(new[] { "p1", "p2" }, Ui.Names(pasted.AllPlaces()));
            Assert.Equal(2, Ui.Tokens(pasted.ContentAsSelection, "p1"));
            Assert.Equal(new[] { "t" }, Ui.Names(pasted.ContentAsSelection.Transitions));
        }

        /// <summary>
        /// The same print document is rendered three times. The whole document gives two sheets,
        /// page 2 alone gives one, and a selection on fitted paper gives one. The first sheet is
        /// sampled at every second pixel in both directions, and more than 20 samples darker than
        /// 0.5 brightness count as the net being printed.
        /// </summary>
        [Fact]
        public void PrinterPreviewsTheNet()
        {
            var printer = new PNMLPrinter();
            var doc = Ui.Net();
            // A page holds a second net, and each net takes a sheet of its own.
            new PNMLPage(new Point(300, 50), new Size(40, 30), doc);
            // CanPrint has to be true, so this test needs a printer configured on the machine.
            Assert.True(printer.CanPrint(new PNMLSelection(doc)), "a printer is set up");
            PreviewPageInfo[] pages = null, ranged = null, fitted = null;
            Ui.During(() => printer.Preview(new PNMLSelection(doc)), () =>
            {
                var f = Ui.OpenForm(_ => true);
                // The callback returns false until a form is open, and true once all three renders
                // are done and the form is closed.
                if (f == null) return false;
                var preview = f as PrintPreviewDialog;
                // If a form other than the preview opens, its title goes into the failure message.
                if (preview == null) throw new Exception("no preview but: " + f.Text);
                // render the previewed document the way the dialog does
                var controller = new PreviewPrintController();
                // Each render gets its own PreviewPrintController, so each page array comes from
                // one print job only.
                preview.Document.PrintController = controller;
                preview.Document.Print();
                pages = controller.GetPreviewPageInfo();
                // A range chosen in the print dialog prints only its nets.
                preview.Document.PrinterSettings.PrintRange = PrintRange.SomePages;
                // Setting both FromPage and ToPage to 2 selects the second sheet alone.
                preview.Document.PrinterSettings.FromPage = preview.Document.PrinterSettings.ToPage = 2;
                controller = new PreviewPrintController();
                preview.Document.PrintController = controller;
                preview.Document.Print();
                ranged = controller.GetPreviewPageInfo();
                // A selection printed on paper fitted to the diagram takes one sheet.
                printer.FitPaperToDiagram = true;
                preview.Document.PrinterSettings.PrintRange = PrintRange.Selection;
                controller = new PreviewPrintController();
                preview.Document.PrintController = controller;
                preview.Document.Print();
                fitted = controller.GetPreviewPageInfo();
                f.Close();
                return true;
            });
            Assert.Equal(2, pages.Length);
            Assert.Single(ranged);
            Assert.Single(fitted);
            // The preview page image is copied into a Bitmap so GetPixel can read it; using
            // disposes the copy.
            using (var page = new Bitmap(pages[0].Image))
            {
                int dark = 0;
                for (int x = 0; x < page.Width; x += 2)
                    for (int y = 0; y < page.Height; y += 2)
                        if (page.GetPixel(x, y).GetBrightness() < 0.5) dark++;
                Assert.True(dark > 20, "the net is on the page");
            }
        }
    }
}
