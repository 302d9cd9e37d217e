/*
 * Opens a PNML document at startup through cpOpener and shows its content in a diagram viewer,
 * with three check boxes that switch the viewer's auto-zoom, auto-center and auto-scroll.
 * InitializeComponent builds the controls and wires the handlers. MainForm_Load then runs the open
 * step, quits if no PNMLDocument comes back, and copies the box states into the viewer. Each
 * CheckedChanged handler pushes its box's state straight to the matching viewer property.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using BririBex;
using UI = BririBex.UserControls;
using PNML;

namespace PnmlViewerPlus
{
	/// <summary>
	/// Displays a PNML document.
	/// </summary>
   	public class MainForm : System.Windows.Forms.Form
	{
		#region Form designer
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		private BririBex.UserControls.DiagramStencilViewer ucDiagramStencilViewer;
		private System.Windows.Forms.CheckBox cbAutoCenter;
		private System.Windows.Forms.CheckBox cbAutoZoom;
		private System.Windows.Forms.GroupBox gbConfig;
		private System.Windows.Forms.GroupBox gbDiagram;
		private System.Windows.Forms.CheckBox cbAutoScroll;
		private BririBex.PNMLOpener cpOpener;

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		public static void Main() 
		{
			System.Windows.Forms.Application.Run(new MainForm());
		}
		
		public MainForm()
		{
			//
			// required for form designer
			//
			InitializeComponent();
		}
		/// <summary>
		/// @override Dispose
		/// </summary>
		protected override void Dispose(bool disposing) 
		{
			if (disposing)
				if (components != null) 
					components.Dispose();
			
			base.Dispose(disposing);
		}
		

		void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof (MainForm));
			this.ucDiagramStencilViewer = new BririBex.UserControls.DiagramStencilViewer();
			this.cpOpener = new BririBex.PNMLOpener(this.components);
			this.cbAutoCenter = new System.Windows.Forms.CheckBox();
			this.cbAutoZoom = new System.Windows.Forms.CheckBox();
			this.gbConfig = new System.Windows.Forms.GroupBox();
			this.cbAutoScroll = new System.Windows.Forms.CheckBox();
			this.gbDiagram = new System.Windows.Forms.GroupBox();
			this.gbConfig.SuspendLayout();
			this.gbDiagram.SuspendLayout();
			this.SuspendLayout();
			// 
			// ucDiagramStencilViewer
			// 
			((BririBex.UserControls.DiagramViewer)(this.ucDiagramStencilViewer)).AutoCenter = false;
			((BririBex.UserControls.DiagramViewer)(this.ucDiagramStencilViewer)).AutoZoom = false;
			((System.Windows.Forms.ScrollableControl)(this.ucDiagramStencilViewer)).AutoScroll = true;
			((System.Windows.Forms.Control)(this.ucDiagramStencilViewer)).BackColor = System.Drawing.SystemColors.ControlLightLight;
			((BririBex.UserControls.DiagramViewer)(this.ucDiagramStencilViewer)).DiagramScale = 1F;
			((System.Windows.Forms.Control)(this.ucDiagramStencilViewer)).Dock = System.Windows.Forms.DockStyle.Fill;
			((System.Windows.Forms.Control)(this.ucDiagramStencilViewer)).ForeColor = System.Drawing.SystemColors.Control;
			((BririBex.UserControls.DiagramViewer)(this.ucDiagramStencilViewer)).GridLineWidth = 0;
			((BririBex.UserControls.DiagramViewer)(this.ucDiagramStencilViewer)).GridOffset = new System.Drawing.Size(0, 0);
			((BririBex.UserControls.DiagramViewer)(this.ucDiagramStencilViewer)).GridSize = new System.Drawing.Size(0, 0);
			((BririBex.UserControls.DiagramViewer)(this.ucDiagramStencilViewer)).GridVisible = false;
			((BririBex.UserControls.DiagramViewer)(this.ucDiagramStencilViewer)).InUmlAdMode = false;
			((BririBex.UserControls.DiagramViewer)(this.ucDiagramStencilViewer)).LeftTopAsPnml = ((System.Drawing.PointF)(resources.GetObject("ucDiagramStencilViewer.LeftTopAsPnml")));
			((System.Windows.Forms.Control)(this.ucDiagramStencilViewer)).Location = new System.Drawing.Point(3, 16);
			((System.Windows.Forms.Control)(this.ucDiagramStencilViewer)).Name = "ucDiagramStencilViewer";
			((BririBex.UserControls.DiagramViewer)(this.ucDiagramStencilViewer)).SelectionColor = System.Drawing.Color.Blue;
			((System.Windows.Forms.Control)(this.ucDiagramStencilViewer)).Size = new System.Drawing.Size(254, 191);
			((System.Windows.Forms.Control)(this.ucDiagramStencilViewer)).TabIndex = 0;
			// 
			// cbAutoCenter
			// 
			this.cbAutoCenter.AutoSize = true;
			this.cbAutoCenter.Location = new System.Drawing.Point(12, 19);
			this.cbAutoCenter.Name = "cbAutoCenter";
			this.cbAutoCenter.Size = new System.Drawing.Size(120, 17);
			this.cbAutoCenter.TabIndex = 1;
			this.cbAutoCenter.Text = "center automatically";
			this.cbAutoCenter.UseVisualStyleBackColor = true;
			this.cbAutoCenter.CheckedChanged += new System.EventHandler(this.cbAutoCenter_CheckedChanged);
			// 
			// cbAutoZoom
			// 
			this.cbAutoZoom.AutoSize = true;
			this.cbAutoZoom.Location = new System.Drawing.Point(12, 36);
			this.cbAutoZoom.Name = "cbAutoZoom";
			this.cbAutoZoom.Size = new System.Drawing.Size(98, 17);
			this.cbAutoZoom.TabIndex = 3;
			this.cbAutoZoom.Text = "fit automatically";
			this.cbAutoZoom.UseVisualStyleBackColor = true;
			this.cbAutoZoom.CheckedChanged += new System.EventHandler(this.cbAutoZoom_CheckedChanged);
			// 
			// gbConfig
			// 
			this.gbConfig.Controls.Add(this.cbAutoScroll);
			this.gbConfig.Controls.Add(this.cbAutoZoom);
			this.gbConfig.Controls.Add(this.cbAutoCenter);
			this.gbConfig.Dock = System.Windows.Forms.DockStyle.Top;
			this.gbConfig.Location = new System.Drawing.Point(0, 0);
			this.gbConfig.Name = "gbConfig";
			this.gbConfig.Size = new System.Drawing.Size(260, 79);
			this.gbConfig.TabIndex = 4;
			this.gbConfig.TabStop = false;
			this.gbConfig.Text = "configuration";
			// 
			// cbAutoScroll
			// 
			this.cbAutoScroll.AutoSize = true;
			this.cbAutoScroll.Location = new System.Drawing.Point(12, 53);
			this.cbAutoScroll.Name = "cbAutoScroll";
			this.cbAutoScroll.Size = new System.Drawing.Size(91, 17);
			this.cbAutoScroll.TabIndex = 4;
			this.cbAutoScroll.Text = "add scrollbars";
			this.cbAutoScroll.UseVisualStyleBackColor = true;
			this.cbAutoScroll.CheckedChanged += new System.EventHandler(this.cbAutoScroll_CheckedChanged);
			// 
			// gbDiagram
			// 
			this.gbDiagram.Controls.Add(this.ucDiagramStencilViewer);
			this.gbDiagram.Dock = System.Windows.Forms.DockStyle.Fill;
			this.gbDiagram.Location = new System.Drawing.Point(0, 79);
			this.gbDiagram.Name = "gbDiagram";
			this.gbDiagram.Size = new System.Drawing.Size(260, 210);
			this.gbDiagram.TabIndex = 5;
			this.gbDiagram.TabStop = false;
			this.gbDiagram.Text = "diagram";
			// 
			// MainForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(260, 289);
			this.Controls.Add(this.gbDiagram);
			this.Controls.Add(this.gbConfig);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "MainForm";
			this.Text = "Petri net viewer";
			this.Load += new System.EventHandler(this.MainForm_Load);
			this.gbConfig.ResumeLayout(false);
			this.gbConfig.PerformLayout();
			this.gbDiagram.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void MainForm_Load(object sender, System.EventArgs e)
		{
			// The result is cast with as, so a null return and a result of another type both give
			// null here.
			PNMLDocument document = cpOpener.Open("", true, true) as PNMLDocument;
			if (document == null)
			{
				// With no document there is nothing to show, so the application is told to exit.
				// The return keeps the rest of Load from using the null document.
				Application.Exit();
				return;
			} //if
			this.Text = "Petri net viewer - " + document.FilePath;
			ucDiagramStencilViewer.Initialize(document.ContentAsSelection);
			ucDiagramStencilViewer.AutoZoom = cbAutoZoom.Checked;
			ucDiagramStencilViewer.AutoCenter = cbAutoCenter.Checked;
			// This replaces the designer's AutoScroll = true on the viewer with the box's state,
			// which is unchecked at startup, so scrollbars start off.
			ucDiagramStencilViewer.AutoScroll = cbAutoScroll.Checked;
		} //MainForm_Load

		private void cbAutoZoom_CheckedChanged(object sender, System.EventArgs e)
		{
			ucDiagramStencilViewer.AutoZoom = cbAutoZoom.Checked;
		}

		private void cbAutoCenter_CheckedChanged(object sender, System.EventArgs e)
		{
			ucDiagramStencilViewer.AutoCenter = cbAutoCenter.Checked;
		}

		private void cbAutoScroll_CheckedChanged(object sender, System.EventArgs e)
		{
			ucDiagramStencilViewer.AutoScroll = cbAutoScroll.Checked;
		}//cbAutoScroll_CheckedChanged

	} // class MainForm

} // namespace PnmlViewerPlus
