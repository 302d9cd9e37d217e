namespace Velvonix.UserControls {
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;

	using BririBex;
	using YasForms;
	using BririBex.UserControls;

	using PNML;
	using PNMLManagers;
	using PNMLModifiers;
	using PNMLImaging;
	using PNMLIO;
	using Drawing;
	using PNMLUtilities;
	using PNMLProperties;

	using Velvonix.Globals;
	using General = Velvonix.Globals.General;
	/// <summary>
	/// Summary description for BuildingBlocks.
	/// </summary>
	public class BuildingBlocks : System.Windows.Forms.UserControl {
		private BririBex.UserControls.DiagramStencilViewer dvStencil;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		
		public BuildingBlocks() {
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if (components != null) {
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
		private void InitializeComponent() {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BuildingBlocks));
			this.dvStencil = new BririBex.UserControls.DiagramStencilViewer();
			this.SuspendLayout();
			//
			// dvStencil
			//
			this.dvStencil.AutoCenter = true;
			this.dvStencil.AutoZoom = true;
			this.dvStencil.DiagramScale = 6.125F;
			this.dvStencil.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dvStencil.ForeColor = System.Drawing.SystemColors.Control;
			this.dvStencil.GridLineWidth = 0;
			this.dvStencil.GridOffset = new System.Drawing.Size(0, 0);
			this.dvStencil.GridSize = new System.Drawing.Size(0, 0);
			this.dvStencil.GridVisible = false;
			this.dvStencil.InUmlAdMode = false;
			this.dvStencil.LeftTopAsPnml = ((System.Drawing.PointF)(resources.GetObject("dvStencil.LeftTopAsPnml")));
			this.dvStencil.Location = new System.Drawing.Point(0, 0);
			this.dvStencil.Name = "dvStencil";
			this.dvStencil.Size = new System.Drawing.Size(152, 200);
			this.dvStencil.TabIndex = 1;
			this.dvStencil.Load += new System.EventHandler(this.dvStencil_Load);
			//
			// BuildingBlocks
			//
			this.BackColor = System.Drawing.SystemColors.Control;
			this.Controls.Add(this.dvStencil);
			this.Cursor = System.Windows.Forms.Cursors.Default;
			this.Name = "BuildingBlocks";
			this.Size = new System.Drawing.Size(152, 200);
			this.ResumeLayout(false);

		}
		#endregion
		// template for new objects
		private static readonly IPNMLModifier makeCased =
			new PNMLEachElementModifier(new PNMLSetCaseSensitivity(true));
		private static readonly IPNMLModifier makeTimed =
			new PNMLEachElementModifier(new PNMLSetTimedness(true));
		/// <summary>
		/// This fallback holds a single transition at the origin with the default node size, in a
		/// document of its own. It is used when no template file has been read.
		/// </summary>
		private static readonly IPNMLNet defaultTemplate =
			new PNMLSelection(new PNMLTransition(false, new Point(), PNMLNode.DefaultSize,
			                        	new PNMLDocument())).Net;

		private string _templateFilename;	// for Forms Designer
		private IPNMLNet _template;
		/// <summary>
		/// template file for the new objects, with forms designer
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible),
		 Browsable(true),EditorBrowsable(EditorBrowsableState.Always)]
		public string TemplateFilename {
			get { return _templateFilename; }
			set {
				// The file is read before anything is stored. On a failed read the old filename
				// and template stay as they were, so setting the same failing name again retries
				// the read.
				if (_templateFilename == value) return;
				PNMLDocument doc = readTemplateDocument(value);
				if (doc == null) return;
				_templateFilename = value;
				_template = doc;
				updateTemplate();
			}
		}
		/// <summary>
		/// Returns null when the file cannot be imported; any exception is swallowed.
		/// </summary>
		private PNMLDocument readTemplateDocument(string filename) {
			string path = PNMLUtilities.Installation.FullPathToInstalledFile(filename);
			try {
				return global::PNMLIO.PNMLIO.ImportFile(path);
			} catch(Exception) {/* file doesn't exist or can't be read */}
			return null;
		}
		private void updateTemplate() {
			// The settings are applied to a copy so the stored template never changes. The
			// modifiers only ever set true, so a fresh copy is needed for a setting switched off
			// to take effect.
			IPNMLSelection sel = _template.Clone().ContentAsSelection;;
			if (((BooleanDefinable)General.Settings.newPlacesAreCaseSensitive).Value) makeCased.Apply(sel);
			if (((BooleanDefinable)General.Settings.newTransitionsAreTimed).Value) makeTimed.Apply(sel);
			dvStencil.Initialize(sel);
		}
		private void dvStencil_Load(object sender, System.EventArgs e) {
			if (_template == null) _template = defaultTemplate;
			updateTemplate();

			// Either setting changing rebuilds the stencil through updateTemplate.
			General.Settings.newPlacesAreCaseSensitive.AddObserver(
				new ObserverDelegate(this.updateTemplate));
			General.Settings.newTransitionsAreTimed.AddObserver(
				new ObserverDelegate(this.updateTemplate));
		}
	}

}
