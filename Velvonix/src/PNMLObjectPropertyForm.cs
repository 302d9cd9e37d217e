using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using PNML;

namespace Velvonix
{
	/// <summary>
	/// Base of the property dialogs of nets and their elements. It holds the tab control that
	/// the derived forms add their pages to, and a first page, "General", with the name, id and
	/// description of the subject. OK commits; a derived form overrides commit, writes its own
	/// values and calls base.commit last, which writes the general values and closes the dialog
	/// with OK. Returning before base.commit keeps the dialog open.
	/// </summary>
	public class PNMLObjectPropertyForm : System.Windows.Forms.Form
	{
		protected Velvonix.SelectiveTabControl tcPropertyCategories;
		private System.Windows.Forms.TabPage tpGeneral;
		private System.Windows.Forms.Label lbName;
		private System.Windows.Forms.TextBox tbName;
		private System.Windows.Forms.Label lbId;
		private System.Windows.Forms.TextBox tbId;
		private System.Windows.Forms.Label lbDescription;
		private System.Windows.Forms.TextBox tbDescription;
		private System.Windows.Forms.Button btOK;
		private System.Windows.Forms.Button btCancel;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		private IPNMLObject _subject;

		public PNMLObjectPropertyForm()
		{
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
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.tcPropertyCategories = new Velvonix.SelectiveTabControl();
			this.tpGeneral = new System.Windows.Forms.TabPage();
			this.lbName = new System.Windows.Forms.Label();
			this.tbName = new System.Windows.Forms.TextBox();
			this.lbId = new System.Windows.Forms.Label();
			this.tbId = new System.Windows.Forms.TextBox();
			this.lbDescription = new System.Windows.Forms.Label();
			this.tbDescription = new System.Windows.Forms.TextBox();
			this.btOK = new System.Windows.Forms.Button();
			this.btCancel = new System.Windows.Forms.Button();
			this.tcPropertyCategories.SuspendLayout();
			this.tpGeneral.SuspendLayout();
			this.SuspendLayout();
			// 
			// tcPropertyCategories
			// 
			this.tcPropertyCategories.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.tcPropertyCategories.Controls.Add(this.tpGeneral);
			this.tcPropertyCategories.Location = new System.Drawing.Point(8, 8);
			this.tcPropertyCategories.Name = "tcPropertyCategories";
			this.tcPropertyCategories.Size = new System.Drawing.Size(376, 332);
			this.tcPropertyCategories.TabIndex = 0;
			// 
			// tpGeneral
			// 
			this.tpGeneral.Controls.Add(this.lbName);
			this.tpGeneral.Controls.Add(this.tbName);
			this.tpGeneral.Controls.Add(this.lbId);
			this.tpGeneral.Controls.Add(this.tbId);
			this.tpGeneral.Controls.Add(this.lbDescription);
			this.tpGeneral.Controls.Add(this.tbDescription);
			this.tpGeneral.Location = new System.Drawing.Point(4, 25);
			this.tpGeneral.Name = "tpGeneral";
			this.tpGeneral.Size = new System.Drawing.Size(368, 303);
			this.tpGeneral.TabIndex = 0;
			this.tpGeneral.Text = "General";
			// 
			// lbName
			// 
			this.lbName.Location = new System.Drawing.Point(8, 16);
			this.lbName.Name = "lbName";
			this.lbName.Size = new System.Drawing.Size(80, 20);
			this.lbName.TabIndex = 0;
			this.lbName.Text = "Name";
			this.lbName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tbName
			// 
			this.tbName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.tbName.Location = new System.Drawing.Point(96, 16);
			this.tbName.Name = "tbName";
			this.tbName.Size = new System.Drawing.Size(264, 20);
			this.tbName.TabIndex = 1;
			// 
			// lbId
			// 
			this.lbId.Location = new System.Drawing.Point(8, 48);
			this.lbId.Name = "lbId";
			this.lbId.Size = new System.Drawing.Size(80, 20);
			this.lbId.TabIndex = 2;
			this.lbId.Text = "Identifier";
			this.lbId.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tbId
			// 
			this.tbId.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.tbId.Location = new System.Drawing.Point(96, 48);
			this.tbId.Name = "tbId";
			this.tbId.ReadOnly = true;
			this.tbId.Size = new System.Drawing.Size(264, 20);
			this.tbId.TabIndex = 3;
			this.tbId.TabStop = false;
			// 
			// lbDescription
			// 
			this.lbDescription.Location = new System.Drawing.Point(8, 80);
			this.lbDescription.Name = "lbDescription";
			this.lbDescription.Size = new System.Drawing.Size(80, 20);
			this.lbDescription.TabIndex = 4;
			this.lbDescription.Text = "Description";
			this.lbDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tbDescription
			// 
			this.tbDescription.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.tbDescription.Location = new System.Drawing.Point(8, 104);
			this.tbDescription.Multiline = true;
			this.tbDescription.Name = "tbDescription";
			this.tbDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.tbDescription.Size = new System.Drawing.Size(352, 191);
			this.tbDescription.TabIndex = 5;
			// 
			// btOK
			// 
			this.btOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btOK.Location = new System.Drawing.Point(228, 344);
			this.btOK.Name = "btOK";
			this.btOK.Size = new System.Drawing.Size(75, 23);
			this.btOK.TabIndex = 1;
			this.btOK.Text = "OK";
			this.btOK.Click += new System.EventHandler(this.btOK_Click);
			// 
			// btCancel
			// 
			this.btCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btCancel.Location = new System.Drawing.Point(309, 344);
			this.btCancel.Name = "btCancel";
			this.btCancel.Size = new System.Drawing.Size(75, 23);
			this.btCancel.TabIndex = 2;
			this.btCancel.Text = "Cancel";
			// 
			// PNMLObjectPropertyForm
			// 
			this.AcceptButton = this.btOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btCancel;
			this.ClientSize = new System.Drawing.Size(392, 373);
			this.Controls.Add(this.tcPropertyCategories);
			this.Controls.Add(this.btOK);
			this.Controls.Add(this.btCancel);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "PNMLObjectPropertyForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "Properties";
			this.tcPropertyCategories.ResumeLayout(false);
			this.tpGeneral.ResumeLayout(false);
			this.tpGeneral.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The object whose properties are shown; null until <see cref="SetSubject"/>.
		/// </summary>
		public IPNMLObject Subject
		{
			get { return _subject; }
		}

		public void SetSubject(IPNMLObject subject)
		{
			_subject = subject;
		}

		/// <summary>
		/// Fills the general page before the derived forms' Load handlers run. For kind "place"
		/// and name "p1" the title is "Properties of place p1".
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			if (_subject != null)
			{
				Text = "Properties of " + _subject.kind + " " + _subject.Name;
				tbName.Text = _subject.Name;
				tbId.Text = _subject.Id;
				tbDescription.Text = _subject.Description;
			}
			base.OnLoad(e);
			// The general page opens first, also when the derived forms' pages were placed before it.
			tcPropertyCategories.SelectedTab = tpGeneral;
		}

		/// <summary>
		/// Writes the general values to the subject and closes the dialog with OK.
		/// </summary>
		protected virtual void commit()
		{
			if (_subject != null)
			{
				if (_subject.Name != tbName.Text) _subject.Name = tbName.Text;
				if (_subject.Description != tbDescription.Text) _subject.Description = tbDescription.Text;
			}
			DialogResult = DialogResult.OK;
			Close();
		}

		private void btOK_Click(object sender, EventArgs e)
		{
			commit();
		}
	}
}
