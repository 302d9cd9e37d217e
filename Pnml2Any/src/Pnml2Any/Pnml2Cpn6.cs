/*
 * Renders a PNML net as an image on standard output. Bitmap formats are drawn by Imager and
 * encoded in the format chosen from the lowercased extension. EMF output replays a drawn metafile
 * into a new one bound to the screen's device context. Both converters buffer the whole image in
 * memory, then copy it to standard output and close that stream.
 */
using System.Drawing.Imaging;
using PNMLImaging;
using PNMLUtilities;
using System;
using System.IO;
using PNML;

namespace Pnml2Any
{
    #region Pnml2Bitmap (PNG, BMP, Jpeg ...)
    public class Pnml2BitmapConverter : PnmlConverter
    {
        private readonly string _extension;

        /// <summary>
        /// Lowercasing lets the encoder lookup and the MimeType switch match any case, so "PNG"
        /// gives image/png.
        /// </summary>
        public Pnml2BitmapConverter(string fileExt) { _extension = fileExt.ToLower(); }

        protected override void ToStdout(PNMLDocument doc)
        {
            System.Drawing.Bitmap bmp = Imager.BitmapWithNet(doc, false, 1.0f);

            Stream stream = Console.OpenStandardOutput();
            // Encoders such as TIFF seek back while writing, which standard output cannot do.
            MemoryStream ms = new MemoryStream();
            // The encoder is found from the extension with a leading dot added, so "png" becomes
            // ".png".
            bmp.Save(ms, Utilities.ImageFormat("." + _extension));
            ms.WriteTo(stream);
            stream.Close();
        }

        public override string MimeType
        {
            get
            {
                switch (_extension)
                {
                    case "ps" : return "application/postscript";
                    case "eps": return "application/postscript";
                }
                // Every other extension maps directly, so "png" gives image/png and "jpeg" gives
                // image/jpeg.
                return "image/" + _extension;
            }
        }
    } 
    #endregion

	#region Pnml2Metafile (EMF)
  public class Pnml2MetafileConverter : PnmlConverter
  {
    private MetafileType _emfType;
    public Pnml2MetafileConverter(MetafileType emfType) { _emfType = emfType; }

    protected override void ToStdout(PNMLDocument doc)
    {
      Stream stream = Console.OpenStandardOutput();
      Metafile mf = Imager.MetaFileWithNet(doc, false, 1.0f);
      MemoryStream ms = new MemoryStream();

      // A Graphics for the whole screen (null window handle) supplies the reference device context
      // that the new Metafile needs. The finally block releases that handle even if drawing
      // throws.
      using (var grf = System.Drawing.Graphics.FromHwnd(IntPtr.Zero))
      {
        IntPtr hdc = grf.GetHdc();
        try
        {
          // Both using blocks end before ms is copied out, so recording into the new metafile is
          // finished first.
          using (var mfout = new Metafile(ms, hdc)) using (var g = System.Drawing.Graphics.FromImage(mfout))
            g.DrawImage(mf, 0, 0);
        }
        finally
        {
          grf.ReleaseHdc(hdc);
        }
      }

      ms.Position = 0;
      ms.WriteTo(stream);
      stream.Close();
    }

    public override string MimeType => "image/x-emf";
  } 
    #endregion
}
