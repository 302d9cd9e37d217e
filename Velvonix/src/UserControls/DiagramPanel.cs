/*
 * Hosts three diagram viewers at the same position and shows only the one that matches the
 * observable Mode: the editor, the manual token-game viewer and the auto-game viewer. On a mode
 * change, reflectModeChange swaps the visible viewer and carries over its top-left point; a game
 * viewer also gets a fresh copy of the editor's net. Once the panel loads, it observes global
 * settings for zoom, grid, centering, dragging and FIFO consumption and pushes them to every
 * viewer, while a viewer's scale changes are written back to the zoom setting. The command bars
 * call back Apply, Applies and executing: print and zoom commands are handled here, and the rest
 * go to a viewer.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Velvonix.UserControls
{
	public class DiagramPanel : System.Windows.Forms.UserControl
	{
		///<summary>
		/// Interaction mode for the panel.
		///</summary>
		private readonly InterfaceModeObservable _mode = new InterfaceModeObservable(InterfaceMode.none);

		private System.ComponentModel.IContainer components;
		private DiagramEditor ucDiagramEditor;
		private AutoGameViewSwitch ucAutoGameViewSwitch;
		private VelvonixCommandBars ucVelvonixCommandBars;

		#region Controls in general
		private ZoomSelector ucZoomSelector;
		private BririBex.PNMLPrinter cPnmlPrinter;
		private BririBex.UserControls.DiagramManualGamePanel ucManualGamePanel;
		private DiagramAutoGamePanel ucAutoGamePanel;
		#endregion

		/// <summary>
		/// Built on first use and cached, in the order editor, manual-game viewer, auto-game
		/// viewer. The scale and auto flags are read from the first entry, so the editor's values
		/// stand for the panel. Must only be read after InitializeComponent has created the three
		/// controls.
		/// </summary>
		private BririBex.UserControls.DiagramViewer[] diagramViewers
		{
			get
			{
				if (_diagramViewers_viewers == null)
					_diagramViewers_viewers = new BririBex.UserControls.DiagramViewer[] { ucDiagramEditor, ucManualGamePanel.DiagramViewer, ucAutoGamePanel.DiagramViewer };
				return _diagramViewers_viewers;
			}
		}
		/// <summary>
		/// Auto-game mode is checked before manual mode; the none and editing modes both fall
		/// through to the editor.
		/// </summary>
		private BririBex.UserControls.DiagramViewer activeViewer
		{
			get
			{
				if (Mode.InAutogameMode) return ucAutoGamePanel.DiagramViewer;
				if (Mode.InManualGameMode) return ucManualGamePanel.DiagramViewer;
				return ucDiagramEditor;
			}
		}

		[
			System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible),
			System.ComponentModel.Category("DiagramLayout")
		]
		public float DiagramScale
		{
			// Returns the first viewer's scale; the throw is reached only when the array is empty.
			get {foreach(BririBex.UserControls.DiagramViewer dv in diagramViewers) return dv.DiagramScale; throw new System.ApplicationException("BUG: diagram panel has no viewers.");}
			set
			{
				// Equal values return early, which also ends the round trip where the zoom
				// setting's observer calls back into this setter with the scale just set.
				if (value == DiagramScale) return;
				// any change to zoom level breaks auto zoom (but setting autozoom may set zoom level: this is intentional).
				if (AutoZoom)
				{
					// Turning AutoZoom off here also clears the autoZoom setting, because the
					// AutoZoom setter stores every real change.
					AutoZoom = false;
					refreshToolbarControls();
				}
				// Every viewer gets the same scale, so switching modes keeps the zoom level.
				foreach(BririBex.UserControls.DiagramViewer dv in diagramViewers) dv.DiagramScale = value;
			}
		}
		[System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible),
		System.ComponentModel.Category("DiagramLayout")]
		public bool AutoCenter
		{
			get {foreach(BririBex.UserControls.DiagramViewer dv in diagramViewers) return dv.AutoCenter; throw new System.ApplicationException("BUG: diagram panel has no viewers.");}
			set
			{
				// Only a real change is written to the autoCenter setting, whose observer
				// (registered in DiagramPanel_Load) calls this setter again; the viewers are
				// updated on every call.
				if (value != AutoCenter) Velvonix.Globals.General.Settings.autoCenter.Value = value;
				foreach(BririBex.UserControls.DiagramViewer dv in diagramViewers) dv.AutoCenter = value;
			}
		}
		[System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible),
		System.ComponentModel.Category("DiagramLayout")]
		public bool AutoZoom
		{
			get {foreach(BririBex.UserControls.DiagramViewer dv in diagramViewers) return dv.AutoZoom; throw new System.ApplicationException("BUG: diagram panel has no viewers.");}
			set
			{
				// Same pattern as AutoCenter: a change is stored in the autoZoom setting before
				// all viewers are updated.
				if (value != AutoZoom) Velvonix.Globals.General.Settings.autoZoom.Value = value;
				foreach(BririBex.UserControls.DiagramViewer dv in diagramViewers) dv.AutoZoom = value;
			}
		}
		private void reflectZoomChange()
		{
			// Converts the stored zoom value to float; the DiagramScale setter ignores it when it
			// equals the current scale.
			this.DiagramScale = System.Convert.ToSingle(Velvonix.Globals.General.Settings.zoom.Value);
		}
		private bool _inReflectDiagramScaleChange = false;
		/// <summary>
		/// Raised by each viewer's DiagramScaleChanged. It copies the first viewer's scale into the
		/// zoom setting, and the loop body returns after that one viewer. The flag blocks re-entry
		/// while the setting's observers run, for example when they set DiagramScale and the
		/// viewers raise DiagramScaleChanged again.
		/// </summary>
		private void reflectDiagramScaleChange()
		{
			// recursion happens when changing zoom level many times very quickly.
			if (_inReflectDiagramScaleChange) return;
			try
			{
				_inReflectDiagramScaleChange = true;
				foreach(BririBex.UserControls.DiagramViewer dv in diagramViewers)
				{
					Velvonix.Globals.General.Settings.zoom.Value = dv.DiagramScale;
					return;
				}
			}
			finally {_inReflectDiagramScaleChange = false;}
		}
		private void reflectGridChange()
		{
			int i = Velvonix.Globals.General.Settings.gridSize.Value;
			System.Drawing.Size size = new System.Drawing.Size(i, i);
			// grid offset derived from gridAround and gridSize.
			int j = 0;
			// Grid cells are square. With gridAround on, the offset is half the size by integer
			// division: size 10 gives offset (5,5) and size 7 gives (3,3). Otherwise the offset
			// stays (0,0).
			if (Velvonix.Globals.General.Settings.gridAround.Value) j = Velvonix.Globals.General.Settings.gridSize.Value / 2;
			System.Drawing.Size offset = new System.Drawing.Size(j, j);
			// The same size and offset go to all three viewers, so every mode shows the same grid.
			this.ucDiagramEditor.GridSize = size;
			this.ucDiagramEditor.GridOffset = offset;
			this.ucManualGamePanel.DiagramViewer.GridSize = size;
			this.ucManualGamePanel.DiagramViewer.GridOffset = offset;
			this.ucAutoGamePanel.DiagramViewer.GridSize = size;
			this.ucAutoGamePanel.DiagramViewer.GridOffset = offset;
		}
		private void reflectGridVisibility()
		{
			// Visibility is observed separately from size and offset, so toggling drawGrid leaves
			// those unchanged.
			bool b = Velvonix.Globals.General.Settings.drawGrid.Value;
			this.ucDiagramEditor.GridVisible = b;
			this.ucManualGamePanel.DiagramViewer.GridVisible = b;
			this.ucAutoGamePanel.DiagramViewer.GridVisible = b;
		}
		#region NetOrContentChanged event
		/// <summary>
		/// Subscribers receive a provider built from the active viewer's SelectionCopy method.
		/// </summary>
		public delegate void NetOrContentChangedEventHandler(PNML.IPNMLSelectionProvider netCloner);
		NetOrContentChangedEventHandler NetOrContentChangedEvent;
		public event NetOrContentChangedEventHandler NetOrContentChanged
		{
			add {NetOrContentChangedEvent += value;}
			remove {NetOrContentChangedEvent -= value;}
		}
		private void reflectNetOrContentChanged()
		{
			refreshToolbarControls();
			// SelectionCopy is passed as a method group and not called, so the provider holds a
			// delegate bound to whichever viewer was active when the event fired.
			if (NetOrContentChangedEvent != null) NetOrContentChangedEvent(new PNML.IPNMLSelectionProvider(this.activeViewer.SelectionCopy));
		}
		#endregion
		#region FilepathChanged event
		public delegate void FilepathChangedEventHandler(string filePath);
		FilepathChangedEventHandler FilepathChangedEvent;
		public event FilepathChangedEventHandler FilepathChanged
		{
			add {FilepathChangedEvent += value;}
			remove {FilepathChangedEvent -= value;}
		}
		private void reflectFilepathChanged(string fp)
		{
			// Relays the editor's FilepathChanged with the path unchanged.
			if (FilepathChangedEvent != null) FilepathChangedEvent(fp);
		}
		#endregion
		private void reflectFifoness()
		{
			// The setting stores non-FIFO, so it is negated; only the manual-game viewer receives
			// it.
			ucManualGamePanel.DiagramViewer.ConsumptionIsFifo = !Velvonix.Globals.General.Settings.interactiveTokenGameIsNonFifo.Value;
		}

		private BririBex.UserControls.DiagramViewer[] _diagramViewers_viewers = null;
		/// <summary>
		/// Viewer enabled by the last switchActiveViewer call; it is null until the first mode
		/// change, which is how switchActiveViewer detects its first run.
		/// </summary>
		private BririBex.UserControls.DiagramViewer _switchActiveViewer_previousControl = null;
		/// <summary>
		/// Holds the editor itself and the two game panels that wrap their viewers;
		/// switchActiveViewer matches entries against subControl.
		/// </summary>
		private readonly System.Windows.Forms.Control[] _switchActiveViewer_modeSpecificControls;

		public DiagramPanel()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			// Built here and not at the field declaration, because the controls exist only after
			// InitializeComponent.
			_switchActiveViewer_modeSpecificControls = new System.Windows.Forms.Control[] {ucDiagramEditor, ucManualGamePanel, ucAutoGamePanel};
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DiagramPanel));
			this.ucDiagramEditor = new Velvonix.UserControls.DiagramEditor();
			this.ucAutoGameViewSwitch = new Velvonix.AutoGameViewSwitch();
			this.ucVelvonixCommandBars = new Velvonix.UserControls.VelvonixCommandBars();
			this.ucZoomSelector = new Velvonix.UserControls.ZoomSelector();
			this.cPnmlPrinter = new BririBex.PNMLPrinter(this.components);
			this.ucManualGamePanel = new BririBex.UserControls.DiagramManualGamePanel();
			this.ucAutoGamePanel = new Velvonix.UserControls.DiagramAutoGamePanel();
			this.SuspendLayout();
			// 
			// ucDiagramEditor
			// 
			this.ucDiagramEditor.AllowDrop = true;
			this.ucDiagramEditor.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.ucDiagramEditor.AutoCenter = false;
			this.ucDiagramEditor.AutoZoom = false;
			this.ucDiagramEditor.AutoScroll = true;
			this.ucDiagramEditor.BackColor = System.Drawing.SystemColors.ControlLightLight;
			this.ucDiagramEditor.DiagramScale = 1F;
			this.ucDiagramEditor.ForeColor = System.Drawing.SystemColors.Control;
			this.ucDiagramEditor.GridLineWidth = 0;
			this.ucDiagramEditor.GridOffset = new System.Drawing.Size(0, 0);
			this.ucDiagramEditor.GridSize = new System.Drawing.Size(0, 0);
			this.ucDiagramEditor.GridVisible = false;
			this.ucDiagramEditor.InUmlAdMode = false;
			this.ucDiagramEditor.LeftTopAsPnml = ((System.Drawing.PointF)(resources.GetObject("ucDiagramEditor.LeftTopAsPnml")));
			this.ucDiagramEditor.Location = new System.Drawing.Point(4, 28);
			this.ucDiagramEditor.Name = "ucDiagramEditor";
			this.ucDiagramEditor.Padding = new System.Windows.Forms.Padding(4);
			this.ucDiagramEditor.SelectionColor = System.Drawing.Color.Blue;
			this.ucDiagramEditor.Size = new System.Drawing.Size(826, 368);
			this.ucDiagramEditor.TabIndex = 0;
			// 
			// ucAutoGameViewSwitch
			// 
			this.ucAutoGameViewSwitch.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.ucAutoGameViewSwitch.Location = new System.Drawing.Point(590, 0);
			this.ucAutoGameViewSwitch.Name = "ucAutoGameViewSwitch";
			this.ucAutoGameViewSwitch.Size = new System.Drawing.Size(124, 22);
			this.ucAutoGameViewSwitch.TabIndex = 51;
			this.ucAutoGameViewSwitch.ViewingReport = true;
			// 
			// ucVelvonixCommandBars
			// 
			this.ucVelvonixCommandBars.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.ucVelvonixCommandBars.Location = new System.Drawing.Point(0, 1);
			this.ucVelvonixCommandBars.Name = "ucVelvonixCommandBars";
			this.ucVelvonixCommandBars.Size = new System.Drawing.Size(830, 24);
			this.ucVelvonixCommandBars.TabIndex = 56;
			// 
			// ucZoomSelector
			// 
			this.ucZoomSelector.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.ucZoomSelector.Location = new System.Drawing.Point(806, 36);
			this.ucZoomSelector.Name = "ucZoomSelector";
			this.ucZoomSelector.Size = new System.Drawing.Size(16, 16);
			this.ucZoomSelector.TabIndex = 53;
			this.ucZoomSelector.Visible = false;
			// 
			// cPnmlPrinter
			// 
			this.cPnmlPrinter.AsUmlActivityDiagram = false;
			this.cPnmlPrinter.FitPaperToDiagram = false;
			// 
			// ucManualGamePanel
			// 
			this.ucManualGamePanel.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.ucManualGamePanel.BackColor = System.Drawing.SystemColors.ControlLightLight;
			this.ucManualGamePanel.Location = new System.Drawing.Point(4, 28);
			this.ucManualGamePanel.Name = "ucManualGamePanel";
			this.ucManualGamePanel.Size = new System.Drawing.Size(826, 368);
			this.ucManualGamePanel.TabIndex = 58;
			// 
			// ucAutoGamePanel
			// 
			this.ucAutoGamePanel.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.ucAutoGamePanel.Location = new System.Drawing.Point(4, 28);
			this.ucAutoGamePanel.Name = "ucAutoGamePanel";
			this.ucAutoGamePanel.Reporting = true;
			this.ucAutoGamePanel.Size = new System.Drawing.Size(826, 368);
			this.ucAutoGamePanel.TabIndex = 59;
			// 
			// DiagramPanel
			// 
			this.AllowDrop = true;
			this.Controls.Add(this.ucAutoGameViewSwitch);
			this.Controls.Add(this.ucManualGamePanel);
			this.Controls.Add(this.ucVelvonixCommandBars);
			this.Controls.Add(this.ucDiagramEditor);
			this.Controls.Add(this.ucZoomSelector);
			this.Controls.Add(this.ucAutoGamePanel);
			this.Name = "DiagramPanel";
			this.Padding = new System.Windows.Forms.Padding(3);
			this.Size = new System.Drawing.Size(834, 400);
			this.Load += new System.EventHandler(this.DiagramPanel_Load);
			this.ResumeLayout(false);

		}
		#endregion

		#region Level 0 API (no req).
		/// <summary>
		/// Object indicating the current interaction mode of the panel.
		/// </summary>
		public InterfaceModeObservable Mode {get {return _mode;}}
		/// <summary>
		/// Registered on Mode.Changed in DiagramPanel_Load. Layout is suspended so the show and
		/// hide steps in switchActiveViewer happen in one pass. The view switch is visible only in
		/// auto-game mode, and Reporting is true only in that mode with the switch on the report
		/// view.
		/// </summary>
		private void reflectModeChange()
		{
			bool topInAutogameMode = this.Mode.InAutogameMode;
			this.SuspendLayout();
			this.ucAutoGameViewSwitch.Visible = topInAutogameMode;
			this.ucAutoGamePanel.Reporting = topInAutogameMode && this.ucAutoGameViewSwitch.ViewingReport;
			this.switchActiveViewer();
			this.ucVelvonixCommandBars.ReflectModeChange(this.Mode.Value);
			this.refreshToolbarControls();
			this.ResumeLayout();
		}
		#endregion
		#region Level 00 API
		/// <summary>
		/// Forwards to whichever viewer the current mode selects.
		/// </summary>
		public void TryFocus(string id) {activeViewer.TryFocus(id);}
		/// <summary>
		/// Always goes to the editor, whatever the mode.
		/// </summary>
		public void SetNextFileToOpen(string filename) {ucDiagramEditor.SetNextFileToOpen(filename);}
		/// <summary>
		/// Observable flag, false initially; setPrintingParameters reads it to choose UML activity
		/// diagram printing.
		/// </summary>
		public PNMLUtilities.BooleanObservable InUmlAdMode {get {return _InUmlAdMode_bo;}}
		private readonly PNMLUtilities.BooleanObservable _InUmlAdMode_bo = new PNMLUtilities.BooleanObservable(false);
		public ZoomContextMenu CmZoomValues {get {return ucZoomSelector.CmZoomValues;}}
		#endregion
		#region Level 02 API
		/// <summary>
		/// These three forward the stop-criteria observables to the auto-game viewer only.
		/// </summary>
		public void SetMaxTime(PNMLUtilities.IDoubleObservable oble) {this.ucAutoGamePanel.DiagramViewer.SetMaxTime(oble);}
		public void SetMaxNrCasesGenerated(PNMLUtilities.IIntegerObservable oble) {this.ucAutoGamePanel.DiagramViewer.SetMaxNrCasesGenerated(oble);}
		public void SetMaxNrCasesCompleted(PNMLUtilities.IIntegerObservable oble) {this.ucAutoGamePanel.DiagramViewer.SetMaxNrCasesCompleted(oble);}
		#endregion
		#region Level 03 API
		/// <summary>
		/// Wiring runs on Load, not in the constructor. Each settings observer is followed by a
		/// direct call, so the current value is applied at once without waiting for a change.
		/// </summary>
		private void DiagramPanel_Load(object sender, System.EventArgs e)
		{
			this.ucAutoGameViewSwitch.OnAutoGameViewChanged(this.reflectAutoGameViewChanged);
			this.Mode.Changed += this.reflectModeChange;
			// The command bars call back Applies, executing and Apply to enable, check and run
			// commands.
			this.ucVelvonixCommandBars.SetCommands(this.Applies, this.executing, this.Apply);
			//
			// Settings.
			//
			Velvonix.Globals.General.Settings.interactiveTokenGameIsNonFifo.AddObserver(this.reflectFifoness);
			this.reflectFifoness();
			Velvonix.Globals.General.Settings.gridSize.AddObserver(this.reflectGridChange);
			Velvonix.Globals.General.Settings.gridAround.AddObserver(this.reflectGridChange);
			Velvonix.Globals.General.Settings.drawGrid.AddObserver(this.reflectGridVisibility);
			this.reflectGridChange();
			this.reflectGridVisibility();
			Velvonix.Globals.General.Settings.zoom.AddObserver(this.reflectZoomChange);
			// Each viewer gets its own dragIsJump observer, and its scale and net-change events
			// feed the zoom setting and NetOrContentChanged.
			foreach(BririBex.UserControls.DiagramViewer dv in this.diagramViewers)
			{
				PNMLUtilities.BooleanObservable dip_bo = Velvonix.Globals.General.Settings.dragIsJump;
				dip_bo.AddObserver(delegate {dv.DragIsJump = dip_bo.Value;});
				dv.DragIsJump = dip_bo.Value; 
				dv.DiagramScaleChanged += this.reflectDiagramScaleChange;
				dv.NetChanged += this.reflectNetOrContentChanged;
			}
			// Assigned through the panel properties rather than the viewers, so all viewers get
			// the value.
			Velvonix.Globals.General.Settings.autoCenter.AddObserver(delegate {this.AutoCenter = Velvonix.Globals.General.Settings.autoCenter.Value;});
			this.AutoCenter = Velvonix.Globals.General.Settings.autoCenter.Value;
			Velvonix.Globals.General.Settings.autoZoom.AddObserver(delegate {this.AutoZoom = Velvonix.Globals.General.Settings.autoZoom.Value;});
			this.AutoZoom = Velvonix.Globals.General.Settings.autoZoom.Value;
			// Edits in the editor and marking changes in the manual game also count as content
			// changes.
			ucDiagramEditor.NetContentChanged += this.reflectNetOrContentChanged;
			ucManualGamePanel.DiagramViewer.MarkingChanged += this.reflectNetOrContentChanged;
			// Pushes the stored zoom into all viewers, then hands the same setting to the zoom
			// selector.
			this.reflectZoomChange();
			this.ucZoomSelector.UseZoom(Velvonix.Globals.General.Settings.zoom);
			this.ucVelvonixCommandBars.SetDropDownMenu(this.CmZoomValues);
			ucDiagramEditor.FilepathChanged += this.reflectFilepathChanged;
			// Start, stop and stop-criterion changes of the auto game only repaint the toolbar.
			ucAutoGamePanel.DiagramViewer.Started += this.refreshToolbarControls;
			ucAutoGamePanel.DiagramViewer.Stopped += this.refreshToolbarControls;
			ucAutoGamePanel.DiagramViewer.StopCriterionChanged += this.refreshToolbarControls;
		}

		protected override void OnInvalidated(InvalidateEventArgs e)
		{
			// All three viewers are invalidated, hidden ones included, whenever the panel is.
			foreach(BririBex.UserControls.DiagramViewer dv in this.diagramViewers) 
				dv.Invalidate();
			base.OnInvalidated(e);
		}

		#endregion

		public void Apply(string cmdName)
		{
			// Print commands first copy printer options from settings, then pass a copy of the
			// active viewer's selection. ZoomIn and ZoomOut step the zoom menu and return before
			// the toolbar refresh. Any other command, unknown ones included, goes to the active
			// viewer and is followed by a refresh.
			switch (cmdName)
			{
			case "print": this.setPrintingParameters(); this.cPnmlPrinter.Print(this.activeViewer.SelectionCopy()); break;
			case "print preview": this.setPrintingParameters(); this.cPnmlPrinter.Preview(this.activeViewer.SelectionCopy()); break;
			case "page setup": this.setPrintingParameters(); this.cPnmlPrinter.PageSetup(this.activeViewer.SelectionCopy()); break;
			case "ZoomIn": this.CmZoomValues.Up(); return;
			case "ZoomOut": this.CmZoomValues.Down(); return;
			// Toggling goes through the AutoZoom setter, which also stores the new value in
			// settings.
			case "AutoZoom?": this.AutoZoom = !this.AutoZoom; break;
			default: this.activeViewer.Apply(cmdName); break;
			}
			this.refreshToolbarControls();
		}
		public bool Applies(string cmdName)
		{
			// Printer parameters are set before CanPrint so the check uses the current options;
			// page setup also requires that paper is not fitted to the diagram. Zoom commands are
			// always available.
			switch (cmdName)
			{
			case "print": this.setPrintingParameters(); return this.cPnmlPrinter.CanPrint(this.activeViewer.SelectionCopy());
			case "print preview": this.setPrintingParameters(); return this.cPnmlPrinter.CanPrint(this.activeViewer.SelectionCopy());
			case "page setup": this.setPrintingParameters(); return this.cPnmlPrinter.CanPrint(this.activeViewer.SelectionCopy()) && !this.cPnmlPrinter.FitPaperToDiagram;
			case "ZoomIn":
			case "ZoomOut": 
			case "AutoZoom?":
				return true;
			default: return this.activeViewer.Applies(cmdName);
			}
		}
		private bool executing(string cmdName)
		{
			// Only AutoZoom? is answered here; every other command is asked of the auto-game
			// viewer, whatever the mode.
			switch (cmdName)
			{
			case "AutoZoom?": return this.AutoZoom;
			default: return this.ucAutoGamePanel.DiagramViewer.Executing(cmdName);
			}
		}
		private void setPrintingParameters()
		{
			// Refreshed before each print command, so changes to the UML flag or the paper setting
			// take effect without an observer.
			this.cPnmlPrinter.AsUmlActivityDiagram = this.InUmlAdMode.Value;
			this.cPnmlPrinter.FitPaperToDiagram = Velvonix.Globals.General.Settings.printerPaperFitToDiagram.Value;
		}

		private void reflectAutoGameViewChanged()
		{
			// Outside auto-game mode the switch change is ignored; reflectModeChange applies it on
			// entering that mode.
			if (this.Mode.InAutogameMode)
			{
				this.ucAutoGamePanel.Reporting = this.ucAutoGameViewSwitch.ViewingReport;
			}
		}
		private void switchActiveViewer()
		{
			// The editor's position is the fallback on the first switch, when no viewer was active
			// before.
			PointF leftTopAsPnml = this.ucDiagramEditor.LeftTopAsPnml;
			// On later switches the previous viewer is disabled and its position carried over. A
			// game viewer about to become active is reinitialized from a copy of the editor's
			// selection, so it starts from the edited net.
			if (_switchActiveViewer_previousControl != null)
			{
				_switchActiveViewer_previousControl.Enabled = false;
				if (this.activeViewer != this.ucDiagramEditor) this.initializeActiveViewer(this.ucDiagramEditor.SelectionCopy());
				leftTopAsPnml = _switchActiveViewer_previousControl.LeftTopAsPnml;
			}
			_switchActiveViewer_previousControl = this.activeViewer;
			// The control to show is the viewer itself or, for game viewers, the panel wrapping
			// it. It is shown and brought to front before the others are hidden.
			foreach(System.Windows.Forms.Control c in _switchActiveViewer_modeSpecificControls)
				if (c == this.subControl(activeViewer))
				{
					c.Visible = true;
					c.BringToFront();
					break;
				}
			foreach(System.Windows.Forms.Control c in _switchActiveViewer_modeSpecificControls)
				if (c != this.subControl(activeViewer))
					c.Visible = false;
			this.activeViewer.Enabled = true;
			// Gives the new viewer the top-left point taken above, so the view starts at the same
			// place.
			this.activeViewer.LeftTopAsPnml = leftTopAsPnml;
		}
		private void initializeActiveViewer(PNML.IPNMLSelection sel)
		{
			// With the timeless setting on, entering the manual game strips timedness from every
			// element of the selection's net document before the viewer is initialized; that
			// document is cast to PNMLNet.
			if (Velvonix.Globals.General.Settings.interactiveTokenGameIsTimeless.Value && this.activeViewer == this.ucManualGamePanel.DiagramViewer)
				removeTime.Apply(((PNML.PNMLNet)sel.Net.Document).ContentAsSelection);
			this.activeViewer.Initialize(sel);
		}
		private System.Windows.Forms.Control subControl(BririBex.UserControls.DiagramViewer dv)
		{
			// A directly hosted viewer (the editor) is its own mode control; game viewers are
			// represented by their parent panel.
			if (dv.Parent == this) return dv;
			return dv.Parent;
		}
		private void refreshToolbarControls()
		{
			// Only invalidates the command bars; no state is changed here.
			this.ucVelvonixCommandBars.Invalidate();
		}

		/// <summary>
		/// Shared by all panels: applies PNMLSetTimedness(false) to each element, recursively,
		/// through the nesting of the modifiers.
		/// </summary>
		private static readonly PNMLModifiers.IPNMLModifier removeTime =
			new PNMLModifiers.PNMLRecursively(new PNMLModifiers.PNMLEachElementModifier(new PNMLModifiers.PNMLSetTimedness(false)), false);
	}
}
