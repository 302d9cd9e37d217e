/*
 * Checks that BitmapExporter.ToEPS writes a bitmap to a stream as EPS text, with the EPS header, a
 * bounding box equal to the bitmap's pixel size and an end marker, and that a null bitmap or a
 * null stream raises BitmapExporterException.
 */
using System.Drawing;
using System.IO;
using System.Text;
using NBmEps;
using Xunit;

namespace Exporters.Tests
{
    public class BitmapExporterTests
    {
        [Fact]
        public void WritesTheBitmapAsEps()
        {
            var bmp = new Bitmap(30, 20);
            using (var g = Graphics.FromImage(bmp))
                g.Clear(Color.Red);
            var output = new MemoryStream();
            BitmapExporter.ToEPS(bmp, output, true);
            var eps = Encoding.UTF8.GetString(output.ToArray());
            Assert.StartsWith("%!PS-Adobe-3.0 EPSF-3.0", eps);
            // A 30 by 20 bitmap gives the box 0 0 30 20, with the zero origins written as -0.
            Assert.Contains("%%BoundingBox: -0 -0 30 20", eps);
            Assert.Contains("%%EOF", eps);
        }

        [Fact]
        public void RefusesAMissingBitmapOrOutput()
        {
            Assert.Throws<BitmapExporterException>(() => BitmapExporter.ToEPS(null, new MemoryStream(), true));
            Assert.Throws<BitmapExporterException>(() => BitmapExporter.ToEPS(new Bitmap(1, 1), null, true));
        }
    }
}
