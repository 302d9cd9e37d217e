using System;
using System.Drawing;
using System.Windows.Forms;

using PNML;

namespace Velvonix
{
	/// <summary>
	/// Modeless editor of a comment: the comment's text fills the window, and the window's size
	/// becomes the comment's size when it closes. It opens with the comment's size, centered on
	/// the given screen point.
	/// </summary>
	public class CommentProperties : System.Windows.Forms.Form
	{
		private System.Windows.Forms.TextBox tbText;
		private System.ComponentModel.Container components = null;

		private PNMLComment _subject;

		public CommentProperties()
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
			this.tbText = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// tbText
			// 
			this.tbText.AcceptsReturn = true;
			this.tbText.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tbText.Multiline = true;
			this.tbText.Name = "tbText";
			this.tbText.TabIndex = 0;
			this.tbText.TextChanged += new System.EventHandler(this.tbText_TextChanged);
			// 
			// CommentProperties
			// 
			this.ClientSize = new System.Drawing.Size(200, 100);
			this.Controls.Add(this.tbText);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
			this.Name = "CommentProperties";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "Comment";
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		public void SetSubject(PNMLComment subject)
		{
			_subject = subject;
			Size = subject.Dimension;
			tbText.Text = subject.Description;
		}

		/// <summary>
		/// Screen point at the window's center.
		/// </summary>
		public Point Center
		{
			get { return new Point(Left + Width / 2, Top + Height / 2); }
			set { Location = new Point(value.X - Width / 2, value.Y - Height / 2); }
		}

		/// <summary>
		/// The text is written to the comment as it is typed.
		/// </summary>
		private void tbText_TextChanged(object sender, EventArgs e)
		{
			if (_subject != null) _subject.Description = tbText.Text;
		}
	}
}
