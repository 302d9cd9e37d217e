using System;
using System.Text;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using System.Resources;
using PNMLImaging ;
using PNML ;
using PNMLIO ;
using Drawing ;
using PNMLUtilities;

namespace BririBex
{
    /// <summary>
    /// Clipboard transfer of nets: PNML text for copy and paste, plus bitmap and enhanced metafile
    /// images.
    /// </summary>
    public static class CopyPaste
    {
        #region Sub-classes

        static class ClipboardMetafileHelper
        {
            [DllImport("user32.dll")]
            static extern bool OpenClipboard(IntPtr hWndNewOwner);

            [DllImport("user32.dll")]
            static extern bool EmptyClipboard();

            [DllImport("user32.dll")]
            static extern IntPtr SetClipboardData(uint uFormat, IntPtr hMem);

            [DllImport("user32.dll")]
            static extern bool CloseClipboard();

            [DllImport("Gdi32.dll")]
            static extern IntPtr CopyEnhMetaFile(IntPtr hemfSrc, IntPtr hNULL);

            [DllImport("gdi32.dll")]
            static extern bool DeleteEnhMetaFile(IntPtr hemf);

            /// <summary>
            /// Puts a copy of the metafile's handle on the clipboard; returns true only when the
            /// clipboard reports it took that copy.
            /// </summary>
            public static bool PutEnhMetafileOnClipboard(IntPtr hWnd, Metafile mf)
            {
                bool bResult = false;
                IntPtr hEMF, hEMF2;

                // GetHenhmetafile hands the handle to the caller, so this method deletes it below;
                // the Metafile object should not be drawn again after this call.
                hEMF = mf.GetHenhmetafile();
                if (!hEMF.Equals(new IntPtr(0)))
                {
                    // The clipboard owns whatever handle it is given, so a copy is passed and the
                    // original can be deleted here.
                    hEMF2 = CopyEnhMetaFile(hEMF, new IntPtr(0));
                    if (!hEMF2.Equals(new IntPtr(0)))
                    {
                        if (OpenClipboard(hWnd))
                        {
                            if (EmptyClipboard())
                            {
                                // 14 is the enhanced metafile clipboard format.
                                IntPtr hRes = SetClipboardData(14, hEMF2);
                                
                                // SetClipboardData returns the handle it stored, so equality means
                                // success.
                                bResult = hRes.Equals(hEMF2);
                                
                                CloseClipboard();
                                
                            }
                        }
                    }
                    // Only the original handle is deleted; the copy now belongs to the clipboard.
                    DeleteEnhMetaFile(hEMF);
                }
                return bResult;
            }
        }

        #endregion


        /// <summary>
        /// Delegate that supplies the HWND pointer (if any)
        /// </summary>
        /// <returns>The window handle (or System.IntPtr.Zero if none)</returns>
        public delegate IntPtr IntPtrProvider();

        /// <summary>
        /// Dump a PNML document in an object that can be put on clipboard.
        /// </summary>
        /// <param name="doc">The document to be dumped</param>
        /// <returns>The data object ready to be put on clipboard</returns>
        public static DataObject PNMLDataObject(PNMLDocument doc)
        {
            // Any export failure gives null instead of an exception.
            try
            {
                StringBuilder sb = new StringBuilder();
                
                PNMLIO.PNMLIO.Export(doc, PNMLIO.PNMLIO.XmlStringWriter(sb), null) ;
                
                DataObject dobj = new DataObject(DataFormats.UnicodeText, sb.ToString());

                return dobj;
            }
            catch (Exception)
            {
                // pass: failed to put data on clipboard
            }
            return null;
        }

        /// <summary>
        /// Read a document recorded in a data object.  See Paste.PNMLDataObject.
        /// </summary>
        /// <param name="dataObj">The data object to be decoded.</param>
        /// <returns>The document using the dataObject, or null if no document was retrieved.</returns>
        public static PNMLDocument PNMLDocFromDataObject(IDataObject dataObj)
        {
            try
            {
                if (!dataObj.GetDataPresent(DataFormats.UnicodeText))
                {
                    return null;
                }
                
                String str = dataObj.GetData(DataFormats.UnicodeText).ToString();
                
                // The text is parsed as PNML; text that is not a net throws and gives null.
                PNMLDocument doc = PNMLIO.PNMLIO.Import(PNMLIO.PNMLIO.XmlStringReader(str, true), null );

                // Only a net whose bounding box has no negative coordinates is recentred, so one
                // already around the origin is left as is.
                if ( !MathByC.HasNegativeCoordinates(doc.ContentAsSelection.BoundingBox))
                {
                    doc.ShiftOriginsToCenter();
                }

                return doc ;
            }
            catch (Exception)
            {
                // pass; fail to get right data from clipboard
            }
            return null;
        }

        /// <summary>
        /// Put a document on the clipboard as PNML text.
        /// </summary>
        /// <param name="doc">The document to copy</param>
        public static void CopyPNMLDocument(PNMLDocument doc)
        {
            // A null document leaves the clipboard unchanged.
            if (doc == null)
            {
                return;
            }

            try
            {
                // PNMLDataObject may return null on export failure; any clipboard error is
                // ignored.
                Clipboard.SetDataObject(PNMLDataObject(doc));
            }
            catch (Exception)
            {
                // failed to set on clipboard
            }
        }

        /// <summary>
        /// Copy the net to the clipboard as an EMF image (image+vector), using the specified scale.
        /// Empties the clipboard before putting the image on it.
        /// </summary>
        /// <param name="net">The net to draw.</param>
        /// <param name="asUmlAd">Whether to draw the net as a UML activity diagram</param>
        /// <param name="scale">The scale factor (>0f)</param>
        /// <param name="handleProvider">A delegate for the provided window handle</param>
        /// <returns>Whether the operation succeeded.</returns>
        public static bool CopyAsEmf(IPNMLNet net, bool asUmlAd, float scale, IntPtrProvider handleProvider)
        {
            // A window handle is required to open the clipboard, so no handle means no copy.
            if ( handleProvider == null )
            {
                return false ;
            }
            IntPtr h = handleProvider();
            if ( h == IntPtr.Zero )
            {
                return false ;
            }

            Metafile mf = Imager.MetaFileWithNet(net, asUmlAd, scale);

            if ( mf == null )
            {
                return false ;
            }

            return ClipboardMetafileHelper.PutEnhMetafileOnClipboard(h, mf);
        }

        /// <summary>
        /// Copy the net to the clipboard as an image, using the specified scale
        /// </summary>
        /// <param name="net">The net to draw.</param>
        /// <param name="asUmlAd">Whether to draw the net as a UML activity diagram</param>
        /// <param name="scale">The scale factor (>0f)</param>
        /// <returns>Whether the operation succeeded.</returns>
        public static bool CopyAsBitmap(IPNMLNet net, bool asUmlAd, float scale)
        {
            Bitmap bm = Imager.BitmapWithNet(net, asUmlAd, scale);

            // If drawing gives no bitmap, an empty data object is still set, so the clipboard is
            // cleared and true is still returned.
            DataObject dataObject = new DataObject();
            
            if (bm != null)
            {
                dataObject.SetData(DataFormats.Bitmap, true, bm);
            }

            try
            {
                Clipboard.SetDataObject(dataObject);
                return true;
            }
            catch (Exception)
            {
                // failed to set on clipboard
                return false;
            }
        }

        /// <summary>
        /// Grab a document on the clipboard that we can paste into the current PNML document.
        /// This only succeeds if the clipboard holds a PNML document as text,
        /// as put there by CopyPNMLDocument.
        /// </summary>
        /// <returns>The document to paste, or NULL if no document could be found.</returns>
        public static PNMLDocument PNMLDocumentToPaste()
        {
            // For other exceptions dataObj stays null and the check below returns null.
            IDataObject dataObj = null;
            try
            {
                dataObj = Clipboard.GetDataObject();
            }
            catch (System.Runtime.Serialization.SerializationException)
            {
                return null;
            }
            catch (ExternalException)
            {
                
                return null;
            }
            catch (Exception)
            {
                // nothing to do: other clipboard failures
            }

            if (dataObj == null || !dataObj.GetDataPresent(DataFormats.UnicodeText))
            {
                return null;
            }

            return PNMLDocFromDataObject(dataObj);
        }
    }
}
