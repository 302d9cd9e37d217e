namespace Velvonix
{
	/// <summary>
	/// Properties of a net or of the subnet of a page or port: the general page of
	/// <see cref="PNMLObjectPropertyForm"/>.
	/// </summary>
	public class netProperties : Velvonix.PNMLObjectPropertyForm
	{
		private System.ComponentModel.Container components = null;

		public netProperties()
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

		#region Component Designer generated code
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// netProperties
			// 
			this.ClientSize = new System.Drawing.Size(392, 373);
			this.Name = "netProperties";
			this.ResumeLayout(false);

		}
		#endregion
	}
}
