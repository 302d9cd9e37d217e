/*
 * Builds the main command strip: file, edit, manual-game, auto-game and zoom bars, plus a zoom
 * percentage box laid over the zoom bar. SetCommands gives all five bars the same enable, running
 * and apply callbacks. ReflectModeChange shows only the bars that fit the current interface mode.
 * Once SetDropDownMenu supplies a ZoomContextMenu, the box and that menu's zoom value are kept in
 * step both ways, with the box showing percent and the zoom holding a factor. ZoomSelector is a
 * small icon whose context menu is a ZoomContextMenu, and UseZoom hands that menu its zoom value.
 */
namespace Velvonix.UserControls {
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;

	using BaseControls;
	using PNML;
	using PNMLIO;
	using PNMLManagers;
	using PNMLModifiers;
	using PNMLUtilities;
	using Drawing;

	/// <summary>
	/// command bar for Velvonix, including a dropdown menu
	/// </summary>
	public class VelvonixCommandBars : System.Windows.Forms.UserControl {

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		private Velvonix.UserControls.ManualGameCommandBar tbrManualGame;
		private Velvonix.UserControls.AutoGameCommandBar tbrAutoGame;
		private Velvonix.UserControls.EditCommandBar tbrEdit;
		private Velvonix.UserControls.FileCommandBar tbrFile;
		private Velvonix.UserControls.ZoomCommandBar tbrZoom;
		private BaseControls.CorrectingDoubleTextBox tbZoomPercentage;
		private System.Windows.Forms.Label lbPercentage;
		/// <summary>
		/// Stays null until SetDropDownMenu is called; until then setPercentage and edits in the
		/// zoom box do nothing.
		/// </summary>
		private ZoomContextMenu _zoomMenu;
		public VelvonixCommandBars() {
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if ( disposing ) {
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
			this.components = new System.ComponentModel.Container();
			this.tbrFile = new Velvonix.UserControls.FileCommandBar();
			this.tbrEdit = new Velvonix.UserControls.EditCommandBar();
			this.tbrManualGame = new Velvonix.UserControls.ManualGameCommandBar();
			this.tbrAutoGame = new Velvonix.UserControls.AutoGameCommandBar();
			this.tbrZoom = new Velvonix.UserControls.ZoomCommandBar();
			this.tbZoomPercentage = new BaseControls.CorrectingDoubleTextBox();
			this.lbPercentage = new System.Windows.Forms.Label();
			this.SuspendLayout();
			//
			// tbrFile
			//
			this.tbrFile.AutoSize = false;
			this.tbrFile.Cursor = System.Windows.Forms.Cursors.Hand;
			this.tbrFile.Divider = false;
			this.tbrFile.Dock = System.Windows.Forms.DockStyle.None;
			this.tbrFile.DropDownArrows = true;
			this.tbrFile.Location = new System.Drawing.Point(0, 0);
			this.tbrFile.Name = "tbrFile";
			this.tbrFile.ShowToolTips = true;
			this.tbrFile.Size = new System.Drawing.Size(76, 24);
			this.tbrFile.TabIndex = 1;
			this.tbrFile.Wrappable = false;
			//
			// tbrEdit
			//
			this.tbrEdit.AutoSize = false;
			this.tbrEdit.Cursor = System.Windows.Forms.Cursors.Hand;
			this.tbrEdit.Divider = false;
			this.tbrEdit.Dock = System.Windows.Forms.DockStyle.None;
			this.tbrEdit.DropDownArrows = true;
			this.tbrEdit.Location = new System.Drawing.Point(76, 0);
			this.tbrEdit.Name = "tbrEdit";
			this.tbrEdit.ShowToolTips = true;
			this.tbrEdit.Size = new System.Drawing.Size(396, 24);
			this.tbrEdit.TabIndex = 2;
			this.tbrEdit.Wrappable = false;
			//
			// tbrManualGame
			//
			this.tbrManualGame.AutoSize = false;
			this.tbrManualGame.Cursor = System.Windows.Forms.Cursors.Hand;
			this.tbrManualGame.Divider = false;
			this.tbrManualGame.Dock = System.Windows.Forms.DockStyle.None;
			this.tbrManualGame.DropDownArrows = true;
			this.tbrManualGame.Location = new System.Drawing.Point(0, 0);
			this.tbrManualGame.Name = "tbrManualGame";
			this.tbrManualGame.ShowToolTips = true;
			this.tbrManualGame.Size = new System.Drawing.Size(100, 24);
			this.tbrManualGame.TabIndex = 3;
			this.tbrManualGame.Wrappable = false;
			//
			// tbrAutoGame
			//
			this.tbrAutoGame.AutoSize = false;
			this.tbrAutoGame.Cursor = System.Windows.Forms.Cursors.Hand;
			this.tbrAutoGame.Divider = false;
			this.tbrAutoGame.Dock = System.Windows.Forms.DockStyle.None;
			this.tbrAutoGame.DropDownArrows = true;
			this.tbrAutoGame.Location = new System.Drawing.Point(0, 0);
			this.tbrAutoGame.Name = "tbrAutoGame";
			this.tbrAutoGame.ShowToolTips = true;
			this.tbrAutoGame.Size = new System.Drawing.Size(76, 24);
			this.tbrAutoGame.TabIndex = 4;
			this.tbrAutoGame.Wrappable = false;
			//
			// tbrZoom
			//
			this.tbrZoom.AutoSize = false;
			this.tbrZoom.Cursor = System.Windows.Forms.Cursors.Hand;
			this.tbrZoom.Divider = false;
			this.tbrZoom.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.tbrZoom.Dock = System.Windows.Forms.DockStyle.None;
			this.tbrZoom.DropDownArrows = true;
			this.tbrZoom.Location = new System.Drawing.Point(661, 0);
			this.tbrZoom.Name = "tbrZoom";
			this.tbrZoom.ShowToolTips = true;
			this.tbrZoom.Size = new System.Drawing.Size(139, 24);
			this.tbrZoom.TabIndex = 5;
			this.tbrZoom.Wrappable = false;
			//
			// tbZoomPercentage
			//
			this.tbZoomPercentage.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.tbZoomPercentage.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.tbZoomPercentage.ForeColor = System.Drawing.SystemColors.WindowText;
			this.tbZoomPercentage.Location = new System.Drawing.Point(706, 0);
			this.tbZoomPercentage.Name = "tbZoomPercentage";
			this.tbZoomPercentage.Size = new System.Drawing.Size(36, 21);
			this.tbZoomPercentage.TabIndex = 6;
			this.tbZoomPercentage.Text = "0";
			this.tbZoomPercentage.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.tbZoomPercentage.Value = 0;
			this.tbZoomPercentage.WordWrap = false;
			this.tbZoomPercentage.TextChanged += new System.EventHandler(this.tbZoomPercentage_TextChanged);
			//
			// lbPercentage
			//
			this.lbPercentage.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lbPercentage.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lbPercentage.Location = new System.Drawing.Point(739, 1);
			this.lbPercentage.Name = "lbPercentage";
			this.lbPercentage.Size = new System.Drawing.Size(20, 19);
			this.lbPercentage.TabIndex = 7;
			this.lbPercentage.Text = "%";
			this.lbPercentage.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			//
			// VelvonixCommandBars
			//
			this.Controls.Add(this.tbrAutoGame);
			this.Controls.Add(this.tbrManualGame);
			this.Controls.Add(this.tbrEdit);
			this.Controls.Add(this.tbrFile);
			this.Controls.Add(this.tbZoomPercentage);
			this.Controls.Add(this.lbPercentage);
			this.Controls.Add(this.tbrZoom);
			this.Name = "VelvonixCommandBars";
			this.Size = new System.Drawing.Size(800, 24);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// Toolbar buttons keep their size when the window is scaled to its font, so the bars and
		/// the zoom box laid over the zoom bar's buttons keep theirs too.
		/// </summary>
		protected override void ScaleCore(float dx, float dy) {}

		/// <summary>
		/// Share commands with all command bars
		/// </summary>
		public void SetCommands(
			CommandBar.CommandTester enabler,
			CommandBar.CommandTester executing,
			CommandBar.CommandApplier applier) {
			// The same five bars are listed in OnInvalidated, so a bar added to this control must
			// go into both arrays.
			CommandBar []bars = new CommandBar [] {
			                                      	tbrFile,
			                                      	tbrEdit, tbrManualGame, tbrAutoGame,
			                                      	tbrZoom
			                                      };
			foreach ( CommandBar bar in bars) bar.SetCommands(enabler,executing,applier);
		}
		/// <summary>
		///                      == methods for ZoomContextMenu ==
		/// </summary>
		public void SetDropDownMenu(ZoomContextMenu m) {
			_zoomMenu = m;
			tbrZoom.SetDropDownMenu(m);
			// Registering the observer keeps the box in step with later zoom changes, and the
			// direct call that follows shows the current zoom at once.
			m.Zoom.AddObserver(new ObserverDelegate(setPercentage));
			setPercentage();
		}
		private void setPercentage() {
			if (_zoomMenu == null) return;
			// The zoom is a factor and the box shows percent: a zoom of 0.75 appears as 75.
			tbZoomPercentage.Value = ((IDoubleDefinable)_zoomMenu.Zoom).Value*100;
		}
		public void ReflectModeChange(InterfaceMode mode) {
			// The zoom bar is not touched here and so stays visible in every mode; a mode other
			// than these three hides all four bars.
			this.tbrFile.Visible = (mode == InterfaceMode.editing);
			this.tbrEdit.Visible = (mode == InterfaceMode.editing);
			this.tbrManualGame.Visible = (mode == InterfaceMode.handGaming);
			this.tbrAutoGame.Visible = (mode == InterfaceMode.autoGaming);
		}
		/// <summary>
		/// call updates on the visible toolbars when the window gets full redrawn
		/// </summary>
		protected override void OnInvalidated(InvalidateEventArgs e) {
			CommandBar []bars = new CommandBar [] {
			                                      	tbrFile,
			                                      	tbrEdit, tbrManualGame, tbrAutoGame,
			                                      	tbrZoom
			                                      };
			// Hidden bars are skipped, so only the shown ones refresh.
			foreach(CommandBar bar in bars) if (bar.Visible) bar.Invalidate();
			base.OnInvalidated (e);
		}

		private void tbZoomPercentage_TextChanged(object sender, System.EventArgs e) {
			// The typed percent becomes a factor, so entering 250 sets the zoom to 2.5.
			if (_zoomMenu == null) return;
			((IDoubleDefinable)_zoomMenu.Zoom).Value = tbZoomPercentage.Value/100.0;
		}

	}
	/// <summary>
	/// dropdown menu for the zoom button
	/// This is an old UserControl reused in the new menu.
	/// </summary>
	public class ZoomSelector : System.Windows.Forms.UserControl {

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		public Velvonix.UserControls.ZoomContextMenu CmZoomValues;
		private System.Windows.Forms.PictureBox pbMagnGlass;

		public ZoomSelector() {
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
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ZoomSelector));
			this.CmZoomValues = new Velvonix.UserControls.ZoomContextMenu(this.components);
			this.pbMagnGlass = new System.Windows.Forms.PictureBox();
			this.SuspendLayout();
			//
			// pbMagnGlass
			//
			this.pbMagnGlass.ContextMenu = this.CmZoomValues;
			this.pbMagnGlass.Image = ((System.Drawing.Image)(resources.GetObject("pbMagnGlass.Image")));
			this.pbMagnGlass.Location = new System.Drawing.Point(0, 0);
			this.pbMagnGlass.Name = "pbMagnGlass";
			this.pbMagnGlass.Size = new System.Drawing.Size(16, 16);
			this.pbMagnGlass.TabIndex = 1;
			this.pbMagnGlass.TabStop = false;
			//
			// ZoomSelector
			//
			this.Controls.Add(this.pbMagnGlass);
			this.Name = "ZoomSelector";
			this.Size = new System.Drawing.Size(16, 16);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The given zoom goes straight to the menu behind the magnifier icon.
		/// </summary>
		public void UseZoom(IDoubleObservable zoom) {
			CmZoomValues.Zoom = zoom;
		}
	}
}
