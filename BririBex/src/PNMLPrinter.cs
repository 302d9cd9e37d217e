using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Printing;
using System.ComponentModel;

using PNML;
using PNML.Collections;
using PNMLImaging;

namespace BririBex
{
	/// <summary>
	/// Summary description for PNMLPrinter.
	/// </summary>
	public class PNMLPrinter : System.ComponentModel.Component
	{
		private System.ComponentModel.Container components = null;
	    private System.Drawing.Printing.PrintDocument prDoc;
        private System.Windows.Forms.PrintPreviewDialog prPreviewDialog;
        private System.Windows.Forms.PageSetupDialog psDialog;
        private System.Windows.Forms.PrintDialog prDialog;
		/// <summary>
		/// Both painters draw on the one static canvas; printNet points it at the page Graphics
		/// before each net.
		/// </summary>
		private readonly PNMLImaging.visitEPNMLAndDrawPetrinet petrinetPainter_painter = new visitEPNMLAndDrawPetrinet(canvas);
		private readonly PNMLImaging.visitEPNMLAndDrawUMLActivityDiagram umlAdPainter_painter = new visitEPNMLAndDrawUMLActivityDiagram(canvas);

        private PNML.IPNMLSelectionRO selection = new PNML.PNMLSelection(new PNML.PNMLDocument());


        /// <summary>
        /// When false, the petri net file is printed as a petri net using colors, 
        /// when true the petri net file is printed as an UML activity diagram.
        /// </summary>
        private bool _useUmlAd = false;

        /// <summary>
        /// when this flag is true print to printer set to size of the content is used. So, if the content
        /// occupies more than 1 page (if it fits on paper) it will be cut off.
        /// </summary>
        private bool _fitPaperToDiagram = false;

        public PNMLPrinter(System.ComponentModel.IContainer Container) : this()
        {
            //
            // Required by the Win Forms Designer
            //
            Container.Add(this);
        }

        public PNMLPrinter()
		{
			//
			// Required by the Win Forms Designer
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

	 

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(PNMLPrinter));
            this.prDialog = new System.Windows.Forms.PrintDialog();
            this.prPreviewDialog = new System.Windows.Forms.PrintPreviewDialog();
            this.psDialog = new System.Windows.Forms.PageSetupDialog();
            this.prDoc = new System.Drawing.Printing.PrintDocument();
            // 
            // prDoc
            // 
            this.prDoc.QueryPageSettings += new System.Drawing.Printing.QueryPageSettingsEventHandler(this.prDoc_QueryPageSettings);
            this.prDoc.PrintPage += new System.Drawing.Printing.PrintPageEventHandler(this.prDoc_PrintPage);
            this.prDoc.BeginPrint += new System.Drawing.Printing.PrintEventHandler(this.prDoc_BeginPrint);
            this.prDoc.EndPrint += new System.Drawing.Printing.PrintEventHandler(this.prDoc_EndPrint);
            // 
            // prDialog
            // 
            this.prDialog.AllowSelection = true;
            this.prDialog.AllowSomePages = true;
            this.prDialog.Document = this.prDoc;
            // 
            // prPreviewDialog
            // 
            this.prPreviewDialog.AutoScrollMargin = new System.Drawing.Size(0, 0);
            this.prPreviewDialog.AutoScrollMinSize = new System.Drawing.Size(0, 0);
            this.prPreviewDialog.ClientSize = new System.Drawing.Size(400, 300);
            this.prPreviewDialog.Document = this.prDoc;
            this.prPreviewDialog.Enabled = true;
            this.prPreviewDialog.Icon = ((System.Drawing.Icon)(resources.GetObject("prPreviewDialog.Icon")));
            this.prPreviewDialog.Location = new System.Drawing.Point(109, 17);
            this.prPreviewDialog.MinimumSize = new System.Drawing.Size(375, 250);
            this.prPreviewDialog.Name = "prPreviewDialog";
            this.prPreviewDialog.TransparencyKey = System.Drawing.Color.Empty;
            this.prPreviewDialog.Visible = false;
            // 
            // psDialog
            // 
            this.psDialog.Document = this.prDoc;
        }
			#endregion

        public bool AsUmlActivityDiagram 
        {
            get 
            {
                return _useUmlAd;
            }
            set
            {
                _useUmlAd = value;
            }
        }

        public bool FitPaperToDiagram
        {
            get
            {
                return _fitPaperToDiagram;
            }
            set
            {
                _fitPaperToDiagram = value;
            }
        }

        private PNMLImaging.visitEPNMLAndDrawPetrinet petrinetPainter 
        {
            get 
            {
                return petrinetPainter_painter;
            }
        }
        private PNMLImaging.visitEPNMLAndDrawUMLActivityDiagram umlAdPainter 
        {
            get 
            {
                return umlAdPainter_painter;
            }
        }


        /// <summary>
        /// Printer validity is read from the printer settings once and then cached for the lifetime
        /// of this component.
        /// </summary>
        private bool printerSettingsFoundValid_psfv;
        private bool printerSettingsFoundValid_psfv_isset = false;
        private bool printerSettingsFoundValid 
        {
            get
            {
                if (!printerSettingsFoundValid_psfv_isset)
                    printerSettingsFoundValid_psfv = prDoc.PrinterSettings.IsValid;
                return printerSettingsFoundValid_psfv;
            }
        }

        public bool CanPrint(IPNMLSelectionRO sel)
        {
            // Printing needs a non-empty document and valid printer settings; the check casts the
            // document to PNMLNet.
            return (!((PNMLNet)((IPNMLObject)sel.Net).Document).IsEmpty && printerSettingsFoundValid);
        }

        private static readonly GdiPlusCanvas canvas = new GdiPlusCanvas();
        /// <summary>
        /// Determine the nets (pages) to print from the document of the current selection.
        /// </summary>
        private void determinePagesToPrint ()
        {
            // Print all nets; result in the prNetsToPrintEnumerator.
            IPNMLsCountableRO<IPNMLNet>  allNets = selection.Net.Document.AllNets();
            // The enumerator starts before the first net; BeginPrint moves it onto the first one.
            prNetsToPrintEnumerator = allNets.GetEnumerator();

            prDoc.PrinterSettings.MinimumPage = 1;
            // Pages are numbered from 1, one per net, so three nets give the range 1 to 3.
            prDoc.PrinterSettings.MaximumPage = allNets.Count;
            prDoc.PrinterSettings.FromPage = prDoc.PrinterSettings.MinimumPage;
            prDoc.PrinterSettings.ToPage = prDoc.PrinterSettings.MaximumPage;
        }

        /// <summary>
        /// called when the 'Print preview' function is called from the menu
        /// </summary>
        /// <param name="sel"></param>
		public void Preview(PNML.IPNMLSelectionRO sel)
		{
            selection = sel;
            // Preview does not call determinePagesToPrint; BeginPrint, raised when the preview
            // renders, sets the enumerator.
            if ( !printerSettingsFoundValid )
            {
                MessageBox.Show("No printer is set ... cannot continue.");
                return;
            }

            try {
                // Errors from the preview dialog are swallowed so a failed preview leaves the
                // application running. Mono's preview keeps a controller with a status dialog
                // (a print's) and leaves its own behind: each use sets the one it needs.
                prDoc.PrintController = new PreviewPrintController();
                prPreviewDialog.ShowDialog();
            } catch (Exception) { 
            }
		}


        /// <summary>
        /// called when the 'Print ...' function is called from the menu
        /// </summary>
        /// <param name="sel"></param>
        public void Print(PNML.IPNMLSelectionRO sel)
        {
            /// sets the global var

            selection = sel;

            // The page range must be set before the dialog opens so it offers one page per net.
            determinePagesToPrint();


            if (prDialog.ShowDialog() != DialogResult.OK)
            {
                return;
            }
            /// else
            while (true)
            {
                try
                {
                    // following line sends output to the printer ...
                    prDoc.PrintController = new StandardPrintController();
                    prDialog.Document.Print();
                    break;
                }
                catch
                {
                    if (MessageBox.Show("Error .", "Warning", MessageBoxButtons.RetryCancel) == DialogResult.Cancel)
                    {
                        break;
                    }
                    continue;
                }
            }
        }
 
        /// <summary>
        /// for printing, hook up method to function that sets the printable area according
        /// to the net (if the paper size should be the size of the net).
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void prDoc_QueryPageSettings(object sender, QueryPageSettingsEventArgs e)
        {
            if (!FitPaperToDiagram)
                return;
            // Relies on the enumerator already standing on the net about to be printed; a selection
            // is printed as its own document.
            IPNMLNet net = prDoc.PrinterSettings.PrintRange == PrintRange.Selection
                ? ((PNML.IPNMLSelectionRO)selection).AsDocument : prNetsToPrintEnumerator.Current;
            System.Drawing.Size sz;
            // The bounding box can be empty, which would give a paper size of 0,0
            sz = net.ContentAsSelection.BoundingBox.Size;
            // Clamping to at least 1 by 1 avoids a zero-sized paper for an empty diagram.
            sz = new System.Drawing.Size(Math.Max(sz.Width, 1), Math.Max(sz.Height, 1));
            // The paper is named after its size, e.g. "300x200 pixels".
            e.PageSettings.PaperSize = new PaperSize("" + sz.Width + "x" + sz.Height + " pixels", sz.Width, sz.Height);
        }


        /// <summary>
        /// called when pages are printed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void prDoc_PrintPage(object sender, PrintPageEventArgs e)
        {
            /// first print the current view that is displayed on the screen.
            if (prDoc.PrinterSettings.PrintRange == PrintRange.Selection)
            {
                // A selection print draws just the selected part, as a document, on a single page.
                printNet(((PNML.IPNMLSelectionRO)selection).AsDocument, e);
                return;
            }

            if (prNetsToPrintEnumerator == null)
            {
                return;
            }
            //
            /// else continue printing all nets
            //
            prPageNumber++;

            /// only print this page when it is not before page FromPage
            if (prDoc.PrinterSettings.FromPage <= prPageNumber)
            {
                // only print this page when it should at most be printed by page ToPage
                if ((prDoc.PrinterSettings.ToPage <= 0) || (prDoc.PrinterSettings.ToPage >= prPageNumber))
                {
                    /// print the page
            printNet(prNetsToPrintEnumerator.Current, e);
                }
            }
            // More pages follow while ToPage is not reached and the enumerator can advance to another net.
            e.HasMorePages = ((prDoc.PrinterSettings.ToPage <= 0) || (prDoc.PrinterSettings.ToPage > prPageNumber))
                && prNetsToPrintEnumerator.MoveNext();
        }
        private void printNet(PNML.IPNMLNet net, PrintPageEventArgs e)
        {
            if (net.IsEmpty)
            {
                return;
            }
            //
            e.Graphics.TranslateTransform(e.MarginBounds.Left,
                e.MarginBounds.Top); 

            // The bounding box can be empty, which would give a size of 0,0
            Rectangle box = net.ContentAsSelection.BoundingBox;
            System.Drawing.SizeF sz = new Size(Math.Max(box.Width, 1), Math.Max(box.Height, 1));
            // Scale to fit both width and height; e.g. a 1000x500 net in 800x800 margins gives
            // 0.8.
            float scale = Math.Min(Convert.ToSingle(e.MarginBounds.Width) / sz.Width,
                Convert.ToSingle(e.MarginBounds.Height) / sz.Height);
            // Nets are only shrunk, never enlarged, to fit the page.
            if (scale < 1) e.Graphics.ScaleTransform(scale, scale);
            // Shift the bounding box's corner to the origin so any empty space left of and above
            // the net is not printed.
            e.Graphics.TranslateTransform(-box.Left, -box.Top);

            visitEPNMLAndDraw painter = (AsUmlActivityDiagram) ? (visitEPNMLAndDraw)umlAdPainter : (visitEPNMLAndDraw)petrinetPainter;
            canvas.Graphics = e.Graphics;
            painter.visitNet(net);
        }

        private void prDoc_BeginPrint(object sender, PrintEventArgs e)
        {
            /// Set the new enumerator value

            int fromPage = prDoc.PrinterSettings.FromPage;
            int toPage = prDoc.PrinterSettings.ToPage;
            determinePagesToPrint();
            if (prDoc.PrinterSettings.PrintRange == PrintRange.SomePages)
            {
                prDoc.PrinterSettings.FromPage = fromPage;
                prDoc.PrinterSettings.ToPage = toPage;
            }

            if (prDoc.PrinterSettings.PrintRange == PrintRange.Selection)
            {
                prDoc.DocumentName = "selection";
            }
            else
            {
                prDoc.DocumentName = ((PNMLObject)((IPNMLObject)selection.Net).Document).Name;
                // set it to something different if name does not exist ... "document" bsp.
                if (prDoc.DocumentName == "") prDoc.DocumentName = "document";

                /// Start enumeration with first element, and at start ...
                if (!prNetsToPrintEnumerator.MoveNext())
                {
                    return;
                }
            }

            // Set the page number to zero because we are just beginning to print.
            prPageNumber = 0;
            // Skip the nets before FromPage so no sheets are emitted for them.
            while (prPageNumber + 1 < prDoc.PrinterSettings.FromPage && prNetsToPrintEnumerator.MoveNext())
                prPageNumber++;

        }

        private void prDoc_EndPrint(object sender, PrintEventArgs e)
        {
            // Dropping the enumerator makes later PrintPage calls return without printing until
            // the next BeginPrint.
            prNetsToPrintEnumerator = null;
            prPageNumber = 0;
        }



        public void PageSetup(IPNMLSelectionRO es)
        {
            selection = es;
            if (!printerSettingsFoundValid)
            {
                MessageBox.Show("No printer is set ... cannot continue."); 
                return;
            }

            // Page setup changes the PrintDocument shared with the print and preview dialogs.
            psDialog.ShowDialog();
        }

        /// <summary>
        /// Print all pages.
        /// </summary>
        PNML.Collections.IPNMLEnumerator<IPNMLNet> prNetsToPrintEnumerator;

        /// <summary>
        /// Used to determine which page gets printed which decides which
        /// net is printed
        /// </summary>
        private int prPageNumber;
    }
}
