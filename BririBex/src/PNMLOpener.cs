/*
 * Opens a PNML document from disk. It shows a file dialog when needed and loops through a
 * retry-or-cancel prompt when the import fails. The component owns a single OpenFileDialog,
 * created in InitializeComponent with a pnml filter, and Open reuses it on every call. Open
 * returns the imported document, or null when the user cancels at any step.
 */
using System;
using PNML;

namespace BririBex
{
	public class PNMLOpener : System.ComponentModel.Component
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components;
		private System.Windows.Forms.OpenFileDialog ofdPnml;
		//--------------------------------------------------
		public PNMLOpener(System.ComponentModel.IContainer Container)
			: this()
		{
			Container.Add(this);
		}
		//--------------------------------------------------
		public PNMLOpener()
		{
			InitializeComponent();
		}
		//--------------------------------------------------
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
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
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.ofdPnml = new System.Windows.Forms.OpenFileDialog();

			//
			// ofdPnml
			//
			this.ofdPnml.DefaultExt = "pnml";
			this.ofdPnml.Filter = "PNML files (*.pnml)|*.pnml|All files|*.*";
		}
		#endregion
		//--------------------------------------------------
		//--------------------------------------------------
		public PNMLDocument Open(string filename, bool alwaysAskFilename, bool retryOnFailure)
		{
			while(true){
				// The dialog is shown when the caller forces it, when no name was given, or when
				// the file does not exist. Cancelling the dialog ends the whole call with null.
				if(alwaysAskFilename || filename == "" || ! System.IO.File.Exists(filename))
				{
					if(ofdPnml.ShowDialog() != System.Windows.Forms.DialogResult.OK)
						return null;
					filename = ofdPnml.FileName;
				}
				try
				{
					PNMLDocument doc = PNMLIO.PNMLIO.ImportFile(filename);
					// A null import is returned as is when retryOnFailure is false. An exception,
					// however, always reaches the retry prompt below, whatever retryOnFailure
					// says.
					if(doc != null || ! retryOnFailure)
						return doc;
				}
				catch(System.Exception)
				{
				}
				System.Windows.Forms.DialogResult res = System.Windows.Forms.MessageBox.Show(
"The document could not be read.  Perhaps it is not readable or has invalid contents.",
					"Opening " + filename + "...", System.Windows.Forms.MessageBoxButtons.RetryCancel);
				if(res == System.Windows.Forms.DialogResult.Cancel)
					return null;
				// After a failed read, the next pass always shows the dialog, so Retry lets the
				// user pick another file instead of rereading the same one.
				alwaysAskFilename = true;
			}
		}
	}
}
