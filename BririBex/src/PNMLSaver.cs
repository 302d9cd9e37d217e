/*
 * Writes the document behind a selection to a PNML file. It asks for a target path through a save
 * dialog unless an existing path may be reused. Save picks the path and stores it in the
 * document's FilePath before calling saveAsPNML, which writes to FilePath and reports write errors
 * in a message box. If the write fails, Save restores the previous FilePath.
 */
using System;
using System.Windows.Forms;
using System.Xml ;

using PNML ;
using PNMLIO ;
using PNMLTokenGame ;
using System.IO ;
using Drawing ;

namespace BririBex
{
    public class PNMLSaver : System.ComponentModel.Component
    {

        private System.ComponentModel.Container components;
        private System.Windows.Forms.SaveFileDialog sfdPnml;

        public PNMLSaver( System.ComponentModel.IContainer Container ) : this()
        {
            // Required for Windows.Forms Class Composition Designer support
            Container.Add( this ) ;

        }
        /// <summary>
        /// Starts as true, so Save shows the dialog until a caller sets AlwaysAskFilename to false.
        /// </summary>
        private bool _alwaysAskFilename = true ;
		public PNMLSaver()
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
            this.sfdPnml = new System.Windows.Forms.SaveFileDialog();
            // 
            // sfdPnml
            // 
            this.sfdPnml.DefaultExt = "pnml";
            this.sfdPnml.Filter = "PNML files|*.pnml|All files|*.*";
            this.sfdPnml.Title = "Save As ...";
        }
        #endregion

        public bool AlwaysAskFilename
        {
            get
            {
                return _alwaysAskFilename;
            }
            set
            {
                _alwaysAskFilename = value;
            }
        }

        /// <summary>
        /// Writes the whole document of the selection's net. The selection is used only to reach
        /// that document. If creating the writer or exporting throws, it shows the error text and
        /// returns false.
        /// </summary>
        private bool saveAsPNML(IPNMLSelectionRO sel )
        {

            PNMLDocument doc = sel.Net.Document ;
            String filename = doc.FilePath ;

            try
            {
                XmlWriter writer = PNMLIO.PNMLIO.XmlFileWriter(filename) ;
                PNMLIO.PNMLIO.Export(doc,writer, null) ;
            }
            catch (Exception e)
            {

                MessageBox.Show("Failed to write PNML document: "+e.Message );

                return false ;

            }

            return true;
        }

        
        public bool Save(IPNMLSelectionRO sel )
        {

            PNMLDocument doc = sel.Net.Document ;

            // if filename already set, then don't ask for it
            // and hope that nobody has deleted it in the meantime.
            if (!AlwaysAskFilename && doc.FilePath != "" && File.Exists(doc.FilePath))
            {
                return saveAsPNML(sel);
            }

            // The dialog opens on the current path, so confirming without changes saves over the
            // same file.
            sfdPnml.FileName = doc.FilePath;
            if (sfdPnml.ShowDialog() != DialogResult.OK)
            {
                return false;
            }

            String backupFilename = doc.FilePath;

            // FilePath must be set before the call, because saveAsPNML takes its target from the
            // document and not from the dialog.
            doc.FilePath = sfdPnml.FileName;

            try
            {
                if ( saveAsPNML(sel) )
                {
                    return true ;
                }
                
                // Restoring the old path keeps the document pointing at its previous file when the
                // new one could not be written. The same restore happens below when an exception
                // escapes.
                doc.FilePath = backupFilename ;

                return false ;

            }
            catch (Exception e)
            {
                doc.FilePath = backupFilename;
                throw e ;
            }

        }
    }
}
