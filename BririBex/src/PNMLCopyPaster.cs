using System.Windows.Forms;
using System.ComponentModel;

using PNML;
using PNML.Collections;
using PNMLUtilities;
using PNMLImaging;
using PNMLIO;

namespace BririBex
{
	/// <summary>
	/// Summary description for PNMLCopyPaster.
	/// </summary>
	public class PNMLCopyPaster : System.ComponentModel.Component
	{
		private System.ComponentModel.Container components = null;
	    private float _scale = 1.0f;
	 
		public PNMLCopyPaster(System.ComponentModel.IContainer Container) : this()
		{
			//
			// Required by the Win Forms Designer
			//
			Container.Add(this);
		}

		/// <summary>
		/// Create an instance for copying/pasting ...
		/// </summary>
		public PNMLCopyPaster()
		{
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

			this.components = new System.ComponentModel.Container();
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

        public void Copy(PNMLDocument doc)
        {
            CopyPaste.CopyPNMLDocument(doc);
        }

        public void CopyAsImage(IPNMLNet net, bool asUmlAd)
        {
            // The Scale set on this component sizes the clipboard bitmap, as it does the EMF copy.
            CopyPaste.CopyAsBitmap(net, asUmlAd, Scale);
        }


        /// <summary>
        /// The handle provider is passed through to CopyPaste, which uses it for the EMF copy.
        /// </summary>
        public void CopyAsEmf(IPNMLNet net, bool asUmlAd, CopyPaste.IntPtrProvider handleProvider)
        {
            CopyPaste.CopyAsEmf(net, asUmlAd, Scale, handleProvider);
        }

        /// <summary>
        /// Whatever has been copied last is transformed into a PNMLDocument and returned
        /// as such.
        /// </summary>
        /// <returns>The PNML document made from the last item copied into the clipboard</returns>
        public PNMLDocument Copied()
        {
            return CopyPaste.PNMLDocumentToPaste();
        }
    }
}
