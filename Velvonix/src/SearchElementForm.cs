/*
 * A modal Find dialog collects a text, and GetElements then filters the net's content by it. Each
 * element goes through both matches overloads, which read the text box again on every call.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using PNML;
using PNML.Collections;

namespace Velvonix
{
	/// <summary>
	/// Asks for a text; <see cref="GetElements"/> then gives the elements of a net whose name or
	/// identifier contains it, whatever the case.
	/// </summary>
	public class SearchElementForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lbText;
		private System.Windows.Forms.TextBox tbText;
		private System.Windows.Forms.Button btOK;
		private System.Windows.Forms.Button btCancel;
		private System.ComponentModel.Container components = null;

		public SearchElementForm()
		{
			InitializeComponent();
		}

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
			this.lbText = new System.Windows.Forms.Label();
			this.tbText = new System.Windows.Forms.TextBox();
			this.btOK = new System.Windows.Forms.Button();
			this.btCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lbText
			// 
			this.lbText.Location = new System.Drawing.Point(8, 8);
			this.lbText.Name = "lbText";
			this.lbText.Size = new System.Drawing.Size(280, 20);
			this.lbText.TabIndex = 0;
			this.lbText.Text = "Find elements whose name or identifier contains:";
			this.lbText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tbText
			// 
			this.tbText.Location = new System.Drawing.Point(8, 32);
			this.tbText.Name = "tbText";
			this.tbText.Size = new System.Drawing.Size(280, 20);
			this.tbText.TabIndex = 1;
			// 
			// btOK
			// 
			this.btOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btOK.Location = new System.Drawing.Point(132, 64);
			this.btOK.Name = "btOK";
			this.btOK.Size = new System.Drawing.Size(75, 23);
			this.btOK.TabIndex = 2;
			this.btOK.Text = "Find";
			// 
			// btCancel
			// 
			this.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btCancel.Location = new System.Drawing.Point(213, 64);
			this.btCancel.Name = "btCancel";
			this.btCancel.Size = new System.Drawing.Size(75, 23);
			this.btCancel.TabIndex = 3;
			this.btCancel.Text = "Cancel";
			// 
			// SearchElementForm
			// 
			this.AcceptButton = this.btOK;
			this.CancelButton = this.btCancel;
			this.ClientSize = new System.Drawing.Size(296, 95);
			this.Controls.Add(this.lbText);
			this.Controls.Add(this.tbText);
			this.Controls.Add(this.btOK);
			this.Controls.Add(this.btCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SearchElementForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Find";
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// The text searched for; empty finds nothing.
		/// </summary>
		public string SearchText
		{
			get { return tbText.Text; }
			set { tbText.Text = value; }
		}

		/// <summary>
		/// The elements of the net whose name or identifier matches the text.
		/// </summary>
		public IPNMLSelection GetElements(IPNMLNet net)
		{
			return net.ContentAsSelection.Satisfying(new PNMLPredicate<PNMLElement>(matches));
		}

		private bool matches(PNMLElement elem)
		{
			return matches(elem.Name) || matches(elem.Id);
		}

		private bool matches(string s)
		{
			string text = SearchText;
			// An empty text would be contained in every name, so it matches nothing. An element
			// with a null name can still match through its identifier.
			if (text == "" || s == null) return false;
			// The comparison is ordinal and ignores case, so "P1" finds "p12" and "ap1".
			return s.IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0;
		}
	}
}
