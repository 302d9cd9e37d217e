/*
 * Hosts the main window: a menu bar over a split view with the diagram panel on the left and a
 * side panel on the right. Menu commands are passed to the diagram panel as named strings such as
 * "undo" or "print". Popup handlers ask the panel whether each name applies right now and enable
 * or hide items to match, while click handlers pass the same name to Apply. On Load, boolean menu
 * items are bound both ways to shared settings through an inner binder, setting observers keep
 * dependent visibility and defaults in step, and the two panels' modes are linked. Load then shows
 * optional startup dialogs, opens a file named on the command line and restores the diagram font
 * from the registry. Closing is cancelled while unsaved changes remain.
 */
using System;
using System.IO;
using System.Drawing;
using System.Collections;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows.Forms;
using System.Diagnostics;

using Velvonix.Globals;
using Velvonix.Registry;
using Velvonix.UserControls;

using PNMLUtilities;

using BooleanObservable = PNMLUtilities.BooleanObservable;
using BooleanDefinable = PNMLUtilities.BooleanDefinable;
using DoubleDefinable = PNMLUtilities.DoubleDefinable;

namespace Velvonix {
	/// <summary>
	/// This is the main class of the app. This class is responsible for handling 
	/// the main menu of the application and displaying the other user controls.
	/// </summary>
	public class MainForm : Form {
		
		#region constants
		
		/// <summary>
		/// Paths relative to the installation folder. They are resolved when used, not here.
		/// </summary>
		private       const string userGuideRelPathName       = @"UserGuide\Velvonix_User_Guide.pdf";
		/// <summary>
		/// Passed to the side panel as its building-block template file in myInitialize.
		/// </summary>
		private       const string buildingBlocksRelPathName  = @"templates\building-blocks.pnml";
		/// <summary>
		/// Passed to the side panel as its interaction-pattern template file in myInitialize.
		/// </summary>
		private       const string interactionPatternsRelPathName  = @"templates\interaction-patterns.pnml";
		
		#endregion
		
	    #region main menu items

        // ReSharper disable FieldCanBeMadeReadOnly.Local // because of the designer
        private IContainer components;
        /// <summary>
        /// Fields starting with mim are the six top-level menus, mis are submenus, and every miSep
        /// field is a separator whose Text is "-".
        /// </summary>
        private MenuItem mimFile;
			private MenuItem miNew;
			private MenuItem miOpenNet;
			private MenuItem miExitProgram;
			private MenuItem mimHelp;
			private MenuItem miDelete;
			private MenuItem miExportAsImage;
		private MenuItem mimRoles;
			private MenuItem miAssignRoles;
			private MenuItem miEditRoles;
		private MenuItem mimOptions;
		private MenuItem miAutoMergeNode;
		private MenuItem miDrawTypeNormal;
		private MenuItem miDrawTypeActivity;
		private MenuItem miUndo;
		private MenuItem miRedo;
		private MenuItem miUndoAll;
		private MenuItem miRedoAll;
		private MenuItem miSep2;
		private MenuItem miAbout;
		private MenuItem mimView;
			private MenuItem miDrawConnectionTypeArrows;
			private MenuItem miDrawIdentifiers;
			private MenuItem miDrawGrid;
			private MenuItem miDrawAssignedNames;
		private MenuItem miSaveNet;
		private MenuItem miDrawJoinAndSplitChannels;
		private MenuItem misDrawType;
		private MenuItem miDrawStores;
		private MenuItem miDrawBeginAndEndChannels;
		private MenuItem miDrawOneToOneChannels;
		private MenuItem miDrawInhibitors;
		private MenuItem miDrawCapacityChannels;
		private MenuItem miNewPlacesAreCaseSensitive;
		private MenuItem miNewTransitionsAreTimed;
		private MenuItem miSelectAll;
		private MenuItem miDrawOneToOneTransitions;
		private MenuItem mimEdit;
		private MenuItem miInteractiveTokenGameIsTimeless;
		private MenuItem miSep1;
		private MenuItem miSep3;
		private MenuItem miMarkTimedTransitions;
		private MenuItem miMarkUntimedTransitions;
		private MenuItem miOfferExperimentalOptions;
        /// <summary>
        /// Right-hand panel with the template lists, subnet tree and net assignments, and with its
        /// own Mode that synchronizeInterfaceModes links to the diagram panel's Mode.
        /// </summary>
        private VelvonixSidePanel ucVelvonixSidePanel;
		private MenuItem miSepE;
		private MenuItem miSepD;
		private MenuItem miSepC;
		private MenuItem miSepB;
		private MenuItem miSepA;
		private MenuItem miSep9;
		private MenuItem miInvokeUserGuide;
		private MenuItem miSaveNetAs;
		private MenuItem miSep8;
		private MenuItem miArcsAreSplines;
		private MenuItem miArcsAreStraight;
		private MenuItem miSepY;
		private MenuItem miCut;
		private MenuItem miCopy;
		private MenuItem miPaste;
		private MenuItem miCopyAsBitmapImage;
		private MenuItem miPrint;
		/// <summary>
		/// Shares Panel1 of the split container with the diagram panel and starts hidden.
		/// </summary>
		private PrintPreviewControl prPreviewControl;
		private MenuItem miSepX;
		private MenuItem miPrintPreview;
		private MenuItem miSepW;
		private MenuItem miSepV;
		/// <summary>
		/// Template entry of the recent-documents submenu. updateMRUItems clones it for further
		/// documents, and each clone keeps the miMRU1_Click handler.
		/// </summary>
		private MenuItem miMRU1;
		private MenuItem miHAlign;
		private MenuItem miVAlign;
		private MenuItem miHDistr;
		private MenuItem miVDistr;
		private MenuItem miSepU;
		private MenuItem miSepT;
		private MenuItem miSepS;
		private MenuItem miSnapToGrid;
		private MenuItem miAutoSnapToGrid;
		private MenuItem miGridThroughNodes;
		private MenuItem miGridAroundNodes;
		private MenuItem miSepO;
		private MenuItem miZoom;
		private MenuItem miSepN;
		private MenuItem misMRU;
		private MenuItem miPageSetup;
		private MenuItem miFitPaper;
		private MenuItem misBiflow;
		private MenuItem miBiflowsAllowed;
		private MenuItem miOppositeFlowsAllowed;
		private MenuItem miSep4;
		private MenuItem miSearch;
		private MenuItem miInteractiveTokenGameIsNonFifo;
		private MenuItem miAutomaticTokenGameIsNonFifo;
		private MenuItem miDrawResetters;
		private MenuItem miDrawBiflows;
		private MenuItem miSaveMultipleNets;
		private MenuItem miSaveMultipleNetsAs;
        private MenuItem miLRotate;
        private MenuItem miRRotate;
        private MenuItem miSepZ;
        private MenuItem miFlipHorizontally;
        private MenuItem miFlipVertically;
        private MenuItem miSepFsq;
        private MenuItem miUnOverlap;
        private MenuItem miAutoUnOverlap;
        /// <summary>
        /// Receives the named commands. Its Applies answer decides which items the popup handlers
        /// enable.
        /// </summary>
        private DiagramPanel ucDiagramPanel;
        private MenuItem miShowTips;
        private MenuItem miShowTipsOnStartup;
        /// <summary>
        /// Both its Apply button and an OK result go through setFont, so either way the font is
        /// compared, stored and redrawn.
        /// </summary>
        private FontDialog fdDiagramRegularFont;
        private MenuItem miSetDiagramFont;
        private MenuItem miExportImageScale;
        private MenuItem miShowSplashScreen;
        private MenuItem miImport;
        private MenuItem miExport;
        private MenuItem miSep0;
        private MenuItem miDrawJoinAndSplitTransitions;
        private MenuItem miNodesAreResizable;
        private MenuItem miUseSubnetTreeview;
        private MenuItem miSepAA;
        private MenuItem miDrawResetArcsDashed;
        private MenuItem miDrawReserArcsWithOArrow;
        private MenuItem miAutomaticTokenGameRequiresStopCriterion;
        private MenuItem miCopyAsEmfImage;
        private MenuItem miDrawShadows;
        private MenuItem miSelectComponents;
        private MenuItem miClearSelection;
        private MenuItem miSelectMembers;
        /// <summary>
        /// Panel1 holds the diagram and print preview, and Panel2 holds the side panel. A splitter
        /// at 679 of 844 pixels, plus the default splitter width of 4, leaves the 161 pixels given
        /// to the side panel.
        /// </summary>
        private SplitContainer spcVelvonixMain;
        private MenuItem miAutoCenter;
        private MenuItem miAutoZoom;
        private MenuItem miDragIsDrop;
        private MenuItem miAutoSelectBlockMembers;
        private MenuItem miAutoInjectWorkflow;
        private MenuItem miUseNetAssignments;
        /// <summary>
        /// Set as the form's Menu, so GetMainMenu().GetForm() on any of its items returns this
        /// form.
        /// </summary>
        private MainMenu velvonixMenu;
        // ReSharper restore FieldCanBeMadeReadOnly.Local // because of the designer
	    #endregion // main menu items
        private readonly BooleanMenuItemBinder _miBinder = new BooleanMenuItemBinder();

		/// <summary>
		/// One tips form is created up front and reused for every display.
		/// </summary>
		private          TipsForm tipsForm_frm = new TipsForm();
        /// <summary>
        /// Read-only access to the single tips form, used from the Help menu and at startup.
        /// </summary>
        private          TipsForm tipsForm { get { return tipsForm_frm; } }
        
		/// <summary>
		/// Maps each recent-document menu item to the full path it opens.
		/// </summary>
		private          Hashtable                      _mi2path = new Hashtable();
		/// <summary>
		/// Recent input documents, stored under the name "MRUInputDocument". A path is added on
		/// each file path change, and missing files are pruned each time the File menu opens.
		/// </summary>
		private readonly Registry.HCKUStringList        _mruInputDocuments 
			= new Registry.HCKUStringList("MRUInputDocument", 4);

		/// <summary>
		/// Only builds the controls. Settings bindings and observers are set up later, from the
		/// Load handler.
		/// </summary>
		public MainForm() {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing) {
			// Only managed components are released here, and only on an explicit dispose.
			if (disposing) {
				// The MainMenu was created with this container, so disposing it also releases the
				// menu tree.
				if (components != null) {
					components.Dispose();
				}
			}

			base.Dispose(disposing);
		}
		
		#region Windows Forms Designer generated code
				
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
			this.velvonixMenu = new System.Windows.Forms.MainMenu(this.components);
			this.mimFile = new System.Windows.Forms.MenuItem();
			this.miNew = new System.Windows.Forms.MenuItem();
			this.miOpenNet = new System.Windows.Forms.MenuItem();
			this.miSaveNet = new System.Windows.Forms.MenuItem();
			this.miSaveNetAs = new System.Windows.Forms.MenuItem();
			this.miSaveMultipleNets = new System.Windows.Forms.MenuItem();
			this.miSaveMultipleNetsAs = new System.Windows.Forms.MenuItem();
			this.miSepFsq = new System.Windows.Forms.MenuItem();
			this.miImport = new System.Windows.Forms.MenuItem();
			this.miExport = new System.Windows.Forms.MenuItem();
			this.miSep0 = new System.Windows.Forms.MenuItem();
			this.miExportAsImage = new System.Windows.Forms.MenuItem();
			this.miExportImageScale = new System.Windows.Forms.MenuItem();
			this.miSep1 = new System.Windows.Forms.MenuItem();
			this.miFitPaper = new System.Windows.Forms.MenuItem();
			this.miPageSetup = new System.Windows.Forms.MenuItem();
			this.miPrintPreview = new System.Windows.Forms.MenuItem();
			this.miPrint = new System.Windows.Forms.MenuItem();
			this.miSepX = new System.Windows.Forms.MenuItem();
			this.misMRU = new System.Windows.Forms.MenuItem();
			this.miMRU1 = new System.Windows.Forms.MenuItem();
			this.miSepV = new System.Windows.Forms.MenuItem();
			this.miExitProgram = new System.Windows.Forms.MenuItem();
			this.mimEdit = new System.Windows.Forms.MenuItem();
			this.miSelectAll = new System.Windows.Forms.MenuItem();
			this.miSelectComponents = new System.Windows.Forms.MenuItem();
			this.miSelectMembers = new System.Windows.Forms.MenuItem();
			this.miClearSelection = new System.Windows.Forms.MenuItem();
			this.miSep3 = new System.Windows.Forms.MenuItem();
			this.miCut = new System.Windows.Forms.MenuItem();
			this.miCopy = new System.Windows.Forms.MenuItem();
			this.miCopyAsBitmapImage = new System.Windows.Forms.MenuItem();
			this.miCopyAsEmfImage = new System.Windows.Forms.MenuItem();
			this.miPaste = new System.Windows.Forms.MenuItem();
			this.miDelete = new System.Windows.Forms.MenuItem();
			this.miSep2 = new System.Windows.Forms.MenuItem();
			this.miFlipHorizontally = new System.Windows.Forms.MenuItem();
			this.miFlipVertically = new System.Windows.Forms.MenuItem();
			this.miLRotate = new System.Windows.Forms.MenuItem();
			this.miRRotate = new System.Windows.Forms.MenuItem();
			this.miSepZ = new System.Windows.Forms.MenuItem();
			this.miHAlign = new System.Windows.Forms.MenuItem();
			this.miVAlign = new System.Windows.Forms.MenuItem();
			this.miHDistr = new System.Windows.Forms.MenuItem();
			this.miVDistr = new System.Windows.Forms.MenuItem();
			this.miSnapToGrid = new System.Windows.Forms.MenuItem();
			this.miUnOverlap = new System.Windows.Forms.MenuItem();
			this.miSepU = new System.Windows.Forms.MenuItem();
			this.miUndo = new System.Windows.Forms.MenuItem();
			this.miRedo = new System.Windows.Forms.MenuItem();
			this.miUndoAll = new System.Windows.Forms.MenuItem();
			this.miRedoAll = new System.Windows.Forms.MenuItem();
			this.miSep4 = new System.Windows.Forms.MenuItem();
			this.miSearch = new System.Windows.Forms.MenuItem();
			this.mimView = new System.Windows.Forms.MenuItem();
			this.misDrawType = new System.Windows.Forms.MenuItem();
			this.miDrawTypeNormal = new System.Windows.Forms.MenuItem();
			this.miDrawTypeActivity = new System.Windows.Forms.MenuItem();
			this.miSepE = new System.Windows.Forms.MenuItem();
			this.miDrawStores = new System.Windows.Forms.MenuItem();
			this.miSepD = new System.Windows.Forms.MenuItem();
			this.miDrawBeginAndEndChannels = new System.Windows.Forms.MenuItem();
			this.miDrawCapacityChannels = new System.Windows.Forms.MenuItem();
			this.miDrawJoinAndSplitChannels = new System.Windows.Forms.MenuItem();
			this.miDrawOneToOneChannels = new System.Windows.Forms.MenuItem();
			this.miSepC = new System.Windows.Forms.MenuItem();
			this.miDrawJoinAndSplitTransitions = new System.Windows.Forms.MenuItem();
			this.miDrawOneToOneTransitions = new System.Windows.Forms.MenuItem();
			this.miMarkTimedTransitions = new System.Windows.Forms.MenuItem();
			this.miMarkUntimedTransitions = new System.Windows.Forms.MenuItem();
			this.miSepB = new System.Windows.Forms.MenuItem();
			this.miDrawInhibitors = new System.Windows.Forms.MenuItem();
			this.miDrawResetters = new System.Windows.Forms.MenuItem();
			this.miDrawResetArcsDashed = new System.Windows.Forms.MenuItem();
			this.miDrawReserArcsWithOArrow = new System.Windows.Forms.MenuItem();
			this.miDrawBiflows = new System.Windows.Forms.MenuItem();
			this.miDrawConnectionTypeArrows = new System.Windows.Forms.MenuItem();
			this.miSepA = new System.Windows.Forms.MenuItem();
			this.miDrawAssignedNames = new System.Windows.Forms.MenuItem();
			this.miDrawIdentifiers = new System.Windows.Forms.MenuItem();
			this.miSep9 = new System.Windows.Forms.MenuItem();
			this.miDrawGrid = new System.Windows.Forms.MenuItem();
			this.miGridThroughNodes = new System.Windows.Forms.MenuItem();
			this.miGridAroundNodes = new System.Windows.Forms.MenuItem();
			this.miSepN = new System.Windows.Forms.MenuItem();
			this.miZoom = new System.Windows.Forms.MenuItem();
			this.miSepY = new System.Windows.Forms.MenuItem();
			this.miArcsAreStraight = new System.Windows.Forms.MenuItem();
			this.miArcsAreSplines = new System.Windows.Forms.MenuItem();
			this.miSepO = new System.Windows.Forms.MenuItem();
			this.miDrawShadows = new System.Windows.Forms.MenuItem();
			this.miSetDiagramFont = new System.Windows.Forms.MenuItem();
			this.miSepAA = new System.Windows.Forms.MenuItem();
			this.miUseSubnetTreeview = new System.Windows.Forms.MenuItem();
			this.miUseNetAssignments = new System.Windows.Forms.MenuItem();
			this.mimRoles = new System.Windows.Forms.MenuItem();
			this.miEditRoles = new System.Windows.Forms.MenuItem();
			this.miAssignRoles = new System.Windows.Forms.MenuItem();
			this.mimOptions = new System.Windows.Forms.MenuItem();
			this.miOfferExperimentalOptions = new System.Windows.Forms.MenuItem();
			this.miSepS = new System.Windows.Forms.MenuItem();
			this.miNodesAreResizable = new System.Windows.Forms.MenuItem();
			this.miNewPlacesAreCaseSensitive = new System.Windows.Forms.MenuItem();
			this.miNewTransitionsAreTimed = new System.Windows.Forms.MenuItem();
			this.miAutoMergeNode = new System.Windows.Forms.MenuItem();
			this.miAutoInjectWorkflow = new System.Windows.Forms.MenuItem();
			this.miSepT = new System.Windows.Forms.MenuItem();
			this.miAutoSnapToGrid = new System.Windows.Forms.MenuItem();
			this.miAutoUnOverlap = new System.Windows.Forms.MenuItem();
			this.miAutoCenter = new System.Windows.Forms.MenuItem();
			this.miAutoZoom = new System.Windows.Forms.MenuItem();
			this.miAutoSelectBlockMembers = new System.Windows.Forms.MenuItem();
			this.miDragIsDrop = new System.Windows.Forms.MenuItem();
			this.miSep8 = new System.Windows.Forms.MenuItem();
			this.miInteractiveTokenGameIsTimeless = new System.Windows.Forms.MenuItem();
			this.miInteractiveTokenGameIsNonFifo = new System.Windows.Forms.MenuItem();
			this.miAutomaticTokenGameIsNonFifo = new System.Windows.Forms.MenuItem();
			this.miAutomaticTokenGameRequiresStopCriterion = new System.Windows.Forms.MenuItem();
			this.misBiflow = new System.Windows.Forms.MenuItem();
			this.miBiflowsAllowed = new System.Windows.Forms.MenuItem();
			this.miOppositeFlowsAllowed = new System.Windows.Forms.MenuItem();
			this.mimHelp = new System.Windows.Forms.MenuItem();
			this.miAbout = new System.Windows.Forms.MenuItem();
			this.miInvokeUserGuide = new System.Windows.Forms.MenuItem();
			this.miShowTips = new System.Windows.Forms.MenuItem();
			this.miShowTipsOnStartup = new System.Windows.Forms.MenuItem();
			this.miShowSplashScreen = new System.Windows.Forms.MenuItem();
			this.miSepW = new System.Windows.Forms.MenuItem();
			this.prPreviewControl = new System.Windows.Forms.PrintPreviewControl();
			this.fdDiagramRegularFont = new System.Windows.Forms.FontDialog();
			this.spcVelvonixMain = new System.Windows.Forms.SplitContainer();
			this.ucDiagramPanel = new Velvonix.UserControls.DiagramPanel();
			this.ucVelvonixSidePanel = new Velvonix.UserControls.VelvonixSidePanel();
			this.spcVelvonixMain.Panel1.SuspendLayout();
			this.spcVelvonixMain.Panel2.SuspendLayout();
			this.spcVelvonixMain.SuspendLayout();
			this.SuspendLayout();
			// 
			// velvonixMenu
			// 
			this.velvonixMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																																							this.mimFile,
																																							this.mimEdit,
																																							this.mimView,
																																							this.mimRoles,
																																							this.mimOptions,
																																							this.mimHelp});
			// 
			// mimFile
			// 
			this.mimFile.Index = 0;
			this.mimFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																																						this.miNew,
																																						this.miOpenNet,
																																						this.miSaveNet,
																																						this.miSaveNetAs,
																																						this.miSaveMultipleNets,
																																						this.miSaveMultipleNetsAs,
																																						this.miSepFsq,
																																						this.miImport,
																																						this.miExport,
																																						this.miSep0,
																																						this.miExportAsImage,
																																						this.miExportImageScale,
																																						this.miSep1,
																																						this.miFitPaper,
																																						this.miPageSetup,
																																						this.miPrintPreview,
																																						this.miPrint,
																																						this.miSepX,
																																						this.misMRU,
																																						this.miSepV,
																																						this.miExitProgram});
			this.mimFile.Text = "File";
			this.mimFile.Popup += new System.EventHandler(this.fileMenu_Popup);
			// 
			// miNew
			// 
			this.miNew.Index = 0;
			this.miNew.Shortcut = System.Windows.Forms.Shortcut.CtrlN;
			this.miNew.Text = "&New";
			this.miNew.Click += new System.EventHandler(this.miNew_Click);
			// 
			// miOpenNet
			// 
			this.miOpenNet.Index = 1;
			this.miOpenNet.Shortcut = System.Windows.Forms.Shortcut.CtrlO;
			this.miOpenNet.Text = "&Open ...";
			this.miOpenNet.Click += new System.EventHandler(this.miOpenNet_Click);
			// 
			// miSaveNet
			// 
			this.miSaveNet.Index = 2;
			this.miSaveNet.Shortcut = System.Windows.Forms.Shortcut.CtrlS;
			this.miSaveNet.Text = "&Save";
			this.miSaveNet.Click += new System.EventHandler(this.miSaveNet_Click);
			// 
			// miSaveNetAs
			// 
			this.miSaveNetAs.Index = 3;
			this.miSaveNetAs.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftS;
			this.miSaveNetAs.Text = "Save &As ...";
			this.miSaveNetAs.Click += new System.EventHandler(this.miSaveNetAs_Click);
			// 
			// miSaveMultipleNets
			// 
			this.miSaveMultipleNets.Index = 4;
			this.miSaveMultipleNets.Text = "Save (as multiple nets)";
			this.miSaveMultipleNets.Click += new System.EventHandler(this.miSaveMultipleNets_Click);
			// 
			// miSaveMultipleNetsAs
			// 
			this.miSaveMultipleNetsAs.Index = 5;
			this.miSaveMultipleNetsAs.Text = "Save (as multiple nets) As ...";
			this.miSaveMultipleNetsAs.Click += new System.EventHandler(this.miSaveMultipleNetsAs_Click);
			// 
			// miSepFsq
			// 
			this.miSepFsq.Index = 6;
			this.miSepFsq.Text = "-";
			// 
			// miImport
			// 
			this.miImport.Index = 7;
			this.miImport.Text = "Import ...";
			this.miImport.Click += new System.EventHandler(this.miImport_Click);
			// 
			// miExport
			// 
			this.miExport.Index = 8;
			this.miExport.Text = "Export ...";
			this.miExport.Click += new System.EventHandler(this.miExport_Click);
			// 
			// miSep0
			// 
			this.miSep0.Index = 9;
			this.miSep0.Text = "-";
			// 
			// miExportAsImage
			// 
			this.miExportAsImage.Index = 10;
			this.miExportAsImage.Shortcut = System.Windows.Forms.Shortcut.CtrlI;
			this.miExportAsImage.Text = "Export as &image ...";
			this.miExportAsImage.Click += new System.EventHandler(this.miExportAsImage_Click);
			// 
			// miExportImageScale
			// 
			this.miExportImageScale.Index = 11;
			this.miExportImageScale.Text = "Scale for image ...";
			this.miExportImageScale.Click += new System.EventHandler(this.miExportImageScale_Click);
			// 
			// miSep1
			// 
			this.miSep1.Index = 12;
			this.miSep1.Text = "-";
			// 
			// miFitPaper
			// 
			this.miFitPaper.Index = 13;
			this.miFitPaper.Text = "Printing fits paper to diagram";
			// 
			// miPageSetup
			// 
			this.miPageSetup.Index = 14;
			this.miPageSetup.Text = "Pa&ge setup ...";
			this.miPageSetup.Click += new System.EventHandler(this.miPageSetup_Click);
			// 
			// miPrintPreview
			// 
			this.miPrintPreview.Index = 15;
			this.miPrintPreview.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftP;
			this.miPrintPreview.Text = "Print pre&view";
			this.miPrintPreview.Click += new System.EventHandler(this.miPrintPreview_Click);
			// 
			// miPrint
			// 
			this.miPrint.Index = 16;
			this.miPrint.Shortcut = System.Windows.Forms.Shortcut.CtrlP;
			this.miPrint.Text = "&Print ...";
			this.miPrint.Click += new System.EventHandler(this.miPrint_Click);
			// 
			// miSepX
			// 
			this.miSepX.Index = 17;
			this.miSepX.Text = "-";
			// 
			// misMRU
			// 
			this.misMRU.Index = 18;
			this.misMRU.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																																							this.miMRU1});
			this.misMRU.Text = "Recent &documents ...";
			// 
			// miMRU1
			// 
			this.miMRU1.Index = 0;
			this.miMRU1.Text = "example1.pnml";
			this.miMRU1.Click += new System.EventHandler(this.miMRU1_Click);
			// 
			// miSepV
			// 
			this.miSepV.Index = 19;
			this.miSepV.Text = "-";
			// 
			// miExitProgram
			// 
			this.miExitProgram.Index = 20;
			this.miExitProgram.Shortcut = System.Windows.Forms.Shortcut.AltF4;
			this.miExitProgram.Text = "E&xit";
			this.miExitProgram.Click += new System.EventHandler(this.miExitProgram_Click);
			// 
			// mimEdit
			// 
			this.mimEdit.Index = 1;
			this.mimEdit.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																																						this.miSelectAll,
																																						this.miSelectComponents,
																																						this.miSelectMembers,
																																						this.miClearSelection,
																																						this.miSep3,
																																						this.miCut,
																																						this.miCopy,
																																						this.miCopyAsBitmapImage,
																																						this.miCopyAsEmfImage,
																																						this.miPaste,
																																						this.miDelete,
																																						this.miSep2,
																																						this.miFlipHorizontally,
																																						this.miFlipVertically,
																																						this.miLRotate,
																																						this.miRRotate,
																																						this.miSepZ,
																																						this.miHAlign,
																																						this.miVAlign,
																																						this.miHDistr,
																																						this.miVDistr,
																																						this.miSnapToGrid,
																																						this.miUnOverlap,
																																						this.miSepU,
																																						this.miUndo,
																																						this.miRedo,
																																						this.miUndoAll,
																																						this.miRedoAll,
																																						this.miSep4,
																																						this.miSearch});
			this.mimEdit.Text = "Edit";
			this.mimEdit.Popup += new System.EventHandler(this.editMenu_Popup);
			// 
			// miSelectAll
			// 
			this.miSelectAll.Index = 0;
			this.miSelectAll.Shortcut = System.Windows.Forms.Shortcut.CtrlA;
			this.miSelectAll.Text = "Select All";
			this.miSelectAll.Click += new System.EventHandler(this.miSelectAll_Click);
			// 
			// miSelectComponents
			// 
			this.miSelectComponents.Index = 1;
			this.miSelectComponents.Shortcut = System.Windows.Forms.Shortcut.Ctrl0;
			this.miSelectComponents.Text = "Select &Components";
			this.miSelectComponents.Click += new System.EventHandler(this.miSelectComponents_Click);
			// 
			// miSelectMembers
			// 
			this.miSelectMembers.Index = 2;
			this.miSelectMembers.Shortcut = System.Windows.Forms.Shortcut.CtrlM;
			this.miSelectMembers.Text = "Select &Members";
			this.miSelectMembers.Click += new System.EventHandler(this.miSelectMembers_Click);
			// 
			// miClearSelection
			// 
			this.miClearSelection.Index = 3;
			this.miClearSelection.Shortcut = System.Windows.Forms.Shortcut.CtrlDel;
			this.miClearSelection.Text = "Clear Selection";
			this.miClearSelection.Click += new System.EventHandler(this.miClearSelection_Click);
			// 
			// miSep3
			// 
			this.miSep3.Index = 4;
			this.miSep3.Text = "-";
			// 
			// miCut
			// 
			this.miCut.Index = 5;
			this.miCut.Shortcut = System.Windows.Forms.Shortcut.CtrlX;
			this.miCut.Text = "Cut";
			this.miCut.Click += new System.EventHandler(this.miCut_Click);
			// 
			// miCopy
			// 
			this.miCopy.Index = 6;
			this.miCopy.Shortcut = System.Windows.Forms.Shortcut.CtrlC;
			this.miCopy.Text = "Copy";
			this.miCopy.Click += new System.EventHandler(this.miCopy_Click);
			// 
			// miCopyAsBitmapImage
			// 
			this.miCopyAsBitmapImage.Index = 7;
			this.miCopyAsBitmapImage.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftC;
			this.miCopyAsBitmapImage.Text = "Copy as Bitmap Image";
			this.miCopyAsBitmapImage.Click += new System.EventHandler(this.miCopyAsBitmapImage_Click);
			// 
			// miCopyAsEmfImage
			// 
			this.miCopyAsEmfImage.Index = 8;
			this.miCopyAsEmfImage.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftE;
			this.miCopyAsEmfImage.Text = "Copy as EMF Image";
			this.miCopyAsEmfImage.Click += new System.EventHandler(this.miCopyAsEmfImage_Click);
			// 
			// miPaste
			// 
			this.miPaste.Index = 9;
			this.miPaste.Shortcut = System.Windows.Forms.Shortcut.CtrlV;
			this.miPaste.Text = "Paste";
			this.miPaste.Click += new System.EventHandler(this.miPaste_Click);
			// 
			// miDelete
			// 
			this.miDelete.Index = 10;
			this.miDelete.Shortcut = System.Windows.Forms.Shortcut.Del;
			this.miDelete.Text = "Delete";
			this.miDelete.Click += new System.EventHandler(this.miDelete_Click);
			// 
			// miSep2
			// 
			this.miSep2.Index = 11;
			this.miSep2.Text = "-";
			// 
			// miFlipHorizontally
			// 
			this.miFlipHorizontally.Index = 12;
			this.miFlipHorizontally.Shortcut = System.Windows.Forms.Shortcut.Ctrl8;
			this.miFlipHorizontally.Text = "Flip Horizontally";
			this.miFlipHorizontally.Click += new System.EventHandler(this.miFlipHorizontally_Click);
			// 
			// miFlipVertically
			// 
			this.miFlipVertically.Index = 13;
			this.miFlipVertically.Shortcut = System.Windows.Forms.Shortcut.Ctrl6;
			this.miFlipVertically.Text = "Flip Vertically";
			this.miFlipVertically.Click += new System.EventHandler(this.miFlipVertically_Click);
			// 
			// miLRotate
			// 
			this.miLRotate.Index = 14;
			this.miLRotate.Shortcut = System.Windows.Forms.Shortcut.Ctrl7;
			this.miLRotate.Text = "Rotate Left";
			this.miLRotate.Click += new System.EventHandler(this.miLRotate_Click);
			// 
			// miRRotate
			// 
			this.miRRotate.Index = 15;
			this.miRRotate.Shortcut = System.Windows.Forms.Shortcut.Ctrl9;
			this.miRRotate.Text = "Rotate Right";
			this.miRRotate.Click += new System.EventHandler(this.miRRotate_Click);
			// 
			// miSepZ
			// 
			this.miSepZ.Index = 16;
			this.miSepZ.Text = "-";
			// 
			// miHAlign
			// 
			this.miHAlign.Index = 17;
			this.miHAlign.Text = "Align Horizontally";
			this.miHAlign.Click += new System.EventHandler(this.miHAlign_Click);
			// 
			// miVAlign
			// 
			this.miVAlign.Index = 18;
			this.miVAlign.Text = "Align Vertically";
			this.miVAlign.Click += new System.EventHandler(this.miVAlign_Click);
			// 
			// miHDistr
			// 
			this.miHDistr.Index = 19;
			this.miHDistr.Text = "Distribute Horizontally";
			this.miHDistr.Click += new System.EventHandler(this.miHDistr_Click);
			// 
			// miVDistr
			// 
			this.miVDistr.Index = 20;
			this.miVDistr.Text = "Distribute Vertically";
			this.miVDistr.Click += new System.EventHandler(this.miVDistr_Click);
			// 
			// miSnapToGrid
			// 
			this.miSnapToGrid.Index = 21;
			this.miSnapToGrid.Text = "Snap to Grid";
			this.miSnapToGrid.Click += new System.EventHandler(this.miSnapToGrid_Click);
			// 
			// miUnOverlap
			// 
			this.miUnOverlap.Index = 22;
			this.miUnOverlap.Text = "Fix Overlaps";
			this.miUnOverlap.Click += new System.EventHandler(this.miUnOverlap_Click);
			// 
			// miSepU
			// 
			this.miSepU.Index = 23;
			this.miSepU.Text = "-";
			// 
			// miUndo
			// 
			this.miUndo.Index = 24;
			this.miUndo.Shortcut = System.Windows.Forms.Shortcut.CtrlZ;
			this.miUndo.Text = "Undo";
			this.miUndo.Click += new System.EventHandler(this.miUndo_Click);
			// 
			// miRedo
			// 
			this.miRedo.Index = 25;
			this.miRedo.Shortcut = System.Windows.Forms.Shortcut.CtrlY;
			this.miRedo.Text = "Redo";
			this.miRedo.Click += new System.EventHandler(this.miRedo_Click);
			// 
			// miUndoAll
			// 
			this.miUndoAll.Index = 26;
			this.miUndoAll.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftZ;
			this.miUndoAll.Text = "Undo All";
			this.miUndoAll.Click += new System.EventHandler(this.miUndoAll_Click);
			// 
			// miRedoAll
			// 
			this.miRedoAll.Index = 27;
			this.miRedoAll.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftY;
			this.miRedoAll.Text = "Redo All";
			this.miRedoAll.Click += new System.EventHandler(this.miRedoAll_Click);
			// 
			// miSep4
			// 
			this.miSep4.Index = 28;
			this.miSep4.Text = "-";
			// 
			// miSearch
			// 
			this.miSearch.Index = 29;
			this.miSearch.Shortcut = System.Windows.Forms.Shortcut.CtrlF;
			this.miSearch.Text = "Search";
			this.miSearch.Click += new System.EventHandler(this.miSearch_Click);
			// 
			// mimView
			// 
			this.mimView.Index = 2;
			this.mimView.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																																						this.misDrawType,
																																						this.miSepE,
																																						this.miDrawStores,
																																						this.miSepD,
																																						this.miDrawBeginAndEndChannels,
																																						this.miDrawCapacityChannels,
																																						this.miDrawJoinAndSplitChannels,
																																						this.miDrawOneToOneChannels,
																																						this.miSepC,
																																						this.miDrawJoinAndSplitTransitions,
																																						this.miDrawOneToOneTransitions,
																																						this.miMarkTimedTransitions,
																																						this.miMarkUntimedTransitions,
																																						this.miSepB,
																																						this.miDrawInhibitors,
																																						this.miDrawResetters,
																																						this.miDrawResetArcsDashed,
																																						this.miDrawReserArcsWithOArrow,
																																						this.miDrawBiflows,
																																						this.miDrawConnectionTypeArrows,
																																						this.miSepA,
																																						this.miDrawAssignedNames,
																																						this.miDrawIdentifiers,
																																						this.miSep9,
																																						this.miDrawGrid,
																																						this.miGridThroughNodes,
																																						this.miGridAroundNodes,
																																						this.miSepN,
																																						this.miZoom,
																																						this.miSepY,
																																						this.miArcsAreStraight,
																																						this.miArcsAreSplines,
																																						this.miSepO,
																																						this.miDrawShadows,
																																						this.miSetDiagramFont,
																																						this.miSepAA,
																																						this.miUseSubnetTreeview,
																																						this.miUseNetAssignments});
			this.mimView.Text = "View";
			this.mimView.Popup += new System.EventHandler(this.miOtherMainMenuItems_Popup);
			// 
			// misDrawType
			// 
			this.misDrawType.Index = 0;
			this.misDrawType.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																																								this.miDrawTypeNormal,
																																								this.miDrawTypeActivity});
			this.misDrawType.Text = "Diagram technique ...";
			// 
			// miDrawTypeNormal
			// 
			this.miDrawTypeNormal.Checked = true;
			this.miDrawTypeNormal.Index = 0;
			this.miDrawTypeNormal.RadioCheck = true;
			this.miDrawTypeNormal.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftN;
			this.miDrawTypeNormal.Text = "Petri net";
			// 
			// miDrawTypeActivity
			// 
			this.miDrawTypeActivity.Index = 1;
			this.miDrawTypeActivity.RadioCheck = true;
			this.miDrawTypeActivity.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftA;
			this.miDrawTypeActivity.Text = "UML Activity Diagram";
			// 
			// miSepE
			// 
			this.miSepE.Index = 1;
			this.miSepE.Text = "-";
			// 
			// miDrawStores
			// 
			this.miDrawStores.Checked = true;
			this.miDrawStores.Index = 2;
			this.miDrawStores.Text = "Show stores";
			// 
			// miSepD
			// 
			this.miSepD.Index = 3;
			this.miSepD.Text = "-";
			// 
			// miDrawBeginAndEndChannels
			// 
			this.miDrawBeginAndEndChannels.Checked = true;
			this.miDrawBeginAndEndChannels.Index = 4;
			this.miDrawBeginAndEndChannels.Text = "Show begin/end places";
			// 
			// miDrawCapacityChannels
			// 
			this.miDrawCapacityChannels.Checked = true;
			this.miDrawCapacityChannels.Index = 5;
			this.miDrawCapacityChannels.Text = "Show capacity places";
			// 
			// miDrawJoinAndSplitChannels
			// 
			this.miDrawJoinAndSplitChannels.Checked = true;
			this.miDrawJoinAndSplitChannels.Index = 6;
			this.miDrawJoinAndSplitChannels.Text = "Show join/split places";
			// 
			// miDrawOneToOneChannels
			// 
			this.miDrawOneToOneChannels.Checked = true;
			this.miDrawOneToOneChannels.Index = 7;
			this.miDrawOneToOneChannels.Text = "Show 1-to-1 places";
			// 
			// miSepC
			// 
			this.miSepC.Index = 8;
			this.miSepC.Text = "-";
			// 
			// miDrawJoinAndSplitTransitions
			// 
			this.miDrawJoinAndSplitTransitions.Index = 9;
			this.miDrawJoinAndSplitTransitions.Text = "Show join/split transitions";
			// 
			// miDrawOneToOneTransitions
			// 
			this.miDrawOneToOneTransitions.Checked = true;
			this.miDrawOneToOneTransitions.Index = 10;
			this.miDrawOneToOneTransitions.Text = "Show 1-to-1 transitions";
			// 
			// miMarkTimedTransitions
			// 
			this.miMarkTimedTransitions.Index = 11;
			this.miMarkTimedTransitions.RadioCheck = true;
			this.miMarkTimedTransitions.Text = "Mark timed transitions as such";
			// 
			// miMarkUntimedTransitions
			// 
			this.miMarkUntimedTransitions.Index = 12;
			this.miMarkUntimedTransitions.RadioCheck = true;
			this.miMarkUntimedTransitions.Text = "Mark untimed transitions as such";
			// 
			// miSepB
			// 
			this.miSepB.Index = 13;
			this.miSepB.Text = "-";
			// 
			// miDrawInhibitors
			// 
			this.miDrawInhibitors.Checked = true;
			this.miDrawInhibitors.Index = 14;
			this.miDrawInhibitors.Text = "Show inhibitor arcs";
			// 
			// miDrawResetters
			// 
			this.miDrawResetters.Checked = true;
			this.miDrawResetters.Index = 15;
			this.miDrawResetters.Text = "Show reset arcs";
			// 
			// miDrawResetArcsDashed
			// 
			this.miDrawResetArcsDashed.Checked = true;
			this.miDrawResetArcsDashed.Index = 16;
			this.miDrawResetArcsDashed.RadioCheck = true;
			this.miDrawResetArcsDashed.Text = "  as ----";
			// 
			// miDrawReserArcsWithOArrow
			// 
			this.miDrawReserArcsWithOArrow.Checked = true;
			this.miDrawReserArcsWithOArrow.Index = 17;
			this.miDrawReserArcsWithOArrow.RadioCheck = true;
			this.miDrawReserArcsWithOArrow.Text = "  as -0->";
			// 
			// miDrawBiflows
			// 
			this.miDrawBiflows.Checked = true;
			this.miDrawBiflows.Index = 18;
			this.miDrawBiflows.Text = "Show biflow arcs";
			// 
			// miDrawConnectionTypeArrows
			// 
			this.miDrawConnectionTypeArrows.Index = 19;
			this.miDrawConnectionTypeArrows.Text = "Show connector type";
			// 
			// miSepA
			// 
			this.miSepA.Index = 20;
			this.miSepA.Text = "-";
			// 
			// miDrawAssignedNames
			// 
			this.miDrawAssignedNames.Checked = true;
			this.miDrawAssignedNames.Index = 21;
			this.miDrawAssignedNames.Text = "Show names";
			// 
			// miDrawIdentifiers
			// 
			this.miDrawIdentifiers.Index = 22;
			this.miDrawIdentifiers.Text = "Show identifiers";
			// 
			// miSep9
			// 
			this.miSep9.Index = 23;
			this.miSep9.Text = "-";
			// 
			// miDrawGrid
			// 
			this.miDrawGrid.Checked = true;
			this.miDrawGrid.Index = 24;
			this.miDrawGrid.Text = "Show grid";
			// 
			// miGridThroughNodes
			// 
			this.miGridThroughNodes.Index = 25;
			this.miGridThroughNodes.RadioCheck = true;
			this.miGridThroughNodes.Text = "Grid through nodes";
			// 
			// miGridAroundNodes
			// 
			this.miGridAroundNodes.Index = 26;
			this.miGridAroundNodes.RadioCheck = true;
			this.miGridAroundNodes.Text = "Grid around nodes";
			// 
			// miSepN
			// 
			this.miSepN.Index = 27;
			this.miSepN.Text = "-";
			// 
			// miZoom
			// 
			this.miZoom.Index = 28;
			this.miZoom.Text = "Scale by ...";
			this.miZoom.Click += new System.EventHandler(this.miZoom_Click);
			// 
			// miSepY
			// 
			this.miSepY.Index = 29;
			this.miSepY.Text = "-";
			// 
			// miArcsAreStraight
			// 
			this.miArcsAreStraight.Index = 30;
			this.miArcsAreStraight.RadioCheck = true;
			this.miArcsAreStraight.Text = "Arcs are straight";
			// 
			// miArcsAreSplines
			// 
			this.miArcsAreSplines.Index = 31;
			this.miArcsAreSplines.RadioCheck = true;
			this.miArcsAreSplines.Text = "Arcs are splines";
			// 
			// miSepO
			// 
			this.miSepO.Index = 32;
			this.miSepO.Text = "-";
			// 
			// miDrawShadows
			// 
			this.miDrawShadows.Checked = true;
			this.miDrawShadows.Index = 33;
			this.miDrawShadows.Text = "Show shadows";
			// 
			// miSetDiagramFont
			// 
			this.miSetDiagramFont.Index = 34;
			this.miSetDiagramFont.Text = "Diagram text font ...";
			this.miSetDiagramFont.Click += new System.EventHandler(this.miSetDiagramFont_Click);
			// 
			// miSepAA
			// 
			this.miSepAA.Index = 35;
			this.miSepAA.Text = "-";
			// 
			// miUseSubnetTreeview
			// 
			this.miUseSubnetTreeview.Index = 36;
			this.miUseSubnetTreeview.Text = "Show subnet structure";
			// 
			// miUseNetAssignments
			// 
			this.miUseNetAssignments.Index = 37;
			this.miUseNetAssignments.Text = "Show token net assignments";
			// 
			// mimRoles
			// 
			this.mimRoles.Index = 3;
			this.mimRoles.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																																							this.miEditRoles,
																																							this.miAssignRoles});
			this.mimRoles.Text = "Roles";
			this.mimRoles.Popup += new System.EventHandler(this.miRoles_Popup);
			// 
			// miEditRoles
			// 
			this.miEditRoles.Index = 0;
			this.miEditRoles.Text = "Define roles ...";
			this.miEditRoles.Click += new System.EventHandler(this.miEditRoles_Click);
			// 
			// miAssignRoles
			// 
			this.miAssignRoles.Index = 1;
			this.miAssignRoles.Text = "Assign to tasks ...";
			this.miAssignRoles.Click += new System.EventHandler(this.miAssignRoles_Click);
			// 
			// mimOptions
			// 
			this.mimOptions.Index = 4;
			this.mimOptions.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																																							this.miOfferExperimentalOptions,
																																							this.miSepS,
																																							this.miNodesAreResizable,
																																							this.miNewPlacesAreCaseSensitive,
																																							this.miNewTransitionsAreTimed,
																																							this.miAutoMergeNode,
																																							this.miAutoInjectWorkflow,
																																							this.miSepT,
																																							this.miAutoSnapToGrid,
																																							this.miAutoUnOverlap,
																																							this.miAutoCenter,
																																							this.miAutoZoom,
																																							this.miAutoSelectBlockMembers,
																																							this.miDragIsDrop,
																																							this.miSep8,
																																							this.miInteractiveTokenGameIsTimeless,
																																							this.miInteractiveTokenGameIsNonFifo,
																																							this.miAutomaticTokenGameIsNonFifo,
																																							this.miAutomaticTokenGameRequiresStopCriterion,
																																							this.misBiflow});
			this.mimOptions.Text = "Options";
			this.mimOptions.Popup += new System.EventHandler(this.miOtherMainMenuItems_Popup);
			// 
			// miOfferExperimentalOptions
			// 
			this.miOfferExperimentalOptions.Index = 0;
			this.miOfferExperimentalOptions.Text = "Offer options missing in the release";
			// 
			// miSepS
			// 
			this.miSepS.Index = 1;
			this.miSepS.Text = "-";
			// 
			// miNodesAreResizable
			// 
			this.miNodesAreResizable.Index = 2;
			this.miNodesAreResizable.Text = "Nodes are resizable";
			// 
			// miNewPlacesAreCaseSensitive
			// 
			this.miNewPlacesAreCaseSensitive.Index = 3;
			this.miNewPlacesAreCaseSensitive.Text = "New places will be case sensitive";
			// 
			// miNewTransitionsAreTimed
			// 
			this.miNewTransitionsAreTimed.Index = 4;
			this.miNewTransitionsAreTimed.Text = "New transitions will be timed";
			// 
			// miAutoMergeNode
			// 
			this.miAutoMergeNode.Checked = true;
			this.miAutoMergeNode.Index = 5;
			this.miAutoMergeNode.Text = "Merge node under pointer automatically";
			// 
			// miAutoInjectWorkflow
			// 
			this.miAutoInjectWorkflow.Index = 6;
			this.miAutoInjectWorkflow.Text = "Replace node under pointer with workflow automatically";
			// 
			// miSepT
			// 
			this.miSepT.Index = 7;
			this.miSepT.Text = "-";
			// 
			// miAutoSnapToGrid
			// 
			this.miAutoSnapToGrid.Index = 8;
			this.miAutoSnapToGrid.Text = "Snap to grid automatically";
			// 
			// miAutoUnOverlap
			// 
			this.miAutoUnOverlap.Index = 9;
			this.miAutoUnOverlap.Text = "Fix overlaps automatically";
			// 
			// miAutoCenter
			// 
			this.miAutoCenter.Index = 10;
			this.miAutoCenter.Text = "Center to diagram automatically";
			// 
			// miAutoZoom
			// 
			this.miAutoZoom.Index = 11;
			this.miAutoZoom.Text = "Scale to diagram automatically";
			// 
			// miAutoSelectBlockMembers
			// 
			this.miAutoSelectBlockMembers.Index = 12;
			this.miAutoSelectBlockMembers.Text = "Select block contents automatically";
			// 
			// miDragIsDrop
			// 
			this.miDragIsDrop.Index = 13;
			this.miDragIsDrop.Text = "Dragging skips to drop";
			// 
			// miSep8
			// 
			this.miSep8.Index = 14;
			this.miSep8.Text = "-";
			// 
			// miInteractiveTokenGameIsTimeless
			// 
			this.miInteractiveTokenGameIsTimeless.Checked = true;
			this.miInteractiveTokenGameIsTimeless.Index = 15;
			this.miInteractiveTokenGameIsTimeless.Text = "Manual runs ignore time";
			// 
			// miInteractiveTokenGameIsNonFifo
			// 
			this.miInteractiveTokenGameIsNonFifo.Index = 16;
			this.miInteractiveTokenGameIsNonFifo.Text = "Manual runs have non-FIFO consumption";
			// 
			// miAutomaticTokenGameIsNonFifo
			// 
			this.miAutomaticTokenGameIsNonFifo.Index = 17;
			this.miAutomaticTokenGameIsNonFifo.Text = "Automatic runs have non-FIFO consumption";
			// 
			// miAutomaticTokenGameRequiresStopCriterion
			// 
			this.miAutomaticTokenGameRequiresStopCriterion.Index = 18;
			this.miAutomaticTokenGameRequiresStopCriterion.Text = "Automatic runs require a stop criterion";
			// 
			// misBiflow
			// 
			this.misBiflow.Index = 19;
			this.misBiflow.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																																							this.miBiflowsAllowed,
																																							this.miOppositeFlowsAllowed});
			this.misBiflow.Text = "Biflow";
			// 
			// miBiflowsAllowed
			// 
			this.miBiflowsAllowed.Index = 0;
			this.miBiflowsAllowed.Text = "Biflow arcs allowed";
			// 
			// miOppositeFlowsAllowed
			// 
			this.miOppositeFlowsAllowed.Index = 1;
			this.miOppositeFlowsAllowed.Text = "Opposite flow arcs allowed";
			// 
			// mimHelp
			// 
			this.mimHelp.Index = 5;
			this.mimHelp.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																																						this.miAbout,
																																						this.miInvokeUserGuide,
																																						this.miShowTips,
																																						this.miShowTipsOnStartup,
																																						this.miShowSplashScreen});
			this.mimHelp.Text = "Help";
			this.mimHelp.Popup += new System.EventHandler(this.miOtherMainMenuItems_Popup);
			// 
			// miAbout
			// 
			this.miAbout.Index = 0;
			this.miAbout.Text = "About ...";
			this.miAbout.Click += new System.EventHandler(this.miAbout_Click);
			// 
			// miInvokeUserGuide
			// 
			this.miInvokeUserGuide.Index = 1;
			this.miInvokeUserGuide.Text = "User guide ...";
			this.miInvokeUserGuide.Click += new System.EventHandler(this.miInvokeUserGuide_Click);
			// 
			// miShowTips
			// 
			this.miShowTips.Index = 2;
			this.miShowTips.Text = "Tips ...";
			this.miShowTips.Click += new System.EventHandler(this.miShowTips_Click);
			// 
			// miShowTipsOnStartup
			// 
			this.miShowTipsOnStartup.Index = 3;
			this.miShowTipsOnStartup.Text = "Tips on startup";
			// 
			// miShowSplashScreen
			// 
			this.miShowSplashScreen.Index = 4;
			this.miShowSplashScreen.Text = "Splash screen on startup";
			// 
			// miSepW
			// 
			this.miSepW.Index = -1;
			this.miSepW.Text = "-";
			// 
			// prPreviewControl
			// 
			this.prPreviewControl.AutoZoom = false;
			this.prPreviewControl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.prPreviewControl.Location = new System.Drawing.Point(0, 0);
			this.prPreviewControl.Name = "prPreviewControl";
			this.prPreviewControl.Size = new System.Drawing.Size(679, 453);
			this.prPreviewControl.TabIndex = 52;
			this.prPreviewControl.Visible = false;
			this.prPreviewControl.Zoom = 0.44568006843455943;
			// 
			// fdDiagramRegularFont
			// 
			this.fdDiagramRegularFont.Color = System.Drawing.SystemColors.ControlText;
			this.fdDiagramRegularFont.FontMustExist = true;
			this.fdDiagramRegularFont.ScriptsOnly = true;
			this.fdDiagramRegularFont.ShowApply = true;
			this.fdDiagramRegularFont.ShowColor = true;
			this.fdDiagramRegularFont.Apply += new System.EventHandler(this.fdDiagramRegularFont_Apply);
			// 
			// spcVelvonixMain
			// 
			this.spcVelvonixMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.spcVelvonixMain.Location = new System.Drawing.Point(0, 0);
			this.spcVelvonixMain.Name = "spcVelvonixMain";
			// 
			// spcVelvonixMain.Panel1
			// 
			this.spcVelvonixMain.Panel1.Controls.Add(this.ucDiagramPanel);
			this.spcVelvonixMain.Panel1.Controls.Add(this.prPreviewControl);
			// 
			// spcVelvonixMain.Panel2
			// 
			this.spcVelvonixMain.Panel2.Controls.Add(this.ucVelvonixSidePanel);
			this.spcVelvonixMain.Size = new System.Drawing.Size(844, 453);
			this.spcVelvonixMain.SplitterDistance = 679;
			this.spcVelvonixMain.TabIndex = 57;
			// 
			// ucDiagramPanel
			// 
			this.ucDiagramPanel.AllowDrop = true;
			this.ucDiagramPanel.AutoCenter = false;
			this.ucDiagramPanel.AutoZoom = false;
			this.ucDiagramPanel.DiagramScale = 1F;
			this.ucDiagramPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ucDiagramPanel.Location = new System.Drawing.Point(0, 0);
			this.ucDiagramPanel.Name = "ucDiagramPanel";
			this.ucDiagramPanel.Padding = new System.Windows.Forms.Padding(2);
			this.ucDiagramPanel.Size = new System.Drawing.Size(679, 453);
			this.ucDiagramPanel.TabIndex = 56;
			// 
			// ucVelvonixSidePanel
			// 
			this.ucVelvonixSidePanel.BuildingBlocksFilename = null;
			this.ucVelvonixSidePanel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ucVelvonixSidePanel.InteractionPatternsFilename = null;
			this.ucVelvonixSidePanel.Location = new System.Drawing.Point(0, 0);
			this.ucVelvonixSidePanel.Margin = new System.Windows.Forms.Padding(3, 0, 3, 3);
			this.ucVelvonixSidePanel.Name = "ucVelvonixSidePanel";
			this.ucVelvonixSidePanel.NetAssignmentsVisible = false;
			this.ucVelvonixSidePanel.Size = new System.Drawing.Size(161, 453);
			this.ucVelvonixSidePanel.SubnetTreeviewVisible = true;
			this.ucVelvonixSidePanel.TabIndex = 50;
			// 
			// MainForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(844, 453);
			this.Controls.Add(this.spcVelvonixMain);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Menu = this.velvonixMenu;
			this.MinimumSize = new System.Drawing.Size(640, 480);
			this.Name = "MainForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Load += new System.EventHandler(this.mainForm_Load);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.mainForm_Closing);
			this.spcVelvonixMain.Panel1.ResumeLayout(false);
			this.spcVelvonixMain.Panel2.ResumeLayout(false);
			this.spcVelvonixMain.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion // Windows Forms Designer generated code
		
		/// <summary>
		/// Runs from Load, not from the constructor. The template filenames are set before the
		/// DesignMode check, so the side panel gets them in the designer too.
		/// </summary>
		private void myInitialize() {
            ucVelvonixSidePanel.BuildingBlocksFilename = buildingBlocksRelPathName;
            ucVelvonixSidePanel.InteractionPatternsFilename = interactionPatternsRelPathName;

			// Everything below binds menu items to global settings and registers observers, which
			// must not happen in the designer.
			if (DesignMode) return;
			
			// The guide item is enabled only when the installed file is found. A not-found result
			// is an empty path.
			miInvokeUserGuide.Enabled 
				= PNMLUtilities.Installation.FullPathToInstalledFile(userGuideRelPathName) != "";
			
			// Each Add sets Checked from the setting now, hooks the click to write the setting,
			// and registers an observer that re-checks the item on later changes.
			_miBinder.Add(miFitPaper, Globals.General.Settings.printerPaperFitToDiagram);

			_miBinder.Add(miDrawGrid, Globals.General.Settings.drawGrid);
			// The around and through items form a radio pair on gridAround: the around item shows
			// the value and the through item shows its negation.
			_miBinder.Add(miGridAroundNodes, Globals.General.Settings.gridAround);
			_miBinder.AddNot(miGridThroughNodes, Globals.General.Settings.gridAround);
			// From here on, turning drawGrid off hides both grid placement items.
			Globals.General.Settings.drawGrid.AddObserver(reflectGridVisibility);
			
			_miBinder.Add(miDrawAssignedNames, Globals.General.Settings.drawAssignedNames);
			_miBinder.Add(miDrawIdentifiers, Globals.General.Settings.drawIdentifiers);
			_miBinder.Add(miDrawStores, Globals.General.Settings.drawStores);
			
			// These four place-display settings are also undefined and hidden by
			// refreshExperimentalOptionDependencies.
			_miBinder.Add(miDrawJoinAndSplitChannels, Globals.General.Settings.drawJoinAndSplitChannels);
            _miBinder.Add(miDrawJoinAndSplitTransitions, Globals.General.Settings.drawJoinAndSplitTransitions);
			_miBinder.Add(miDrawCapacityChannels, Globals.General.Settings.drawCapacityChannels);
			_miBinder.Add(miDrawBeginAndEndChannels, Globals.General.Settings.drawBeginAndEndChannels);
			_miBinder.Add(miDrawOneToOneChannels, Globals.General.Settings.drawOneToOneChannels);
			
			// Example: with splines on, clicking "Arcs are straight" writes its unchecked state,
			// false, to drawArcsAsSplines. The two observers then check straight and uncheck
			// splines.
			_miBinder.Add(miArcsAreSplines, Globals.General.Settings.drawArcsAsSplines);
			_miBinder.AddNot(miArcsAreStraight, Globals.General.Settings.drawArcsAsSplines);
			
			// Another radio pair on one setting: the untimed item shows
			// markTimednessOnUntimedTransitions and the timed item shows its negation.
			_miBinder.Add(miMarkUntimedTransitions, Globals.General.Settings.markTimednessOnUntimedTransitions);
			_miBinder.AddNot(miMarkTimedTransitions, Globals.General.Settings.markTimednessOnUntimedTransitions);
			_miBinder.Add(miDrawOneToOneTransitions, Globals.General.Settings.drawOneToOneTransitions);
			
			_miBinder.Add(miDrawConnectionTypeArrows, Globals.General.Settings.drawConnectionTypeArrows);
			_miBinder.Add(miDrawInhibitors, Globals.General.Settings.drawInhibitorArcs);
			_miBinder.Add(miDrawResetters, Globals.General.Settings.drawResetterArcs);
			_miBinder.Add(miDrawBiflows, Globals.General.Settings.drawBiflows);
			_miBinder.Add(miDrawShadows, Globals.General.Settings.drawShadows);
			
			// The dashed item shows drawResetArcsDashed, and the -0-> item shows its negation.
			_miBinder.Add(miDrawResetArcsDashed, Globals.General.Settings.drawResetArcsDashed);
			_miBinder.AddNot(miDrawReserArcsWithOArrow, Globals.General.Settings.drawResetArcsDashed);
			// From here on, the two reset-arc style items hide whenever drawResetterArcs is off.
			Globals.General.Settings.drawResetterArcs.AddObserver(reflectResetArcVisibility);
			// Called once because the observer only reacts to later changes of drawResetterArcs.
			reflectResetArcVisibility();
			
			// This pair is bound to a setting owned by the diagram panel rather than the global
			// settings, so the panel's mode and the menu follow each other.
			_miBinder.Add(miDrawTypeActivity, ucDiagramPanel.InUmlAdMode);
			_miBinder.AddNot(miDrawTypeNormal, ucDiagramPanel.InUmlAdMode);

			// Each observer pushes the new value into the matching visibility property of the side
			// panel.
			_miBinder.Add(miUseSubnetTreeview, Globals.General.Settings.useSubnetTreeview);
            Globals.General.Settings.useSubnetTreeview.AddObserver(reflectUseSubnetTreeview);
			_miBinder.Add(miUseNetAssignments, Globals.General.Settings.useNetAssignmentList);
            Globals.General.Settings.useNetAssignmentList.AddObserver(reflectUseNetAssignmentList);

			_miBinder.Add(miBiflowsAllowed, Globals.General.Settings.biflowAllowed);
			_miBinder.Add(miOppositeFlowsAllowed, Globals.General.Settings.oppositeFlowAllowed);
			Globals.General.Settings.biflowAllowed.AddObserver(reflectBiflowConstraintChanged);
			Globals.General.Settings.oppositeFlowAllowed.AddObserver(reflectBiflowConstraintChanged);
			
			_miBinder.Add(miAutoMergeNode, Globals.General.Settings.autoMergeNode);
			_miBinder.Add(miAutoInjectWorkflow, Globals.General.Settings.autoInjectWorkflow);
			// New-transition timing and place case sensitivity also get default-value observers
			// further down.
			_miBinder.Add(miNodesAreResizable, Globals.General.Settings.nodesAreResizable);
			_miBinder.Add(miNewPlacesAreCaseSensitive, Globals.General.Settings.newPlacesAreCaseSensitive);
			_miBinder.Add(miNewTransitionsAreTimed, Globals.General.Settings.newTransitionsAreTimed);
			
			_miBinder.Add(miInteractiveTokenGameIsTimeless, Globals.General.Settings.interactiveTokenGameIsTimeless);
			_miBinder.Add(miInteractiveTokenGameIsNonFifo, Globals.General.Settings.interactiveTokenGameIsNonFifo);
			_miBinder.Add(miAutomaticTokenGameIsNonFifo, Globals.General.Settings.automaticTokenGameIsNonFifo);
			_miBinder.Add(miAutomaticTokenGameRequiresStopCriterion, 
				Globals.General.Settings.automaticTokenGameRequiresStopCriterion);
			
			_miBinder.Add(miAutoSnapToGrid, Globals.General.Settings.autoSnapToGrid);
			_miBinder.Add(miAutoUnOverlap, Globals.General.Settings.autoFixOverlap);
			_miBinder.Add(miAutoCenter, Globals.General.Settings.autoCenter);
			_miBinder.Add(miAutoZoom, Globals.General.Settings.autoZoom);
			_miBinder.Add(miAutoSelectBlockMembers, Globals.General.Settings.autoSelectBlockMembers);
			// The "Dragging skips to drop" item drives the setting named dragIsJump.
			_miBinder.Add(miDragIsDrop, Globals.General.Settings.dragIsJump);
		    // Adds redraw observers to the drawing settings, so each later toggle of those items
		    // repaints the diagram and the side panel images.
		    redrawDiagramsOnUserPreferenceChange();

		    // Untimed new transitions get a default time of 0, and timed ones get 1. The value is
		    // applied once now and again on every change of the setting.
		    ObserverDelegate updateDefaultTime = () => {
		                             PNML.PNMLTransition.DefaultTime
		                                 = Globals.General.Settings.newTransitionsAreTimed.Value ? 1 : 0;
		                         };
		    updateDefaultTime();
            Globals.General.Settings.newTransitionsAreTimed.AddObserver(updateDefaultTime);

            // Same pattern for case sensitivity: applied at startup, then kept in step by the
            // observer.
            ObserverDelegate updateDefaultCaseSensitivity = () =>
                    PNML.PNMLRefOrPlace.DefaultCaseSensitivity
                        = Globals.General.Settings.newPlacesAreCaseSensitive.Value;
            updateDefaultCaseSensitivity();
            Globals.General.Settings.newPlacesAreCaseSensitive.AddObserver(updateDefaultCaseSensitivity);

			// Read back in mainForm_Load to decide whether the tips dialog and the splash screen
			// appear.
			_miBinder.Add(miShowTipsOnStartup, Globals.General.Settings.showTipsOnStartup);
			
			_miBinder.Add(miShowSplashScreen, Globals.General.Settings.showSplashScreen);

			// Hidden, so the experimental options stay off. refreshExperimentalOptionDependencies
			// below then hides and undefines each dependent setting.
			miOfferExperimentalOptions.Visible = false;

			// Renders the drag-and-drop images once, with the settings just bound.
			ucVelvonixSidePanel.RefreshDragAndDropImages();
			
			// Passes the diagram panel's TryFocus method to the side panel's OnSelected, to be
			// called on a selection there.
			ucVelvonixSidePanel.OnSelected(ucDiagramPanel.TryFocus);

			refreshExperimentalOptionDependencies();

			reflectBiflowConstraintChanged();
			
			// From here on, each content change refreshes the tree and the title, and each path
			// change updates the recent list and the title.
			ucDiagramPanel.NetOrContentChanged += ucDiagramPanel_NetContentChanged;
			ucDiagramPanel.FilepathChanged += ucDiagramPanel_FilepathChanged;

			// The panel limits are copied from the side panel once at startup.
			ucDiagramPanel.SetMaxTime(ucVelvonixSidePanel.MaxTime);
			ucDiagramPanel.SetMaxNrCasesGenerated(ucVelvonixSidePanel.MaxNrCasesGenerated);
			ucDiagramPanel.SetMaxNrCasesCompleted(ucVelvonixSidePanel.MaxNrCasesCompleted);

		}

		/// <summary>
		/// Any of these settings can change how nodes or arcs look, so each one triggers a redraw
		/// of the diagram and of the drag-and-drop images.
		/// </summary>
		private void redrawDiagramsOnUserPreferenceChange() {
			// In the designer no observers are added.
			if (DesignMode) return;
			Globals.General.Settings.drawGrid.AddObserver(redrawDiagrams);
			// Each setting in this collection gets the same redraw observer.
			foreach (BooleanObservable bo in Globals.General.Settings.userPreferencesAffectingObjectVisibility)
				bo.AddObserver(redrawDiagrams);
			Globals.General.Settings.drawConnectionTypeArrows.AddObserver(redrawDiagrams);
			// These two settings also have default-value observers from myInitialize. The redraw
			// observer is registered alongside them.
			Globals.General.Settings.newPlacesAreCaseSensitive.AddObserver(redrawDiagrams);
			Globals.General.Settings.newTransitionsAreTimed.AddObserver(redrawDiagrams);
		}
		/// <summary>
		/// The side panel images are rendered with the same drawing settings, so they are refreshed
		/// along with the diagram.
		/// </summary>
		private void redrawDiagrams() {
			// Invalidate marks the diagram panel for repainting on its next paint message rather
			// than drawing it at once.
			ucDiagramPanel.Invalidate();
			ucVelvonixSidePanel.RefreshDragAndDropImages();
		}

		private void reflectBiflowConstraintChanged() {
		}

		/// <summary>
		/// The through/around choice only matters while the grid is drawn, so both items follow the
		/// grid setting.
		/// </summary>
		private void reflectGridVisibility() {
			miGridThroughNodes.Visible = Globals.General.Settings.drawGrid.Value;
			miGridAroundNodes.Visible = Globals.General.Settings.drawGrid.Value;
		}

		/// <summary>
		/// With exper false, each experimental setting gets IsDefined false and its menu item is
		/// hidden. Both are switched together so no hidden item keeps driving its setting.
		/// </summary>
		private void refreshExperimentalOptionDependencies() {
			// Read once. The same flag drives every setting and item below.
			bool exper = Globals.General.Settings.OfferingExperimentalOptions;
			
			// The lines below come in pairs: a setting's IsDefined and its menu item's Visible get
			// the same flag.
			Globals.General.Settings.exportedBitmapScale.IsDefined = exper;
			miExportImageScale.Visible = exper;

			miDrawTypeActivity.Visible = exper;
			miDrawTypeNormal.Visible = exper;
			// Unlike the global settings here, this one belongs to the diagram panel.
			ucDiagramPanel.InUmlAdMode.IsDefined = exper;

			// Hides the whole "Diagram technique ..." submenu along with its two items.
			misDrawType.Visible = exper;

			Globals.General.Settings.drawArcsAsSplines.IsDefined = exper;
			miArcsAreSplines.Visible = exper;
			miArcsAreStraight.Visible = exper;

			Globals.General.Settings.drawBeginAndEndChannels.IsDefined = exper;
			miDrawBeginAndEndChannels.Visible = exper;
			Globals.General.Settings.drawCapacityChannels.IsDefined = exper;
			miDrawCapacityChannels.Visible = exper;
			Globals.General.Settings.drawJoinAndSplitChannels.IsDefined = exper;
			miDrawJoinAndSplitChannels.Visible = exper;
			Globals.General.Settings.drawOneToOneChannels.IsDefined = exper;
			miDrawOneToOneChannels.Visible = exper;
			
			Globals.General.Settings.drawOneToOneTransitions.IsDefined = exper;
			miDrawOneToOneTransitions.Visible = exper;
			
			Globals.General.Settings.drawConnectionTypeArrows.IsDefined = exper;
			miDrawConnectionTypeArrows.Visible = exper;
			
			Globals.General.Settings.markTimednessOnUntimedTransitions.IsDefined = exper;
			
			miMarkTimedTransitions.Visible = exper;
			miMarkUntimedTransitions.Visible = exper;
			
			Globals.General.Settings.dragIsJump.IsDefined = exper;
			miDragIsDrop.Visible = exper;
			
			Globals.General.Settings.markTimednessOnUntimedTransitions.IsDefined = exper;
			miMarkTimedTransitions.Visible = exper;
			miMarkUntimedTransitions.Visible = exper;
			
			// Both biflow settings and their two items in the Biflow submenu follow the flag.
			Globals.General.Settings.biflowAllowed.IsDefined = exper;
			Globals.General.Settings.oppositeFlowAllowed.IsDefined = exper;
			miBiflowsAllowed.Visible = exper;
			miOppositeFlowsAllowed.Visible = exper;

			misDrawType.Visible = exper;

			Globals.General.Settings.useSubnetTreeview.IsDefined = exper;
			miUseSubnetTreeview.Visible = exper;
			// Re-applied after IsDefined changes so the side panel matches the value now in
			// effect.
			reflectUseSubnetTreeview();

			// Like the subnet tree, the assignment list is re-applied right after its IsDefined
			// changes.
			Globals.General.Settings.useNetAssignmentList.IsDefined = exper;
			miUseNetAssignments.Visible = exper;
			reflectUseNetAssignmentList();
		}

		private void reflectUseSubnetTreeview() {
		    // Runs on each change of useSubnetTreeview and after its IsDefined is switched.
		    ucVelvonixSidePanel.SubnetTreeviewVisible = Globals.General.Settings.useSubnetTreeview.Value;
		}

		private void reflectUseNetAssignmentList() {
		    // Runs on each change of useNetAssignmentList and after its IsDefined is switched.
		    ucVelvonixSidePanel.NetAssignmentsVisible = Globals.General.Settings.useNetAssignmentList.Value;
		}

		private void updateMRUItems() {
			// The items of miMRU1's parent are the whole recent-documents submenu, miMRU1
			// included.
			Menu.MenuItemCollection mis = miMRU1.Parent.MenuItems;

			// Adds clones of the first item until there is one item per stored document. For
			// example, 1 item and 4 documents adds 3 clones, for i = 2, 3 and 4. All items share
			// miMRU1_Click, which finds the path through _mi2path by the clicked item.
			for(int i = mis.Count + 1; i <= _mruInputDocuments.Count; i++)
				mis.Add(miMRU1.CloneMenu());

			// vi counts the documents placed so far and indexes the item that takes the next one.
			int vi = 0;
			// Missing files are collected first and removed afterwards, because the list is
			// enumerated while it is checked.
			StringCollection missingFiles = new StringCollection();
			// If the existence check throws, the path is not collected and stays in the list.
			foreach(string f in _mruInputDocuments) {
				try {
					if (!File.Exists(f)) missingFiles.Add(f);
				} catch (Exception) {}
			}
			// Each path collected above is taken out of the stored list, so it is gone the next
			// time the menu opens.
			foreach(string f in missingFiles) _mruInputDocuments.RemoveIfPresent(f);
			foreach(string f in _mruInputDocuments) {

				// The cloning above made at least one item per stored document, and pruning only
				// shortens the list, so mis[vi] is in range.
				MenuItem mi = mis[vi];
				// Existence is checked again here, so a file that vanishes between the two passes
				// only hides its item.
				mi.Visible = File.Exists(f);
				// An empty stored path gets placeholder text. Its item is still hidden, because
				// File.Exists returns false for an empty string.
				if (f == "") {
					mi.Text = "? in ?";
				}
				else {
					// Example: C:\nets\a.pnml is shown as "a.pnml in C:\nets".
					try {
						mi.Text 
							= Path.GetFileName(f) + " in " + Path.GetDirectoryName(f);
					}
					catch (Exception) {
						mi.Text = "? in " + Path.GetDirectoryName(f);
					}
				}
				// The text shown is not a usable path, so the click handler reads the full path
				// from this map.
				_mi2path[mi] = f;
				// Advances to the next item only after this one is filled and mapped.
				vi++;
			}
			// The submenu is disabled when no document is listed. Items left over from a longer
			// list are hidden below.
			misMRU.Enabled = vi > 0;

			// Example: with 4 items and 2 remaining documents, items 2 and 3 are hidden.
			for(; vi < mis.Count; vi++) mis[vi].Visible = false;
		}

		/// <summary>
		/// An empty stored path is ignored. Otherwise the file is queued and opened through the
		/// panel's "reopen" command.
		/// </summary>
		private void miMRU1_Click(object sender, EventArgs e) {
			// sender is the clicked item, either miMRU1 or one of its clones, and each was mapped
			// the last time the File menu opened.
			string f = (string)_mi2path[sender];
			if (f == "") return;
			ucDiagramPanel.SetNextFileToOpen(f);
			ucDiagramPanel.Apply("reopen");
		}

		/// <summary>
		/// The Edit and Roles menus are available only in edit mode.
		/// </summary>
		private void reflectModeChange() {
			// Layout is suspended while both menus change and resumed once at the end.
			SuspendLayout();
			
			// In any mode other than editing, both the Edit and the Roles menus are disabled.
			bool inEdit = ucDiagramPanel.Mode.InEditMode;
			
			mimEdit.Enabled = inEdit;
			mimRoles.Enabled = inEdit;

			ResumeLayout();
		}

		/// <summary>
		/// Mode is set to none before the handlers are wired, so the following switch to editing is
		/// a change that runs through them. It reaches the side panel and the menu enabling.
		/// reflectModeChange is also called directly so the menus match even if no change event
		/// fires.
		/// </summary>
		private void synchronizeInterfaceModes() {
			ucDiagramPanel.Mode.SetValue(InterfaceMode.none);
			// Two-way link: a mode change on either panel is copied to the other.
			ucVelvonixSidePanel.Mode.Changed += yspMode2dpMode;
			ucDiagramPanel.Mode.Changed += dpMode2yspMode;
			ucDiagramPanel.Mode.Changed += reflectModeChange;
			ucDiagramPanel.Mode.SetValue(InterfaceMode.editing);
			reflectModeChange();
		}
		private void yspMode2dpMode() {
			ucDiagramPanel.Mode.SetValue(ucVelvonixSidePanel.Mode.Value);
		}
		private void dpMode2yspMode() {
			ucVelvonixSidePanel.Mode.SetValue(ucDiagramPanel.Mode.Value);
		}

		/// <summary>
		/// An empty path is shown as "(unnamed)". The title ends in " *" while undo applies, so for
		/// example "ProductName - C:\a.pnml *" marks unsaved edits.
		/// </summary>
		private void setTitle(string filePath) {
			string fileStr;
			if (filePath == "") {
				fileStr = "(unnamed)";
			}
			else {
				fileStr = filePath;
				Text = Application.ProductName + " - " + filePath;
			}
			
			// Example: an empty path with nothing to undo gives "ProductName - (unnamed)", and
			// after an edit the same title ends in " *".
			Text = Application.ProductName 
				+ " - " 
				+ fileStr 
				+ (ucDiagramPanel.Applies("undo") ? " *" : "");
		}
		
		/// <summary>
		/// Enabled state is recomputed each time the menu opens, from the same command names used
		/// by the click handlers. The multi-net save items are hidden rather than disabled.
		/// </summary>
		private void fileMenu_Popup(object sender, EventArgs e) {
			// Rebuilt on every popup, so missing files drop out and newly opened paths appear.
			updateMRUItems();

			// Each command name here matches the one that the item's click handler passes to
			// Apply.
			miPrint.Enabled = ucDiagramPanel.Applies("print");
			miPrintPreview.Enabled = ucDiagramPanel.Applies("print preview");
			miPageSetup.Enabled = ucDiagramPanel.Applies("page setup");
			miExportAsImage.Enabled = ucDiagramPanel.Applies("save as image");
			miImport.Enabled = ucDiagramPanel.Applies("import");
			miExport.Enabled = ucDiagramPanel.Applies("export");

			// These names match miSaveMultipleNets_Click and miSaveMultipleNetsAs_Click.
			miSaveMultipleNets.Visible = ucDiagramPanel.Applies("remultisave");
			miSaveMultipleNetsAs.Visible = ucDiagramPanel.Applies("multisave");
			
			// Runs after the visibility changes so that separators around hidden items are hidden
			// too.
			BririBex.Utilities.CorrectSeparatorVisibility(mimFile);
		}
		private void miPrint_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("print");
		}
		private void miPrintPreview_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("print preview");
		}
		private void miPageSetup_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("page setup");
		}
		private void miExportAsImage_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("save as image");
		}
		
		/// <summary>
		/// Null until exportedBitmapScaleMenu is first read.
		/// </summary>
		private ZoomContextMenu _exportedBitmapScaleMenu_zoomMenu; 
		
		/// <summary>
		/// Created on first use and bound to the exported bitmap scale setting, so a choice in the
		/// menu updates that setting.
		/// </summary>
		private ZoomContextMenu exportedBitmapScaleMenu{ get { 
			// Built on first use, so the menu and its setting binding are not created at startup.
			if (_exportedBitmapScaleMenu_zoomMenu == null) {
				_exportedBitmapScaleMenu_zoomMenu = new ZoomContextMenu();
				_exportedBitmapScaleMenu_zoomMenu.Zoom = Globals.General.Settings.exportedBitmapScale;
			}
			return _exportedBitmapScaleMenu_zoomMenu;
		}}
		
		/// <summary>
		/// Shown at the pointer, relative to the form that owns the main menu.
		/// </summary>
		private void miExportImageScale_Click(object sender, EventArgs e) {
			// miZoom belongs to this form's main menu, so f is this form and the menu opens at the
			// pointer's position within it.
			Form f = miZoom.GetMainMenu().GetForm();
			exportedBitmapScaleMenu.Show(f, f.PointToClient(Control.MousePosition));
		}

		private void miSaveNet_Click(object sender, EventArgs e) {
			// Save issues "resave", while Save As below issues "save".
			ucDiagramPanel.Apply("resave");
		}
		private void miSaveNetAs_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("save");
		}
		private void miSaveMultipleNets_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("remultisave");
		}
		private void miSaveMultipleNetsAs_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("multisave");
		}
		private void miOpenNet_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("open");
		}
		private void miImport_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("import");
		}
		private void miExport_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("export");
		}
		private void miNew_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("new");
		}
		private void miImportFsq_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("import fsq");
		}
		private void miExportFsq_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("export fsq");
		}
		/// <summary>
		/// Each path the panel switches to is recorded as a recent document before the title is
		/// updated.
		/// </summary>
		private void ucDiagramPanel_FilepathChanged(string filePath) {
			// Added before setTitle, so the recent list is already current the next time the File
			// menu opens.
			_mruInputDocuments.Add(filePath);
			setTitle(filePath);
		}
		/// <summary>
		/// Content changes refresh the subnet tree and the title, so the unsaved marker follows the
		/// undo state.
		/// </summary>
		private void ucDiagramPanel_NetContentChanged(PNML.IPNMLSelectionProvider netCloner) {
			// netCloner is a delegate: calling it yields an object whose Net is read once here and
			// used for both updates.
			PNML.IPNMLNet net = netCloner().Net;
			ucVelvonixSidePanel.UpdateTreeview(net);
			// The title uses the document's own stored path, so it is refreshed on content changes
			// that raise no FilepathChanged.
			setTitle(net.Document.FilePath);
		}
		/// <summary>
		/// Each item is enabled only when the diagram panel reports that its command applies right
		/// now.
		/// </summary>
		private void editMenu_Popup(object sender, EventArgs e) {
			// The command strings must match those in the click handlers exactly, for example
			// "HFlip" or "copy as EMF image".
			miPaste.Enabled = ucDiagramPanel.Applies("paste");
			miCopy.Enabled = ucDiagramPanel.Applies("copy");
			miCut.Enabled = ucDiagramPanel.Applies("cut");
			miDelete.Enabled = ucDiagramPanel.Applies("delete");
			miCopyAsBitmapImage.Enabled = ucDiagramPanel.Applies("copy as bitmap image");
			miCopyAsEmfImage.Enabled = ucDiagramPanel.Applies("copy as EMF image");
			
			miSelectAll.Enabled = ucDiagramPanel.Applies("select all");
			miSelectComponents.Enabled = ucDiagramPanel.Applies("select components");
			miSelectMembers.Enabled = ucDiagramPanel.Applies("select members");

			miFlipHorizontally.Enabled = ucDiagramPanel.Applies("HFlip");
			miFlipVertically.Enabled = ucDiagramPanel.Applies("VFlip");
			miLRotate.Enabled = ucDiagramPanel.Applies("LRotate");
			miRRotate.Enabled = ucDiagramPanel.Applies("RRotate");
			miHAlign.Enabled = ucDiagramPanel.Applies("HAlign");
			miVAlign.Enabled = ucDiagramPanel.Applies("VAlign");
			miHDistr.Enabled = ucDiagramPanel.Applies("HDistr");
			miVDistr.Enabled = ucDiagramPanel.Applies("VDistr");
			miSnapToGrid.Enabled = ucDiagramPanel.Applies("Snap");
			miUnOverlap.Enabled = ucDiagramPanel.Applies("unoverlap");

			// The same "undo" answer decides the unsaved marker in setTitle.
			miUndo.Enabled = ucDiagramPanel.Applies("undo");
			miRedo.Enabled = ucDiagramPanel.Applies("redo");
			miUndoAll.Enabled = ucDiagramPanel.Applies("undo all");
			miRedoAll.Enabled = ucDiagramPanel.Applies("redo all");

			// Runs after all the enabling so the separator check sees the final item states.
			BririBex.Utilities.CorrectSeparatorVisibility(mimEdit);
		}
		private void miUndo_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("undo");
		}
		private void miRedo_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("redo");
		}
		private void miUndoAll_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("undo all");
		}
		private void miRedoAll_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("redo all");
		}
		private void miSelectAll_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("select all");
		}
		private void miSelectComponents_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("select components");
		}
		private void miSelectMembers_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("select members");
		}
		private void miClearSelection_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("clear selection");
		}
		private void miSearch_Click(object sender, EventArgs e) {
			// The Search item issues the command "find".
			ucDiagramPanel.Apply("find");
		}
		private void miCut_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("cut");
		}
		private void miCopy_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("copy");
		}
		private void miCopyAsBitmapImage_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("copy as bitmap image");
		}
		private void miCopyAsEmfImage_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("copy as EMF image");
		}
		private void miPaste_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("paste");
		}
		private void miDelete_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("delete");
		}
		private void miFlipHorizontally_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("HFlip");
		}
		private void miFlipVertically_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("VFlip");
		}
		private void miLRotate_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("LRotate");
		}
		private void miRRotate_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("RRotate");
		}
		private void miHAlign_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("HAlign");
		}
		private void miVAlign_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("VAlign");
		}
		private void miHDistr_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("HDistr");
		}
		private void miVDistr_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("VDistr");
		}
		private void miSnapToGrid_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("Snap");
		}
		private void miUnOverlap_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("unoverlap");
		}

		/// <summary>
		/// Same as the other popups, but the roles menu is reached through sender.
		/// </summary>
		private void miRoles_Popup(object sender, EventArgs e) {
			miEditRoles.Enabled = ucDiagramPanel.Applies("edit roles");
			miAssignRoles.Enabled = ucDiagramPanel.Applies("assign roles");

			// sender is mimRoles, the only menu whose Popup is wired to this handler.
			BririBex.Utilities.CorrectSeparatorVisibility((MenuItem)sender);
		}

		private void miEditRoles_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("edit roles");
		}
		private void miAssignRoles_Click(object sender, EventArgs e) {
			ucDiagramPanel.Apply("assign roles");
		}
		/// <summary>
		/// The two style items only matter while reset arcs are shown. Separators are then
		/// corrected so that hiding the items leaves no doubled separators.
		/// </summary>
		private void reflectResetArcVisibility() {
			// Both style items read the same value, so they show and hide together.
			miDrawResetArcsDashed.Visible = Globals.General.Settings.drawResetterArcs.Value;
			miDrawReserArcsWithOArrow.Visible = Globals.General.Settings.drawResetterArcs.Value;
			BririBex.Utilities.CorrectSeparatorVisibility(mimView);
		}

		/// <summary>
		/// An unchanged font returns early, which skips the registry write and the redraw. The font
		/// is stored as text through the Font TypeConverter under "diagramFont".
		/// </summary>
		private void setFont() {
			// Font.Equals compares family, size, style and unit, among other properties, so
			// pressing OK on the unchanged font does nothing.
			if (PNMLImaging.visitEPNMLAndDraw.RegularFont.Equals(fdDiagramRegularFont.Font)) return;
			PNMLImaging.visitEPNMLAndDraw.RegularFont = fdDiagramRegularFont.Font;
			// Stored before the redraw so the choice outlives a restart: mainForm_Load reads
			// "diagramFont" back.
			SetregistryFont("diagramFont", PNMLImaging.visitEPNMLAndDraw.RegularFont);
			redrawDiagrams();
		}
		/// <summary>
		/// A missing registry value is returned as an empty string, never as null.
		/// </summary>
		private static string registryString(string name) {
			object rs = ObjectByString.Default[name];
			return rs == null ? "" : rs.ToString();
		}
		private static void SetregistryString(string name, string value) {
			ObjectByString.Default[name] = value;
		}
		/// <summary>
		/// The read and write converters are both the standard Font converter, each fetched once
		/// when the class is first used.
		/// </summary>
		private static readonly System.ComponentModel.TypeConverter registryFont_tc 
			                      = System.ComponentModel.TypeDescriptor.GetConverter(typeof(Font));
		private static readonly System.ComponentModel.TypeConverter SetregistryFont_tc 
			                      = System.ComponentModel.TypeDescriptor.GetConverter(typeof(Font));
		/// <summary>
		/// Any conversion failure, including an empty stored string, yields null rather than an
		/// exception.
		/// </summary>
		private static Font registryFont(string name) {
			try {
				// Example: a stored text such as "Arial, 9pt" converts back into a 9-point Arial
				// font.
				return (Font)registryFont_tc.ConvertFromString(registryString(name));
			}
			catch (Exception) {
				return null;
			}
		}

		private static void SetregistryFont(string name, Font font) {
			// Writes the converter's text form, such as "Arial, 9pt", which registryFont can parse
			// back.
			ObjectByString.Default[name] = SetregistryFont_tc.ConvertToString(font);
		}

		private void fdDiagramRegularFont_Apply(object sender, EventArgs e) {
			setFont();
		}

		private void miSetDiagramFont_Click(object sender, EventArgs e) {
			// Seeds the dialog with the font in use, so an OK without changes is caught by the
			// Equals check in setFont.
			fdDiagramRegularFont.Font = PNMLImaging.visitEPNMLAndDraw.RegularFont;
			// ShowDialog throws ArgumentException for fonts it cannot handle. This is reported to
			// the user instead of stopping the program.
			try {
				if (fdDiagramRegularFont.ShowDialog(this) == DialogResult.OK) {
					setFont();
				}
			} catch (ArgumentException) {
				MessageBox.Show("Sorry, this font is not supported.", "Unsupported font ...");
			}
		}

		private void miZoom_Click(object sender, EventArgs e) {
			Form f = miZoom.GetMainMenu().GetForm();
			// CmZoomValues is the diagram panel's own zoom menu, shown at the pointer the same way
			// as the image scale menu.
			ucDiagramPanel.CmZoomValues.Show(f, f.PointToClient(Control.MousePosition));
		}

		private void miOtherMainMenuItems_Popup(object sender, EventArgs e) {
			// View, Options and Help share this handler. Their items are not enabled per command,
			// so only the separators are corrected.
			BririBex.Utilities.CorrectSeparatorVisibility((MenuItem)sender);
		}

		/// <summary>
		/// One about form is created with the main form and reused for each display.
		/// </summary>
		private about miAbout_Click_about = new about();
		
		private void miAbout_Click(object sender, EventArgs e) {
			// A form shown with ShowDialog is hidden rather than disposed when closed, which lets
			// this one instance be shown again.
			miAbout_Click_about.ShowDialog();
		}
		private void miInvokeUserGuide_Click(object sender, EventArgs e) {
			// Process.Start opens the PDF with its associated program. Any failure, such as no
			// reader being installed, ends in the message box.
			try {
				Process.Start(PNMLUtilities.Installation.FullPathToInstalledFile(userGuideRelPathName));
			}
			catch (Exception ex) {
				MessageBox.Show("Failed to open the user guide! You may need to install a PDF reader." 
					+ Environment.NewLine 
					+ Environment.NewLine
					+ "Error message: " 
					+ Environment.NewLine 
					+ ex.Message, "Cannot open user guide", MessageBoxButtons.OK);
			}
		}

		private void miShowTips_Click(object sender, EventArgs e) {
			// The same ShowDialog reuse applies to the tips form, which mainForm_Load also shows.
			tipsForm.ShowDialog(this);
		}

		/// <summary>
		/// Settings and menu bindings must exist before the modes are synchronized and before any
		/// document is opened below.
		/// </summary>
		private void mainForm_Load(object sender, EventArgs e) {
			myInitialize();
			synchronizeInterfaceModes();

			// The splash screen is modal, so Load waits here until it closes.
			if (Globals.General.Settings.showSplashScreen.Value) {
				SplashScreenForm splashScreenForm = null;
				try {
					splashScreenForm = new SplashScreenForm();
					splashScreenForm.ShowDialog();
				} finally {
					// Closed in finally so the splash form is released even if ShowDialog throws.
					splashScreenForm.Close();
				}
			}

				// Hiding and reshowing, then bringing the form to front, puts the main window
				// forward after the modal splash and startup dialogs.
				Visible = false;
				Visible = true;
				BringToFront();
				
				string fileByCommandLine = "";

				StringCollection invalidArgs = new StringCollection();
				// first stays false until the program path has been skipped.
				bool first = false;

				// The first element of GetCommandLineArgs is the program itself and is skipped.
				// Among the remaining arguments the last existing file wins. Every other argument
				// is reported as invalid.
				foreach (string arg in Environment.GetCommandLineArgs()) {
					if (!first) {
						first = true;
						continue;
					}
					// Example: for the arguments a.pnml, bad and b.pnml, with both files present,
					// b.pnml is opened and "bad" is reported.
					if (File.Exists(arg)) {
						fileByCommandLine = arg;
					} else {
						invalidArgs.Add(arg);
					}
				}

				if (invalidArgs.Count > 0) {
					string[] message;

					// One slot for the header plus one per argument. For example, two bad
					// arguments give "2 invalid arguments:" followed by each argument on its own
					// indented line.
					message = new string[invalidArgs.Count + 1];
	
					if (invalidArgs.Count == 1) {
						// Example: one bad argument gives the header "1 invalid argument:".
						message[0] = invalidArgs.Count + " invalid argument:";
					} else {
						message[0] = invalidArgs.Count + " invalid arguments:";
					}
					
					// The arguments fill slots 1 onward, after the header in slot 0.
					invalidArgs.CopyTo(message, 1);
					// Joining with a newline plus two spaces indents each argument line under the
					// header.
					MessageBox.Show(string.Join(Environment.NewLine + "  ", message), "Warning");
				}

				// Shows "(unnamed)" until a reopened file raises FilepathChanged and replaces the
				// title.
				setTitle("");
			
				// Uses the same queue-then-reopen path as a click on a recent document.
				if (fileByCommandLine != "") {
					ucDiagramPanel.SetNextFileToOpen(fileByCommandLine);
					ucDiagramPanel.Apply("reopen");
				}

				// Shown after any command-line file is opened, so the tips appear over the loaded
				// diagram.
				if (Globals.General.Settings.showTipsOnStartup.Value) {
					tipsForm.ShowDialog(this);
				}
						
				// null when nothing is stored or the stored text cannot be converted. In that case
				// the current default font stays.
				object regFont_o = registryFont("diagramFont");

				// Applied after any command-line file was opened, and only when a stored font
				// could be converted.
				if (regFont_o != null) {
				    PNMLImaging.visitEPNMLAndDraw.RegularFont = (Font)regFont_o;
				}
		}

		/// <summary>
		/// "save unsaved" applies only while there are unsaved changes. After the save offer, if it
		/// still applies, the changes were not saved, so closing is cancelled and nothing is lost.
		/// </summary>
		private void mainForm_Closing(object sender, CancelEventArgs e) {
			// With nothing unsaved, the form closes without a prompt.
			if (!ucDiagramPanel.Applies("save unsaved")) return;
			
			ucDiagramPanel.Apply("save unsaved");
			
			if (!ucDiagramPanel.Applies("save unsaved")) return;

			e.Cancel = true;
		}
		private void miExitProgram_Click(object sender, EventArgs e) {
			// Close raises Closing, so Exit goes through the same unsaved-changes check as closing
			// the window.
			Close();
		}

	    #region Inner classes
	    /// <summary>
	    /// Keeps menu item check marks and boolean settings in step in both directions. Add shows
	    /// the value and AddNot shows its negation. Binding Add and AddNot to one setting makes a
	    /// two-item radio pair, where clicking either item flips the shared value.
	    /// </summary>
	    private class BooleanMenuItemBinder {
		    /// <summary>
		    /// The current value is copied to Checked at once, and the observer registered below
		    /// keeps it in step afterwards.
		    /// </summary>
		    public void Add(MenuItem mi, BooleanObservable setting) {
			    mi.Checked = setting.Value;
			    _mi2bo[mi] = setting;
			    mi.Click += BoundMenuItem_Click;
			    MenuItemAdjuster mia = new MenuItemAdjuster(mi, setting);
			    setting.AddObserver(mia.adjustChecked);
		    }
		    /// <summary>
		    /// Mirrors Add with everything negated: the initial check mark, the click handler and
		    /// the observer method.
		    /// </summary>
		    public void AddNot(MenuItem mi, BooleanObservable setting) {
			    mi.Checked = !setting.Value;
			    _mi2bo[mi] = setting;
			    mi.Click += BoundNotMenuItem_Click;
			    MenuItemAdjuster mia = new MenuItemAdjuster(mi, setting);
			    setting.AddObserver(mia.adjustNotChecked);
		    }
		    /// <summary>
		    /// The click arrives before Checked changes, so Checked still shows the old state.
		    /// Writing its negation flips the setting, and the observer then re-checks the item
		    /// from the new value.
		    /// </summary>
		    private void BoundMenuItem_Click(object sender, EventArgs e) {
			    MenuItem mi = (MenuItem)sender;
			    ((BooleanObservable)_mi2bo[mi]).Value = !mi.Checked;
		    }
		    /// <summary>
		    /// On an inverted item Checked equals the negated value, so writing Checked back flips
		    /// the setting. For example, a value of false shows Checked true, and a click sets the
		    /// value to true, which unchecks the item.
		    /// </summary>
		    private void BoundNotMenuItem_Click(object sender, EventArgs e) {
			    MenuItem mi = (MenuItem)sender;
			    ((BooleanObservable)_mi2bo[mi]).Value = mi.Checked;
		    }
		    
		    /// <summary>
		    /// Keyed by menu item. Binding the same item again replaces its setting but adds a
		    /// second click handler.
		    /// </summary>
		    private readonly Hashtable _mi2bo = new Hashtable();
		    
		    /// <summary>
		    /// Pairs one item with one setting so that a parameterless observer knows which item to
		    /// update. One adjuster is made per binding and lives as long as the setting keeps the
		    /// observer.
		    /// </summary>
		    private class MenuItemAdjuster {
			    /// <summary>
			    /// Both references are fixed at construction, so each adjuster serves exactly one
			    /// binding.
			    /// </summary>
			    private readonly MenuItem _mi;
			    private readonly BooleanObservable _bo;
			    public MenuItemAdjuster(MenuItem mi, BooleanObservable setting) {
				    _mi = mi; _bo = setting;
			    }
			    public void adjustChecked() {
				    // Called by the setting's observer list, not by the menu item.
				    _mi.Checked = _bo.Value;
			    }
			    public void adjustNotChecked() {
				    _mi.Checked = !_bo.Value;
			    }
		    }
	    }
	    #endregion // Inner classes

    }
}
