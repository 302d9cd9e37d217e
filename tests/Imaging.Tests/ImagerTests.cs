/*
 * Draws a small net through Imager and the visitEPNMLAndDrawPetrinet visitor, then checks the
 * images by counting pixels. It compares sizes against the net's margined bounding box, the Petri
 * net against the activity diagram, a coloured selection overlay, metafile bounds, and how the
 * Features switches change labels and drawn parts. Net builds the shared example, and CountPixels
 * and differingPixels scan every pixel with GetPixel. Tests that change Features values restore
 * them in finally blocks, because those values persist beyond a single test.
 */
using System.Drawing;
using System.Drawing.Imaging;
using PNML;
using PNMLImaging;
using Xunit;

namespace Imaging.Tests
{
    public class ImagerTests
    {
        /// <summary>p1 (2 tokens) -> t (timed) -> p2, t is an and-split into p2 and p3</summary>
        internal static PNMLDocument Net()
        {
            var doc = new PNMLDocument();
            var p1 = new PNMLPlace(false, false, new Point(50, 50), new Size(30, 30), doc) { Name = "p1" };
            var t = new PNMLTransition(false, new Point(120, 50), new Size(30, 30), doc) { Name = "t", ProcessingTimeMean = 1 };
            var p2 = new PNMLPlace(false, false, new Point(190, 20), new Size(30, 30), doc) { Name = "p2" };
            var p3 = new PNMLPlace(false, false, new Point(190, 80), new Size(30, 30), doc) { Name = "p3" };
            Connecting.Connect(p1, t);
            Connecting.Connect(t, p2);
            Connecting.Connect(t, p3);
            p1.Marking.Add(new PNMLTokenContent());
            p1.Marking.Add(new PNMLTokenContent());
            return doc;
        }

        /// <summary>
        /// Internal so other test classes in the assembly can reuse it. It counts the pixels for
        /// which the predicate holds, scanning column by column.
        /// </summary>
        internal static int CountPixels(Bitmap bm, System.Predicate<Color> which)
        {
            int n = 0;
            for (int x = 0; x < bm.Width; x++)
                for (int y = 0; y < bm.Height; y++)
                    if (which(bm.GetPixel(x, y))) n++;
            return n;
        }

        /// <summary>
        /// A pixel counts as drawn when any channel is below 250, so pixels within 5 of pure white
        /// in every channel count as background.
        /// </summary>
        static bool notWhite(Color c) { return c.R < 250 || c.G < 250 || c.B < 250; }

        /// <summary>
        /// Reads b at a's coordinates, so b must be at least as large as a; here it is only called
        /// on two bitmaps of equal size.
        /// </summary>
        static int differingPixels(Bitmap a, Bitmap b)
        {
            int n = 0;
            for (int x = 0; x < a.Width; x++)
                for (int y = 0; y < a.Height; y++)
                    if (a.GetPixel(x, y) != b.GetPixel(x, y)) n++;
            return n;
        }

        [Fact]
        public void BitmapWithNetDrawsAPetriNetAndAUmlActivityDiagram()
        {
            var doc = Net();
            // At scale 1 the bitmap is exactly this box, so a net coordinate maps to a pixel by
            // subtracting box.Left and box.Top.
            var box = doc.ContentAsSelection.BoundingBoxMargined;
            using (var petri = Imager.BitmapWithNet(doc, false, 1f))
            using (var uml = Imager.BitmapWithNet(doc, true, 1f))
            {
                Assert.Equal(box.Size, petri.Size);
                Assert.True(CountPixels(petri, notWhite) > 500);
                Assert.True(CountPixels(uml, notWhite) > 500);
                Assert.Equal(petri.Size, uml.Size);
                Assert.True(differingPixels(petri, uml) > 500);
                // The transition's green fill shows in the Petri net only; the UML bar is black.
                System.Predicate<Color> green = c => c.R == 153 && c.G == 204 && c.B == 0;
                Assert.True(CountPixels(petri, green) > 100);
                Assert.Equal(0, CountPixels(uml, green));
                // t is an and-split: a black bar at its centre in the diagram.
                Assert.Equal(Color.Black.ToArgb(), uml.GetPixel(120 - box.Left, 50 - box.Top).ToArgb());
            }
        }

        [Fact]
        public void BitmapWithNetScales()
        {
            var doc = Net();
            // At scale 2 both sides double, so a box of w by h gives a bitmap of 2w by 2h.
            using (var bm = Imager.BitmapWithNet(doc, false, 2f))
                Assert.Equal(new Size(2 * doc.ContentAsSelection.BoundingBoxMargined.Width, 2 * doc.ContentAsSelection.BoundingBoxMargined.Height), bm.Size);
        }

        [Fact]
        public void SelectionOverlayDrawsInTheSelectionColour()
        {
            // As DiagramViewer does: the net, then the selection on top with its own canvas.
            var doc = Net();
            using (var bm = new Bitmap(300, 150))
            using (var g = Graphics.FromImage(bm))
            {
                g.Clear(Color.White);
                var canvas = new GdiPlusCanvas { Graphics = g };
                new visitEPNMLAndDrawPetrinet(canvas).visitNet(doc);
                // Blue here means a strong blue channel with weak red and green. The plain drawing
                // has none, so any such pixel afterwards comes from the overlay.
                System.Predicate<Color> blue = c => c.B > 200 && c.R < 60 && c.G < 60;
                Assert.Equal(0, CountPixels(bm, blue));
                var overlay = new GdiPlusCanvas { Graphics = g };
                // The second visitor gets Color.Blue and its own canvas on the same Graphics, so
                // the selection is painted over the first drawing.
                new visitEPNMLAndDrawPetrinet(overlay, Color.Blue).visitSelection(doc.ContentAsSelection);
                Assert.True(CountPixels(bm, blue) > 300);
                // Passing a colour also gives the overlay canvas a default connector in that
                // colour with line width 3.
                Assert.Equal(Color.Blue, overlay.DefaultConnectorStyle.Color);
                Assert.Equal(3, overlay.DefaultConnectorStyle.LineWidth);
            }
        }

        /// <summary>
        /// libgdiplus records no drawing records into a metafile, so under Mono only its frame
        /// (the net's box at the scale) can be checked.
        /// </summary>
        [Fact]
        public void MetaFileWithNetIsFramedToTheNet()
        {
            var doc = Net();
            using (var mf = Imager.MetaFileWithNet(doc, true, 2f))
            {
                Assert.NotNull(mf);
                var box = doc.ContentAsSelection.BoundingBoxMargined;
                Assert.Equal(new Size(2 * box.Width, 2 * box.Height), mf.GetMetafileHeader().Bounds.Size);
            }
        }

        [Fact]
        public void NameToDisplayFollowsTheNameAndIdSwitches()
        {
            // The net has a single transition, so the first item from the enumerator is t.
            var t = Net().ContentAsSelection.Transitions.GetEnumerator();
            t.MoveNext();
            var trans = (PNMLTransition) t.Current;
            try
            {
                Assert.Equal("t", Features.NameToDisplay(trans));
                // Turning on identifiers puts the id in parentheses before the name. Turning off
                // names then leaves only the id, and with both switches off the label is empty.
                Features.DrawIdentifiers.Value = true;
                Assert.Equal("(" + trans.Id + ") t", Features.NameToDisplay(trans));
                Features.DrawAssignedNames.Value = false;
                Assert.Equal("(" + trans.Id + ")", Features.NameToDisplay(trans));
                Features.DrawIdentifiers.Value = false;
                Assert.Equal("", Features.NameToDisplay(trans));
            }
            finally
            {
                Features.DrawIdentifiers.Value = false;
                Features.DrawAssignedNames.Value = true;
            }
        }

        [Fact]
        public void DrawingSwitchesShowAndHideParts()
        {
            var doc = Net();
            System.Predicate<Color> shadow = c => c.R == 211 && c.G == 211 && c.B == 211;
            try
            {
                int plain, noEnds;
                using (var bm = Imager.BitmapWithNet(doc, false, 1f))
                {
                    Assert.Equal(0, CountPixels(bm, shadow));
                    // The count with default switches is the baseline for the hidden-channels case
                    // below.
                    plain = CountPixels(bm, notWhite);
                }
                Features.DrawShadows.Value = true;
                using (var bm = Imager.BitmapWithNet(doc, false, 1f))
                    Assert.True(CountPixels(bm, shadow) > 100);
                Features.DrawShadows.Value = false;
                // All three places are begin or end channels: hidden with their arcs and tokens.
                Features.DrawBeginAndEndChannels.Value = false;
                using (var bm = Imager.BitmapWithNet(doc, false, 1f))
                    noEnds = CountPixels(bm, notWhite);
                // Hiding the three places, with their arcs and tokens, must remove more than half
                // of the drawn pixels.
                Assert.True(noEnds < plain / 2);
            }
            finally
            {
                Features.DrawShadows.Value = false;
                Features.DrawBeginAndEndChannels.Value = true;
            }
        }

        [Fact]
        public void ImageFormatMapsExtensionsIncludingEpsAndEmf()
        {
            // Png is compared by Guid, eps by reference to the Utilities.Eps instance, and an
            // unknown extension gives null.
            Assert.Equal(ImageFormat.Png.Guid, Utilities.ImageFormat(".png").Guid);
            Assert.Same(Utilities.Eps, Utilities.ImageFormat(".eps"));
            Assert.Equal(ImageFormat.Emf, Utilities.ImageFormat(".emf"));
            Assert.Null(Utilities.ImageFormat(".nosuch"));
        }
    }
}
