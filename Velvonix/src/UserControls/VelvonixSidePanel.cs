/*
 * A WinForms side panel that switches the interface between editing, manual running and automatic
 * running, and shows the tools for each mode. The mode is held in one InterfaceModeObservable. The
 * radio buttons push values into it, and its Changed event drives reflectModeChange, which updates
 * the buttons and which groups are visible. The panel also exposes the simulation limits owned by
 * ucMaxGameCounts and loads interaction patterns from a PNML file into ucInterPats. Callers feed
 * nets and a selector into ucNetTree, whose document converter is installed on Load.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Diagnostics;
using System.Drawing;

namespace Velvonix.UserControls
{
	public class VelvonixSidePanel : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.Container components;
		private System.Windows.Forms.GroupBox gbMode;
		private System.Windows.Forms.RadioButton rbEdit;
		private System.Windows.Forms.RadioButton rbAnimate;
		private System.Windows.Forms.RadioButton rbSimulate;
		private YasForms.UserControls.MaxSimulationCounts ucMaxGameCounts;
		private BuildingBlocks ucBuildingBlocks;
		private System.Windows.Forms.TabPage tpBuildingBlocks;
		private System.Windows.Forms.TabControl tcEditing;
		private System.Windows.Forms.TabPage tpInteractionPatterns;
		private YasForms.UserControls.NetTreeView ucInterPats;
		private System.Windows.Forms.SplitContainer spcSidePanel;
		private System.Windows.Forms.GroupBox gbEditing;
		/// <summary>
		/// Starts at InterfaceMode.none. The designer's checked Edit button does not change it,
		/// because the handlers ignore CheckedChanged until the handle is created.
		/// </summary>
		private readonly InterfaceModeObservable _mo = new InterfaceModeObservable(InterfaceMode.none);
		private YasForms.UserControls.NetTreeView ucNetTree;

		public VelvonixSidePanel()
		{
			InitializeComponent();
			// Must follow InitializeComponent, because myInitialize uses ucNetTree, which is still
			// null before the designer code runs.
			myInitialize();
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
		[DebuggerStepThrough]
		private void InitializeComponent()
		{
            this.gbMode = new System.Windows.Forms.GroupBox();
            this.rbEdit = new System.Windows.Forms.RadioButton();
            this.rbAnimate = new System.Windows.Forms.RadioButton();
            this.rbSimulate = new System.Windows.Forms.RadioButton();
            this.spcSidePanel = new System.Windows.Forms.SplitContainer();
            this.gbEditing = new System.Windows.Forms.GroupBox();
            this.tcEditing = new System.Windows.Forms.TabControl();
            this.tpBuildingBlocks = new System.Windows.Forms.TabPage();
            this.tpInteractionPatterns = new System.Windows.Forms.TabPage();
            this.ucBuildingBlocks = new Velvonix.UserControls.BuildingBlocks();
            this.ucInterPats = new YasForms.UserControls.NetTreeView();
            this.ucMaxGameCounts = new YasForms.UserControls.MaxSimulationCounts();
            this.ucNetTree = new YasForms.UserControls.NetTreeView();
            this.gbMode.SuspendLayout();
            this.spcSidePanel.Panel1.SuspendLayout();
            this.spcSidePanel.Panel2.SuspendLayout();
            this.spcSidePanel.SuspendLayout();
            this.gbEditing.SuspendLayout();
            this.tcEditing.SuspendLayout();
            this.tpBuildingBlocks.SuspendLayout();
            this.tpInteractionPatterns.SuspendLayout();
            this.SuspendLayout();
            // 
            // gbMode
            // 
            this.gbMode.Controls.Add(this.rbEdit);
            this.gbMode.Controls.Add(this.rbAnimate);
            this.gbMode.Controls.Add(this.rbSimulate);
            this.gbMode.Dock = System.Windows.Forms.DockStyle.Top;
            this.gbMode.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.gbMode.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.gbMode.Location = new System.Drawing.Point(0, 0);
            this.gbMode.Margin = new System.Windows.Forms.Padding(3, 0, 3, 3);
            this.gbMode.Name = "gbMode";
            this.gbMode.Size = new System.Drawing.Size(160, 100);
            this.gbMode.TabIndex = 36;
            this.gbMode.TabStop = false;
            this.gbMode.Text = "mode";
            // 
            // rbEdit
            // 
            this.rbEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.rbEdit.Checked = true;
            this.rbEdit.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rbEdit.Location = new System.Drawing.Point(16, 17);
            this.rbEdit.Name = "rbEdit";
            this.rbEdit.Size = new System.Drawing.Size(137, 24);
            this.rbEdit.TabIndex = 27;
            this.rbEdit.TabStop = true;
            this.rbEdit.Text = "Edit";
            this.rbEdit.CheckedChanged += new System.EventHandler(this.rbEdit_CheckedChanged);
            // 
            // rbAnimate
            // 
            this.rbAnimate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.rbAnimate.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rbAnimate.Location = new System.Drawing.Point(16, 41);
            this.rbAnimate.Name = "rbAnimate";
            this.rbAnimate.Size = new System.Drawing.Size(137, 24);
            this.rbAnimate.TabIndex = 28;
            this.rbAnimate.Text = "Run manually";
            this.rbAnimate.CheckedChanged += new System.EventHandler(this.rbAnimate_CheckedChanged);
            // 
            // rbSimulate
            // 
            this.rbSimulate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.rbSimulate.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rbSimulate.Location = new System.Drawing.Point(16, 65);
            this.rbSimulate.Name = "rbSimulate";
            this.rbSimulate.Size = new System.Drawing.Size(137, 24);
            this.rbSimulate.TabIndex = 35;
            this.rbSimulate.Text = "Run automatically";
            this.rbSimulate.CheckedChanged += new System.EventHandler(this.rbSimulate_CheckedChanged);
            // 
            // spcSidePanel
            // 
            this.spcSidePanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.spcSidePanel.Location = new System.Drawing.Point(0, 100);
            this.spcSidePanel.Name = "spcSidePanel";
            this.spcSidePanel.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // spcSidePanel.Panel1
            // 
            this.spcSidePanel.Panel1.Controls.Add(this.gbEditing);
            this.spcSidePanel.Panel1.Controls.Add(this.ucMaxGameCounts);
            // 
            // spcSidePanel.Panel2
            // 
            this.spcSidePanel.Panel2.Controls.Add(this.ucNetTree);
            this.spcSidePanel.Size = new System.Drawing.Size(160, 371);
            this.spcSidePanel.SplitterDistance = 226;
            this.spcSidePanel.TabIndex = 45;
            // 
            // gbEditing
            // 
            this.gbEditing.Controls.Add(this.tcEditing);
            this.gbEditing.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gbEditing.Location = new System.Drawing.Point(0, 0);
            this.gbEditing.Name = "gbEditing";
            this.gbEditing.Size = new System.Drawing.Size(160, 226);
            this.gbEditing.TabIndex = 41;
            this.gbEditing.TabStop = false;
            this.gbEditing.Text = "building blocks";
            // 
            // tcEditing
            // 
            this.tcEditing.Controls.Add(this.tpBuildingBlocks);
            this.tcEditing.Controls.Add(this.tpInteractionPatterns);
            this.tcEditing.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tcEditing.Location = new System.Drawing.Point(3, 16);
            this.tcEditing.Name = "tcEditing";
            this.tcEditing.SelectedIndex = 0;
            this.tcEditing.Size = new System.Drawing.Size(154, 207);
            this.tcEditing.TabIndex = 43;
            // 
            // tpBuildingBlocks
            // 
            this.tpBuildingBlocks.Controls.Add(this.ucBuildingBlocks);
            this.tpBuildingBlocks.Location = new System.Drawing.Point(4, 22);
            this.tpBuildingBlocks.Name = "tpBuildingBlocks";
            this.tpBuildingBlocks.Padding = new System.Windows.Forms.Padding(3);
            this.tpBuildingBlocks.Size = new System.Drawing.Size(146, 181);
            this.tpBuildingBlocks.TabIndex = 0;
            this.tpBuildingBlocks.Text = "bld. blocks";
            this.tpBuildingBlocks.UseVisualStyleBackColor = true;
            // 
            // tpInteractionPatterns
            // 
            this.tpInteractionPatterns.Controls.Add(this.ucInterPats);
            this.tpInteractionPatterns.Location = new System.Drawing.Point(4, 22);
            this.tpInteractionPatterns.Name = "tpInteractionPatterns";
            this.tpInteractionPatterns.Padding = new System.Windows.Forms.Padding(3);
            this.tpInteractionPatterns.Size = new System.Drawing.Size(146, 181);
            this.tpInteractionPatterns.TabIndex = 1;
            this.tpInteractionPatterns.Text = "interac. patterns";
            this.tpInteractionPatterns.UseVisualStyleBackColor = true;
            // 
            // ucBuildingBlocks
            // 
            this.ucBuildingBlocks.BackColor = System.Drawing.SystemColors.Control;
            this.ucBuildingBlocks.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
            this.ucBuildingBlocks.Cursor = System.Windows.Forms.Cursors.Default;
            this.ucBuildingBlocks.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucBuildingBlocks.Location = new System.Drawing.Point(3, 3);
            this.ucBuildingBlocks.Name = "ucBuildingBlocks";
            this.ucBuildingBlocks.Size = new System.Drawing.Size(140, 175);
            this.ucBuildingBlocks.TabIndex = 39;
            this.ucBuildingBlocks.TemplateFilename = null;
            // 
            // ucInterPats
            // 
            this.ucInterPats.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucInterPats.Location = new System.Drawing.Point(3, 3);
            this.ucInterPats.Margin = new System.Windows.Forms.Padding(0);
            this.ucInterPats.Name = "ucInterPats";
            this.ucInterPats.Size = new System.Drawing.Size(140, 175);
            this.ucInterPats.TabIndex = 43;
            // 
            // ucMaxGameCounts
            // 
            this.ucMaxGameCounts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucMaxGameCounts.Location = new System.Drawing.Point(0, 0);
            this.ucMaxGameCounts.Name = "ucMaxGameCounts";
            this.ucMaxGameCounts.Size = new System.Drawing.Size(160, 226);
            this.ucMaxGameCounts.TabIndex = 27;
            // 
            // ucNetTree
            // 
            this.ucNetTree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucNetTree.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ucNetTree.Location = new System.Drawing.Point(0, 0);
            this.ucNetTree.Name = "ucNetTree";
            this.ucNetTree.Size = new System.Drawing.Size(160, 141);
            this.ucNetTree.TabIndex = 40;
            this.ucNetTree.TabStop = false;
            this.ucNetTree.VisibleChanged += new System.EventHandler(this.ucTreeView_VisibleChanged);
            // 
            // VelvonixSidePanel
            // 
            this.Controls.Add(this.spcSidePanel);
            this.Controls.Add(this.gbMode);
            this.Margin = new System.Windows.Forms.Padding(3, 0, 3, 3);
            this.Name = "VelvonixSidePanel";
            this.Size = new System.Drawing.Size(160, 471);
            this.Load += new System.EventHandler(this.VelvonixSidePanel_Load);
            this.gbMode.ResumeLayout(false);
            this.spcSidePanel.Panel1.ResumeLayout(false);
            this.spcSidePanel.Panel2.ResumeLayout(false);
            this.spcSidePanel.ResumeLayout(false);
            this.gbEditing.ResumeLayout(false);
            this.tcEditing.ResumeLayout(false);
            this.tpBuildingBlocks.ResumeLayout(false);
            this.tpInteractionPatterns.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

		private void myInitialize()
		{
			// The mode change is routed through reflectModeChange, and both name settings repaint
			// the subnet tree.
			_mo.Changed += new InterfaceModeObservable.ChangedEventHandler(reflectModeChange);
			Globals.General.Settings.drawAssignedNames.AddObserver(ucNetTree.Invalidate);
			Globals.General.Settings.drawIdentifiers.AddObserver(ucNetTree.Invalidate);
		}

		/// <summary>
		/// Gets the editing mode.
		/// </summary>
		/// <value>The editing mode.</value>
		public InterfaceModeObservable Mode {
			// Callers change the mode through this object's SetValue. The change then reaches the
			// radio buttons and panels through the Changed subscription made in myInitialize.
			get { return _mo; }
		}

		/// <summary>
		/// Always reports false and ignores assignments.
		/// </summary>
		public bool NetAssignmentsVisible { get { return false; } set { } }

		public bool SubnetTreeviewVisible { 
			get { return ucNetTree.Visible; }
			set { ucNetTree.Visible = value; }
		}

		/// <summary>
		/// Passes straight through to ucBuildingBlocks, so this control keeps no copy of the name.
		/// </summary>
		public string BuildingBlocksFilename {
			get { return ucBuildingBlocks.TemplateFilename; }
			set { ucBuildingBlocks.TemplateFilename = value; }
		}

		string _interactionPatternsFilename;
		public string InteractionPatternsFilename {
			get { return _interactionPatternsFilename; }
			set {
				// An unchanged name skips the reimport. The field is set only after the import
				// succeeds, so a failed load leaves the old name and the old net in place.
				if (_interactionPatternsFilename==value) return;
				try {
					// The name is resolved against the installation directory before import. The
					// imported document then goes through implementInterPats, and the result is
					// handed to ucInterPats.SetNet.
					PNML.PNMLDocument pD = PNMLIO.PNMLIO.ImportFile(PNMLUtilities.Installation.FullPathToInstalledFile(value));
					ucInterPats.SetNet(implementInterPats(pD));
					_interactionPatternsFilename = value;
				} catch (Exception exc) { 
					// Any read or convert failure is wrapped and rethrown, so the caller sees
					// every cause as one initialization error.
					throw new ApplicationException("Fatal initialization error: cannot read interaction patterns",exc);
				}
			}
		}


		/// <summary>
		/// One converter, built once and shared by every instance. It wraps
		/// PNMLImplementInteractionPatterns in PNMLRecursively and exposes its NetToDocument method
		/// as the conversion the interaction-patterns setter applies.
		/// </summary>
		static PNML.Collections.PNMLConverter<PNML.IPNMLNet, PNML.PNMLDocument>
			implementInterPats = new PNML.Collections.PNMLConverter<PNML.IPNMLNet, PNML.PNMLDocument>((new PNMLModifiers.PNMLRecursively(new PNMLModifiers.PNMLImplementInteractionPatterns(),false)).NetToDocument);

		/// <summary>
		/// MaxTime and the two counts below return the observables held by ucMaxGameCounts, so
		/// subscribers see values edited in that child control.
		/// </summary>
		public PNMLUtilities.IDoubleObservable MaxTime { 
			get { return ucMaxGameCounts.MaxTime; }
		}
		public PNMLUtilities.IIntegerObservable MaxNrCasesGenerated { 
			get { return ucMaxGameCounts.MaxNrCasesGenerated; }
		}
		public PNMLUtilities.IIntegerObservable MaxNrCasesCompleted { 
			get { return ucMaxGameCounts.MaxNrCasesCompleted; }
		}

		private bool RefreshDragAndDropImages_alreadyInvalidating = false;
		public void RefreshDragAndDropImages()
		{
			// The flag stops a reentrant call from invalidating again while the first invalidate
			// is still running.
			if (RefreshDragAndDropImages_alreadyInvalidating) return;
			RefreshDragAndDropImages_alreadyInvalidating = true;
			ucBuildingBlocks.Invalidate();
			RefreshDragAndDropImages_alreadyInvalidating = false;
		}


		/// <summary>
		/// Replaces the net shown in the subnet tree. What the tree produces from it depends on the
		/// converter set in VelvonixSidePanel_Load.
		/// </summary>
		public void UpdateTreeview(PNML.IPNMLNet net) {
			ucNetTree.SetNet(net);
		}

		/// <summary>
		/// Hands the command to the subnet tree, which stores it as its net selector.
		/// </summary>
		public void OnSelected(PNMLUtilities.Command netSelector) {
			ucNetTree.SetNetSelector(netSelector);
		}
	
		/// <summary>
		/// The three radio buttons, the editing tabs and the simulation limits all follow the
		/// observable mode. Editing tabs appear only in edit mode and limits only in automatic
		/// mode.
		/// </summary>
		private void reflectModeChange()
		{
			// Each flag is read separately from Mode. For example, in InterfaceMode.none all three
			// are false, so every button is unchecked and both the editing group and the limits
			// are hidden.
			bool editMode = Mode.InEditMode;
			bool manualGameMode = Mode.InManualGameMode;
			bool autoGameMode = Mode.InAutogameMode;

			rbEdit.Checked = editMode;
			rbAnimate.Checked = manualGameMode;
			rbSimulate.Checked = autoGameMode;

			gbEditing.Visible = editMode;
			gbEditing.Enabled = editMode;
			// ucMaxGameCounts and gbEditing both fill Panel1. Edit mode shows only the editing
			// group, automatic mode shows only the limits, and manual mode hides both.
			ucMaxGameCounts.Visible = autoGameMode;

		}

		private void rbEdit_CheckedChanged(object sender, EventArgs e)
		{
			// Checking a radio button also unchecks its siblings, and both raise CheckedChanged.
			// Only the newly checked one, and only once the handle exists, pushes a mode, so
			// designer setup and the echo from reflectModeChange set no value.
			if (rbEdit.Checked && this.Created) {
				Mode.SetValue(InterfaceMode.editing);				
			} 
		}

		private void rbAnimate_CheckedChanged(object sender, EventArgs e)
		{
			// Same guard as rbEdit_CheckedChanged, pushing handGaming.
			if (rbAnimate.Checked && this.Created) {
				Mode.SetValue(InterfaceMode.handGaming);				
			} 
		}

		private void rbSimulate_CheckedChanged(object sender, EventArgs e)
		{
			// Same guard again, pushing autoGaming.
			if (rbSimulate.Checked && this.Created) {
				Mode.SetValue(InterfaceMode.autoGaming);				
			} 
		}

		private void ucTreeView_VisibleChanged(object sender, EventArgs e)
		{

		}

		private void VelvonixSidePanel_Load(object sender, EventArgs e)
		{
			// Converters are set on Load rather than in the constructor, so they are in place
			// before the trees are used.
			ucNetTree.SetDocumentConverter((new PNMLModifiers.PNMLChangeToSubnet()).NetToDocument);
			ucInterPats.SetDocumentConverter(endpointOrElsePatternSelector);
		}

		/// <summary>
		/// Both modifiers are static, so all panels share them. epSelector is always tried before
		/// ipSelector.
		/// </summary>
		static PNMLModifiers.IPNMLModifier epSelector = new PNMLModifiers.PNMLUpAndSelectEP();
		static PNMLModifiers.IPNMLModifier ipSelector = new PNMLModifiers.PNMLSelectInterPatImpls();

		/// <summary>
		/// Tries the endpoint selector first and, if it yields a document with a page, shifts that
		/// page's centre to the origin and returns it. Otherwise the pattern selector's result is
		/// centred on its port instead, and it may come back uncentred or null.
		/// </summary>
		private static PNML.PNMLDocument endpointOrElsePatternSelector(PNML.IPNMLNet net) { 
			PNML.PNMLDocument r = epSelector.NetToDocument(net);
			if (r!=null) {
				if (r.page.One!=null) {
					// The offset is the negated page centre. For example, a page centred at (40,
					// 25) is offset by (-40, -25), which moves its centre to (0, 0).
					r.Offset(Drawing.MathByC.Minus(r.page.One.Center));
					return r;
				}
			}
			// Reached both when epSelector returns null and when its document has no page; in the
			// second case that document is discarded.
			r = ipSelector.NetToDocument(net);
			if (r!=null) {
				if (r.port.One!=null) {
					r.Offset(Drawing.MathByC.Minus(r.port.One.Center));
				}
			}
			// Null whenever ipSelector returns null, and uncentred when its document has no port.
			return r;
		}
	}
}
