/*
 * A Windows Forms dialog that edits an arc's advanced properties. On load it picks a group from
 * the arc's full type string and fills it from the arc. Store-type arcs get four access-mode
 * checkboxes, one for each of the letters C, R, U and D. Directed-channel arcs get counts of
 * consumed and produced tokens. Any other arc hides the Advanced tab. Either group can be edited
 * only when the subject is a PNMLTransPlaceArc, and commit writes the values back before calling
 * the base commit.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;
using System.Text;

namespace Velvonix
{
	/// <summary>
	/// for updating arc (in) place transition net properties
	/// </summary>
	public class arcProperties : PNMLObjectPropertyForm
	{
		private System.Windows.Forms.CheckBox arcD;
		private System.Windows.Forms.CheckBox arcR;
		private System.Windows.Forms.CheckBox arcC;
		private System.Windows.Forms.CheckBox arcU;
		private System.Windows.Forms.TabPage tpAdvanced;
		private System.Windows.Forms.GroupBox gbStoreArcType;
		private System.Windows.Forms.GroupBox gbTokenFlow;
		private System.Windows.Forms.NumericUpDown nudTokensConsumed;
		private System.Windows.Forms.NumericUpDown nudTokensProduced;
		private System.Windows.Forms.Label lbTokensConsumed;
		private System.Windows.Forms.Label lbTokensProduced;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Create a form for editing arc properties.
		/// </summary>
		public arcProperties()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(arcProperties));
			this.arcD = new System.Windows.Forms.CheckBox();
			this.arcR = new System.Windows.Forms.CheckBox();
			this.arcC = new System.Windows.Forms.CheckBox();
			this.arcU = new System.Windows.Forms.CheckBox();
			this.tpAdvanced = new System.Windows.Forms.TabPage();
			this.gbTokenFlow = new System.Windows.Forms.GroupBox();
			this.nudTokensProduced = new System.Windows.Forms.NumericUpDown();
			this.nudTokensConsumed = new System.Windows.Forms.NumericUpDown();
			this.lbTokensConsumed = new System.Windows.Forms.Label();
			this.lbTokensProduced = new System.Windows.Forms.Label();
			this.gbStoreArcType = new System.Windows.Forms.GroupBox();
			this.tcPropertyCategories.SuspendLayout();
			this.tpAdvanced.SuspendLayout();
			this.gbTokenFlow.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.nudTokensProduced)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.nudTokensConsumed)).BeginInit();
			this.gbStoreArcType.SuspendLayout();
			this.SuspendLayout();
			// 
			// tcPropertyCategories
			// 
			this.tcPropertyCategories.Controls.Add(this.tpAdvanced);
			this.tcPropertyCategories.Controls.SetChildIndex(this.tpAdvanced, 0);
			// 
			// arcD
			// 
			this.arcD.Location = new System.Drawing.Point(24, 96);
			this.arcD.Name = "arcD";
			this.arcD.Size = new System.Drawing.Size(72, 24);
			this.arcD.TabIndex = 15;
			this.arcD.Text = "Delete";
			// 
			// arcR
			// 
			this.arcR.Location = new System.Drawing.Point(24, 48);
			this.arcR.Name = "arcR";
			this.arcR.Size = new System.Drawing.Size(72, 24);
			this.arcR.TabIndex = 1;
			this.arcR.Text = "Read";
			// 
			// arcC
			// 
			this.arcC.Location = new System.Drawing.Point(24, 24);
			this.arcC.Name = "arcC";
			this.arcC.Size = new System.Drawing.Size(80, 24);
			this.arcC.TabIndex = 0;
			this.arcC.Text = "Create";
			// 
			// arcU
			// 
			this.arcU.Location = new System.Drawing.Point(24, 72);
			this.arcU.Name = "arcU";
			this.arcU.Size = new System.Drawing.Size(80, 24);
			this.arcU.TabIndex = 14;
			this.arcU.Text = "Update";
			// 
			// tpAdvanced
			// 
			this.tpAdvanced.Controls.Add(this.gbTokenFlow);
			this.tpAdvanced.Controls.Add(this.gbStoreArcType);
			this.tpAdvanced.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.tpAdvanced.Location = new System.Drawing.Point(4, 25);
			this.tpAdvanced.Name = "tpAdvanced";
			this.tpAdvanced.Size = new System.Drawing.Size(368, 303);
			this.tpAdvanced.TabIndex = 1;
			this.tpAdvanced.Text = "Advanced";
			this.tpAdvanced.Visible = false;
			// 
			// gbTokenFlow
			// 
			this.gbTokenFlow.Controls.Add(this.nudTokensProduced);
			this.gbTokenFlow.Controls.Add(this.nudTokensConsumed);
			this.gbTokenFlow.Controls.Add(this.lbTokensConsumed);
			this.gbTokenFlow.Controls.Add(this.lbTokensProduced);
			this.gbTokenFlow.ForeColor = System.Drawing.SystemColors.ControlText;
			this.gbTokenFlow.Location = new System.Drawing.Point(8, 8);
			this.gbTokenFlow.Name = "gbTokenFlow";
			this.gbTokenFlow.Size = new System.Drawing.Size(184, 136);
			this.gbTokenFlow.TabIndex = 21;
			this.gbTokenFlow.TabStop = false;
			this.gbTokenFlow.Text = "token flow";
			// 
			// nudTokensProduced
			// 
			this.nudTokensProduced.Location = new System.Drawing.Point(72, 75);
			this.nudTokensProduced.Maximum = new System.Decimal(new int[] {
            2147483647,
            0,
            0,
            0});
			this.nudTokensProduced.Name = "nudTokensProduced";
			this.nudTokensProduced.Size = new System.Drawing.Size(56, 20);
			this.nudTokensProduced.TabIndex = 1;
			this.nudTokensProduced.ValueChanged += new System.EventHandler(this.nudTokensProduced_ValueChanged);
			// 
			// nudTokensConsumed
			// 
			this.nudTokensConsumed.Location = new System.Drawing.Point(72, 35);
			this.nudTokensConsumed.Maximum = new System.Decimal(new int[] {
            2147483647,
            0,
            0,
            0});
			this.nudTokensConsumed.Name = "nudTokensConsumed";
			this.nudTokensConsumed.Size = new System.Drawing.Size(56, 20);
			this.nudTokensConsumed.TabIndex = 0;
			this.nudTokensConsumed.ValueChanged += new System.EventHandler(this.nudTokensConsumed_ValueChanged);
			// 
			// lbTokensConsumed
			// 
			this.lbTokensConsumed.Location = new System.Drawing.Point(16, 32);
			this.lbTokensConsumed.Name = "lbTokensConsumed";
			this.lbTokensConsumed.Size = new System.Drawing.Size(160, 23);
			this.lbTokensConsumed.TabIndex = 22;
			this.lbTokensConsumed.Text = "consumes                       tokens";
			this.lbTokensConsumed.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lbTokensProduced
			// 
			this.lbTokensProduced.Location = new System.Drawing.Point(16, 72);
			this.lbTokensProduced.Name = "lbTokensProduced";
			this.lbTokensProduced.Size = new System.Drawing.Size(160, 23);
			this.lbTokensProduced.TabIndex = 23;
			this.lbTokensProduced.Text = " produces                       tokens";
			this.lbTokensProduced.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// gbStoreArcType
			// 
			this.gbStoreArcType.Controls.Add(this.arcU);
			this.gbStoreArcType.Controls.Add(this.arcC);
			this.gbStoreArcType.Controls.Add(this.arcD);
			this.gbStoreArcType.Controls.Add(this.arcR);
			this.gbStoreArcType.Location = new System.Drawing.Point(8, 8);
			this.gbStoreArcType.Name = "gbStoreArcType";
			this.gbStoreArcType.Size = new System.Drawing.Size(184, 136);
			this.gbStoreArcType.TabIndex = 20;
			this.gbStoreArcType.TabStop = false;
			this.gbStoreArcType.Text = "store access mode(s)";
			// 
			// arcProperties
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(392, 373);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "arcProperties";
			this.Load += new System.EventHandler(this.properties_Load);
			this.tcPropertyCategories.ResumeLayout(false);
			this.tpAdvanced.ResumeLayout(false);
			this.gbTokenFlow.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.nudTokensProduced)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.nudTokensConsumed)).EndInit();
			this.gbStoreArcType.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
		/// <summary>
		/// Yields Subject as a PNMLArc, or null when Subject is null or of another type.
		/// </summary>
		PNML.PNMLArc mySubject
		{
			get
			{
				if (this.Subject == null) return null;
				if (this.Subject is PNML.PNMLArc) return (PNML.PNMLArc)this.Subject;
				return null;
			}
		}
		private void properties_Load(object sender, System.EventArgs e)
		{
			if (PNML.PNMLTransPlaceArc.IsStoreType(mySubject.FullType))
			{
				gbStoreArcType.Visible = true;
				gbTokenFlow.Visible = false;
				string type = mySubject.FullType;
				// A box is checked when its letter appears anywhere in the type string, so "CR"
				// checks Create and Read.
				arcC.Checked = type.IndexOf("C") > -1;
				arcR.Checked = type.IndexOf("R") > -1;
				arcU.Checked = type.IndexOf("U") > -1;
				arcD.Checked = type.IndexOf("D") > -1;
				// The boxes are shown for every store arc but can be edited only on a
				// PNMLTransPlaceArc.
				bool transplace = (this.Subject is PNML.PNMLTransPlaceArc);
				foreach (CheckBox cb in new CheckBox[] { arcC, arcR, arcU, arcD })
				{
					cb.Enabled = transplace;
				}
			}
			else if (PNML.PNMLTransPlaceArc.IsDirectedChannelType(mySubject.FullType))
			{
				gbStoreArcType.Visible = false;
				gbTokenFlow.Visible = true;
				// Setting Value raises ValueChanged only when the value differs, and it throws if
				// the value lies outside 0 to Int32.MaxValue.
				nudTokensConsumed.Value = (decimal)mySubject.NrTokensConsumed;
				nudTokensProduced.Value = (decimal)mySubject.NrTokensProduced;
				bool transplace = (this.Subject is PNML.PNMLTransPlaceArc);
				foreach (NumericUpDown nub in new NumericUpDown[] { nudTokensConsumed, nudTokensProduced })
				{
					nub.Enabled = transplace;
				}
			}
			else
			{
				gbStoreArcType.Visible = false;
				gbTokenFlow.Visible = false;
				// Asks tcPropertyCategories to hide the Advanced tab, since neither group applies.
				tcPropertyCategories.SetIsVisible(tpAdvanced, false);
			}
		}

		protected override void commit()
		{
			if (PNML.PNMLTransPlaceArc.IsStoreType(mySubject.FullType))
			{
				// Letters are rebuilt in the fixed order C, R, U, D whatever order the type had;
				// with no box checked the type becomes an empty string.
				StringBuilder sb = new StringBuilder("");
				if (arcC.Checked) sb.Append("C");
				if (arcR.Checked) sb.Append("R");
				if (arcU.Checked) sb.Append("U");
				if (arcD.Checked) sb.Append("D");
				// Other arc kinds had disabled boxes, so nothing is written for them.
				if (mySubject is PNML.PNMLTransPlaceArc)
				{
					PNML.PNMLTransPlaceArc ta = (PNML.PNMLTransPlaceArc)mySubject;
					ta.SetFullType(sb.ToString());
				}
			}
			else if (this.Subject is PNML.PNMLTransPlaceArc
				&& PNML.PNMLTransPlaceArc.IsDirectedChannelType(mySubject.FullType))
			{
				PNML.PNMLTransPlaceArc ta = (PNML.PNMLTransPlaceArc)this.Subject;
				// Convert.ToInt32 rounds the decimal, and the control's 0 to Int32.MaxValue range
				// keeps the result within int.
				ta.SetNrTokensConsumed(System.Convert.ToInt32(nudTokensConsumed.Value));
				ta.SetNrTokensProduced(System.Convert.ToInt32(nudTokensProduced.Value));
			}
			// The base commit runs after the arc-specific values are applied.
			base.commit();
		}

		#region value control
		private void nudTokensProduced_ValueChanged(object sender, System.EventArgs e)
		{
			// If lowering produced makes the sum 0, produced snaps back to 1. Reassigning
			// re-raises the event with a sum of 1, so it does not loop.
			if (nudTokensConsumed.Value + nudTokensProduced.Value == 0)
				nudTokensProduced.Value = 1;
		}

		private void nudTokensConsumed_ValueChanged(object sender, System.EventArgs e)
		{
			// The same rule applies for consumed, so the two counts cannot both be 0 through this
			// control.
			if (nudTokensConsumed.Value + nudTokensProduced.Value == 0)
				nudTokensConsumed.Value = 1;
		}
		#endregion
	}

}
