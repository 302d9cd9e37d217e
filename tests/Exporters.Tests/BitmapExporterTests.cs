/*
 * Checks the EPS export. A 30 by 20 red bitmap must produce the EPS header, a bounding box of its
 * size and the end marker. A null bitmap or a null stream must raise BitmapExporterException.
 */
using System.Drawing;
using System.IO;
using System.Text;
using System.Threading.Tasks;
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
            // The converter reads its input to the end, so the export ends only once it is closed.
            Assert.True(Task.Run(() => BitmapExporter.ToEPS(bmp, output, true)).Wait(60000));
            var eps = Encoding.UTF8.GetString(output.ToArray());
            Assert.StartsWith("%!PS-Adobe-3.0 EPSF-3.0", eps);
            // The box's upper corner, 30 20, matches the bitmap's pixel size.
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
