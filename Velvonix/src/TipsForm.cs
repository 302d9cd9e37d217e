/*
 * Shows a small always-on-top dialog that cycles through a fixed list of usage tips for the net
 * editor. Each time the form becomes visible, it loads the startup preference into the checkbox
 * and shows the next tip. The Next button advances the same counter, so tips carry on across
 * showings. Close only hides the form, so the instance and its place in the list are kept for
 * reuse.
 */
namespace Velvonix
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;

	public class TipsForm  : Form
	{
		private System.ComponentModel.Container components;
		private Button btnClose;
		private CheckBox cbShowOnStartup;
		private TextBox tbTip;
		private Button btnNext;
		private readonly string[] _tips={
			"In edit mode, you can connect two nodes by clicking on one, then holding down the Alt key while clicking on the other.",
			"In edit mode, putting a node on top of another of the same type will fuse them together, unless this is disabled in the Options menu.",
			"In edit mode, you can copy a selection by holding Ctrl, then dragging it away.",
			"In edit mode, you can extend the selection with a new \"frontier\" by holding Alt, then dragging it away.",
			"In edit mode, you can open a file by dragging it onto the editing canvas.",
			"You can jump up from within a subnet by double-clicking on a pin (place reference).",
			"To find errors in a model, it often suffices to put tokens in places, then going to automated mode and starting a run, and seeing whether the run halts unexpectedly or tokens start to pile up unexpectedly.",
			"Automatic simulation reports are only displayed for nets with yellow places.  Often reporting can easily be added to an existing net: add two new transitions connected by a place and make that place yellow.  Add outputs arcs from the first transition to provide the rest of the net with initial tokens, and input arcs to the second transition to consume the final tokens from the net.",
			"You can send more tips to support@tipsdesk.example. We're very pleased!"
		};
		public TipsForm()
		{
			InitializeComponent();
		}
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null) components.Dispose();
			base.Dispose(disposing);
		}
		#region Windows Form Designer generated code
		/// <summary>
		/// Enter triggers Next through AcceptButton and Escape triggers Close through CancelButton;
		/// the tip box is read-only and borderless so it reads like a label.
		/// </summary>
		private void InitializeComponent() {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TipsForm));
			this.btnClose = new System.Windows.Forms.Button();
			this.cbShowOnStartup = new System.Windows.Forms.CheckBox();
			this.tbTip = new System.Windows.Forms.TextBox();
			this.btnNext = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// btnClose
			// 
			this.btnClose.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Location = new System.Drawing.Point(216, 128);
			this.btnClose.Name = "btnClose";
			this.btnClose.Size = new System.Drawing.Size(75, 23);
			this.btnClose.TabIndex = 0;
			this.btnClose.Text = "Close";
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			// 
			// cbShowOnStartup
			// 
			this.cbShowOnStartup.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.cbShowOnStartup.Location = new System.Drawing.Point(8, 128);
			this.cbShowOnStartup.Name = "cbShowOnStartup";
			this.cbShowOnStartup.Size = new System.Drawing.Size(128, 24);
			this.cbShowOnStartup.TabIndex = 1;
			this.cbShowOnStartup.Text = "Show tips on startup";
			this.cbShowOnStartup.CheckedChanged += new System.EventHandler(this.cbShowOnStartup_CheckedChanged);
			// 
			// tbTip
			// 
			this.tbTip.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.tbTip.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.tbTip.Cursor = System.Windows.Forms.Cursors.Default;
			this.tbTip.Location = new System.Drawing.Point(8, 8);
			this.tbTip.Multiline = true;
			this.tbTip.Name = "tbTip";
			this.tbTip.ReadOnly = true;
			this.tbTip.Size = new System.Drawing.Size(280, 112);
			this.tbTip.TabIndex = 2;
			// 
			// btnNext
			// 
			this.btnNext.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.btnNext.Location = new System.Drawing.Point(136, 128);
			this.btnNext.Name = "btnNext";
			this.btnNext.Size = new System.Drawing.Size(75, 23);
			this.btnNext.TabIndex = 3;
			this.btnNext.Text = "Next tip";
			this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
			// 
			// TipsForm
			// 
			this.AcceptButton = this.btnNext;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(296, 157);
			this.Controls.Add(this.btnNext);
			this.Controls.Add(this.tbTip);
			this.Controls.Add(this.cbShowOnStartup);
			this.Controls.Add(this.btnClose);
			this.Cursor = System.Windows.Forms.Cursors.Default;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "TipsForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Did you know ...";
			this.TopMost = true;
			this.VisibleChanged += new System.EventHandler(this.TipsForm_VisibleChanged);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		/// <summary>
		/// Index of the tip the next getNextTip call shows; it survives hiding because the form is
		/// never closed.
		/// </summary>
		private int getNextTip_tipNr=0;
		private void getNextTip()
		{ tbTip.Text=_tips[getNextTip_tipNr];
		  getNextTip_tipNr=(getNextTip_tipNr+1 ) % (_tips.Length-1);
		}

		private void btnNext_Click(object sender, System.EventArgs e)
		{ getNextTip();
		}

		/// <summary>
		/// Hiding rather than closing keeps the counter, so the next showing continues with the
		/// following tip.
		/// </summary>
		private void btnClose_Click(object sender, System.EventArgs e)
		{ this.Hide(); 
		}

		private void TipsForm_VisibleChanged(object sender, System.EventArgs e)
		{ if (this.Visible)
			{ cbShowOnStartup.Checked=Globals.General.Settings.showTipsOnStartup.Value;
			  getNextTip();
			}
		}

		private void cbShowOnStartup_CheckedChanged(object sender, System.EventArgs e)
		{ Globals.General.Settings.showTipsOnStartup.Value=cbShowOnStartup.Checked;
		}

	}
}
