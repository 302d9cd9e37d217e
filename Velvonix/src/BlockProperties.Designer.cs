namespace Velvonix
{
	public class BlockProperties : Velvonix.PNMLObjectPropertyForm
	{
		private System.ComponentModel.Container components;

		public BlockProperties()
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BlockProperties));
			this.SuspendLayout();
			// 
			// BlockProperties
			// 
			this.ClientSize = new System.Drawing.Size(392, 373);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "BlockProperties";
			this.ResumeLayout(false);

		}
		#endregion

	}
}
