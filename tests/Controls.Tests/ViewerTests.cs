/*
 * Runs the viewer's MainForm.Main through Ui.During. The first timer step answers the open-file
 * dialog. Later steps wait until the title names the file, then check drawing, click selection,
 * dragging and the three auto options, and close the main form. The second test cancels the dialog
 * instead and checks that Main returns with the bare title.
 */
using System.Linq;
using System.Windows.Forms;
using BririBex;
using BririBex.UserControls;
using PnmlViewerPlus;
using Xunit;

namespace Controls.Tests
{
    public class ViewerTests
    {
        [Fact]
        public void ViewerOpensTheChosenFileShowsTheNetAndDragsTheClickedPart()
        {
            // Writes the net from Ui.Net to a temporary file so the dialog has a real path to
            // open.
            var path = Ui.NetFile("viewer-test.pnml");
            string title = null, dropped = null;
            int drawn = 0;
            System.Collections.Generic.List<string> clicked = null;
            bool[] centerZoomScroll = null;
            bool answered = false;

            Ui.During(MainForm.Main, () =>
            {
                var main = Ui.OpenForm(f => f is MainForm);
                var dialog = Ui.OpenForm(f => !(f is MainForm));
                // The dialog is answered only once; Answer returns true, so the step returns false
                // and the timer keeps polling.
                if (!answered && dialog != null)
                    return !(answered = Ui.Answer(dialog, path, "Open"));
                // The title gains " - " and the path once the file is loaded; until then the step
                // waits.
                if (main == null || !main.Text.Contains(" - "))
                    return false;
                title = main.Text;
                var viewer = Ui.All(main).OfType<DiagramStencilViewer>().Single();
                drawn = Ui.Drawn(viewer);

                // click p1: the part connected to it gets selected
                Ui.Mouse(viewer, "OnMouseDown", 50, 50);
                clicked = Ui.Names(viewer.SelectionCopy().Nodes);

                // drag it: the viewer itself is the drop target here
                viewer.AllowDrop = true;
                viewer.DragDrop += (s, e) => dropped = (string)e.Data.GetData(DataFormats.UnicodeText);
                // Answering every QueryContinueDrag with Drop ends the drag at once, and the
                // DragDrop handler keeps the dragged text.
                viewer.QueryContinueDrag += (s, e) => e.Action = DragAction.Drop;
                Cursor.Position = viewer.PointToScreen(new System.Drawing.Point(80, 80));
                Ui.Mouse(viewer, "OnMouseMove", 80, 80);
                Ui.Mouse(viewer, "OnMouseUp", 80, 80);

                // Checking the three boxes should switch on the matching properties of the viewer,
                // which are read back next.
                foreach (var name in new[] { "cbAutoCenter", "cbAutoZoom", "cbAutoScroll" })
                    ((CheckBox)main.Controls.Find(name, true).Single()).Checked = true;
                centerZoomScroll = new[] { viewer.AutoCenter, viewer.AutoZoom, viewer.AutoScroll };
                main.Close();
                return true;
            });

            Assert.Equal("Petri net viewer - " + path, title);
            Assert.True(drawn > 100, "the net is drawn");
            Assert.Equal(new[] { "p1", "p2", "t" }, clicked);
            // The dropped text parses back into a document with only p1 and p2, the part the click
            // selected.
            var drag = CopyPaste.PNMLDocFromDataObject(new DataObject(DataFormats.UnicodeText, dropped));
            Assert.Equal(new[] { "p1", "p2" }, Ui.Names(drag.AllPlaces()));
            Assert.Equal(new[] { true, true, true }, centerZoomScroll);
        }

        [Fact]
        public void CancellingTheFileDialogEndsTheViewer()
        {
            MainForm main = null;
            Ui.During(MainForm.Main, () =>
            {
                main = (MainForm)Ui.OpenForm(f => f is MainForm);
                var dialog = Ui.OpenForm(f => !(f is MainForm));
                // A null path leaves the name box untouched before Cancel is pressed.
                return dialog != null && Ui.Answer(dialog, null, "Cancel");
            });
            // Main has returned: the viewer ended without opening a net
            Assert.Equal("Petri net viewer", main.Text);
        }

    }
}
