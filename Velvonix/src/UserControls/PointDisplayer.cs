using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Velvonix.UserControls
{
	/// <summary>
	/// Shows one coordinate as text in a label that fills the control, centred both ways.
	/// </summary>
	public class PointDisplayer : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components;
		private System.Windows.Forms.Label lbPoint;

		public PointDisplayer()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Only an explicit Dispose releases the designer container; the finalizer path skips
			// managed objects.
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.lbPoint = new System.Windows.Forms.Label();
			this.SuspendLayout();
			//
			// lbPoint
			//
			this.lbPoint.AutoSize = true;
			this.lbPoint.CausesValidation = false;
			this.lbPoint.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lbPoint.Location = new System.Drawing.Point(0, 0);
			this.lbPoint.Name = "lbPoint";
			this.lbPoint.Size = new System.Drawing.Size(0, 16);
			this.lbPoint.TabIndex = 0;
			this.lbPoint.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			//
			// PointDisplayer
			//
			this.Controls.Add(this.lbPoint);
			this.Name = "PointDisplayer";
			this.Size = new System.Drawing.Size(112, 24);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The text follows PointF.ToString, so its format and number style come from the framework
		/// and the current culture.
		/// </summary>
		public void SetPointF(PointF p) {
			lbPoint.Text = p.ToString();
		}
	}
}
