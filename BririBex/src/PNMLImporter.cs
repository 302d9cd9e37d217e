/*
 * Loads a PNML document from disk, prompting with an open-file dialog when needed. Open decides
 * whether to show the dialog and hands the resulting path to openPnml. On failure it either
 * returns null or, when retries are allowed, asks the user and loops again with the dialog forced.
 * openPnml checks the file and picks the importer by extension. The dialog keeps its last chosen
 * file name between calls, and Open consults that name.
 */
using System;
using System.Windows.Forms;

using PNML ;
using PNMLIO ;
using System.IO ;
using PNMLUtilities ;

namespace BririBex
{
    public class PNMLImporter : System.ComponentModel.Component
    {

        private System.ComponentModel.Container components;
        private System.Windows.Forms.OpenFileDialog ofdPnml;

        public PNMLImporter( System.ComponentModel.IContainer Container ) : this()
        {
            // Required for Windows.Forms Class Composition Designer support
            Container.Add( this ) ;
        }

        public PNMLImporter()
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
                if ( components != null )
                {
                    components.Dispose() ;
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
            this.ofdPnml = new System.Windows.Forms.OpenFileDialog();
            // 
            // ofdPnml
            // 
            this.ofdPnml.Filter = "PNML nets (*.pnml;*.epnml)|*.pnml;*.epnml|All files|*.*";
            this.ofdPnml.FilterIndex = 1;
        }
        #endregion

        /// <summary>
        /// Returns the loaded document. It returns null when the user cancels the dialog or the
        /// retry prompt, or when loading fails and retryOnFailure is false. The dialog is skipped
        /// only if alwaysAskFilename is false and the dialog's remembered file name points to an
        /// existing file; in that case filename is opened exactly as passed.
        /// </summary>
        public PNMLDocument Open(String filename, bool alwaysAskFilename, bool retryOnFailure)
        {

            while (true)
            {
                if (alwaysAskFilename || !File.Exists(ofdPnml.FileName))
                {
                    if (filename != "")
                    {
                        ofdPnml.FileName = filename;
                    }
                    // The dialog opens on filename when one was given, so the user starts from the
                    // caller's suggestion.
                    if (ofdPnml.ShowDialog() != DialogResult.OK)
                    {
                        return null;
                    }
                    filename = ofdPnml.FileName;
                }

                PNMLDocument doc = openPnml(filename);
                if (doc != null || !retryOnFailure)
                {
                    return doc;
                }

                DialogResult dlgRes = MessageBox.Show(
                    "The document could not be read.  Perhaps it is not readable, has invalid contents, or is in an unsupported format.",
                    "Opening " + filename + "...", MessageBoxButtons.RetryCancel);

                if (dlgRes == DialogResult.Cancel)
                {
                    return null;
                }

                // Forcing the dialog makes every retry go through the file picker, so the loop
                // cannot reload the same failing path without new user input.
                alwaysAskFilename = true; // if the user didn't choose the right filename, why would he be right the second time?
            }
        }

        /// <summary>
        /// Returns null for an empty or missing path and for any extension other than .pnml or
        /// .epnml. Extensions are compared in lower case, so "NET.EPNML" matches. It also returns
        /// null if importing throws.
        /// </summary>
        private PNMLDocument openPnml(String filename)
        {
            if (String.IsNullOrEmpty(filename)
                || !File.Exists(filename)
                )
            {
                return null;
            }

            try
            {

                switch (Path.GetExtension(filename).ToLower())
                {
                    case ".pnml":
                    case ".epnml" :
                        {
                            return PNMLIO.PNMLIO.ImportFile(filename);
                        }
                }
            }
            catch (Exception)
            {
                // not much to do here
            }

            return null;
        }


    }
}
