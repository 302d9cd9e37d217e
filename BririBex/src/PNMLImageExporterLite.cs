using System;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.ComponentModel;

using PNML;
using PNMLUtilities;
using PNMLIO;
using PNMLImaging;
using PNMLTokenGame;
using BaseControls;

namespace BririBex
{
    /// <summary>
    /// Summary description for PNMLImageExporterLite.
    /// </summary>
    public class PNMLImageExporterLite : SaveFileDialogWithManagedFilter
    {
        private System.ComponentModel.Container components = null;
        private float _scale = 1.0f;
        private bool _asUmlAd = false;
        /// <summary>
        /// Placeholder selection on an empty document, so the field is never null before Save
        /// supplies the real one.
        /// </summary>
        private PNML.IPNMLSelectionRO _sel = new PNML.PNMLSelection(new PNML.PNMLDocument());

        public PNMLImageExporterLite(System.ComponentModel.IContainer Container)
            : this()
        {
            //
            // Required by the Win Forms Designer
            //
            Container.Add(this);
            //
            // Required by the Win Forms Designer
            //
            InitializeComponent();

            myInitialize();


        }

        public PNMLImageExporterLite()
        {
            //
            // Required by the Win Forms Designer
            //
            InitializeComponent();

            myInitialize();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }


        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PNMLImageExporterLite));
            this.Title = "Export current view as image ...";
        }
        #endregion

        public float Scale
        {
            get
            {
                return _scale;
            }
            set
            {
                _scale = value;
            }
        }


        private void myInitialize()
        {
            // One processor handles every format; saveCurrentViewAsImage picks the encoder from
            // the chosen file's extension, not from the filter name.
            FileProcessor myFileProcessor = new FileProcessor(saveCurrentViewAsImage);
            AddProcessor("Windows bitmap", myFileProcessor, new string[]{"bmp"});
            AddProcessor("Enhanced Metafile", myFileProcessor, new string[] { "emf" });
            AddProcessor("GIF image", myFileProcessor, new string[] { "gif" });
            AddProcessor("JPEG image", myFileProcessor, new string[] { "jpeg", "jpg" });
            AddProcessor("PNG image", myFileProcessor, new string[] { "png" });
            AddProcessor("TIFF image", myFileProcessor, new string[] { "tiff", "tif" });
        }

        /// <summary>
        /// The selection and style are kept in fields because the save dialog calls back into
        /// saveCurrentViewAsImage with only the type name and path.
        /// </summary>
        public bool Save(IPNMLSelectionRO sel, bool asUmlAd)
        {
            _asUmlAd = asUmlAd;
            _sel = sel;
            // The dialog starts from the path of the document that owns the selected net.
            return Run(sel.Net.Document.FilePath);
        }


protected bool AsUmlAd
{
    get
    {
        return _asUmlAd;
    }
}

protected IPNMLSelectionRO Selection
{
    get
    {
        return _sel;
    }
}

        private bool saveCurrentViewAsImage(string fileTypeName, string filePath)
        {
            /// open the file for writing
            FileStream fs;
            try
            {
                // FileMode.Create truncates an existing file, so a failed export after this point
                // can leave it empty or partial.
                fs = new FileStream(filePath, FileMode.Create);
            }
            catch
            {
                MessageBox.Show("Cannot write to file " + filePath, "Error saving image", MessageBoxButtons.OK);
                return false;
            }

            string extension = Path.GetExtension(filePath);
            // A null result means the extension maps to no known format; the stream opened above
            // must then be closed here.
            ImageFormat fileFormat = PNMLImaging.Utilities.ImageFormat(extension);
            if (fileFormat == null)
            {
                fs.Close();
                MessageBox.Show("Could not determine image format to use, not saving the image.", "Error saving image:");
                return false;
            }
        
            try
            {
                // saveCurrentNetAsImage closes the stream itself and reports its own errors,
                // returning false rather than throwing.
                if (!saveCurrentNetAsImage(_sel, fs, fileFormat, true, _asUmlAd))
                    return false;
            }
            catch
            {
                MessageBox.Show("Cannot write to file " + filePath, "Error saving image", MessageBoxButtons.OK);
                return false;
            }
            return true;
        }

        private static void writeMetafile(Metafile mf, Stream output)
        {
            // The copy is first recorded into memory and only written to the output once the
            // metafile is complete.
            System.IO.MemoryStream buffer = new System.IO.MemoryStream();
            // A window-less Graphics provides a screen device context to use as the reference
            // device for the new metafile.
            using (Graphics srcGraphics = Graphics.FromHwnd(System.IntPtr.Zero))
            {
                IntPtr hDC = System.IntPtr.Zero;
                try
                {
                    hDC = srcGraphics.GetHdc();
                    using (Metafile memoryEmf = new Metafile(buffer, hDC))
                        {
                        using (Graphics memoryGraphics = Graphics.FromImage(memoryEmf))
                        {
                            memoryGraphics.DrawImage(mf, 0, 0);
                        }
                    }
                }
                finally
                {
                    // Runs even when GetHdc failed; the handle then still holds IntPtr.Zero.
                    srcGraphics.ReleaseHdc(hDC);
                }
            }

            // Rewind so WriteTo copies the whole recorded metafile from its start.
            buffer.Position = 0;
            buffer.WriteTo(output);
        }
    
        /// <summary>
        /// Save the current NET as an image. 
        /// </summary>
        /// <param name="sel">The selection whose net is written as an image</param>
        /// <param name="output">The stream in which to write the image; it is closed afterwards</param>
        /// <param name="imgFmt">The image format of the resulting file, e.g., ImageFormat.Png</param>
        /// <param name="useColor">True for writing a colored image; false for a monochrome image</param>
        /// <param name="asUmlAd">True for painting UML activity diagram symbols; false for painting (colored) Petri net symbols</param>
        /// <returns>True if all worked out; false otherwise</returns>
        private bool saveCurrentNetAsImage(IPNMLSelectionRO sel, Stream output, ImageFormat imgFmt, bool useColor, bool asUmlAd)
        {
            /// if we want an emf file then use writeMetafile (because saving a Metafile directly with GDI+ does not work ...)
            if (imgFmt == ImageFormat.Emf)
            {
                try
                {
                    // Scale is passed on to the imager, so 2.0 asks for a picture drawn at twice
                    // the diagram size.
                    using (Metafile mf = Imager.MetaFileWithNet(sel.Net, asUmlAd, this.Scale))
                        writeMetafile(mf, output);
                    // Unlike the bitmap branch, the stream is closed only on success; after an
                    // exception it stays open.
                    output.Close();
                }
                catch (System.Exception et)
                {
                    MessageBox.Show("export failed: " + et.Message, "Exporting to EMF ...");
                    return false;
                }
            }
            else /// for all other image formats use 'image.Save (output, imgFmt)'
            {
                try
                {
                    using (Bitmap image = Imager.BitmapWithNet(sel.Net, asUmlAd, this.Scale))
                        image.Save(output, imgFmt);
                }
                catch (System.Exception et)
                {
                    MessageBox.Show("export failed: " + et.Message, "Exporting to " + imgFmt.ToString());
                    return false;
                }
                finally
                {
                    // The stream is closed whether the encoding worked or not.
                    output.Close();
                }
            }

            return true;
        }
    }
}
