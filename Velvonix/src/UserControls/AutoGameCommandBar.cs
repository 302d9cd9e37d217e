/*
 * Adds three buttons to the inherited command bar. Their Tag strings are the command names that
 * the bar passes to its testers and applier, and ImageIndex 9 to 11 picks images from the shared
 * strip.
 */
namespace Velvonix.UserControls
{
	/// <summary>
	/// Toolbar to start an automatic run, with a new or with the fixed random seed, and to stop it.
	/// </summary>
	public class AutoGameCommandBar : CommandBar
	{
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.ToolBarButton tbbStart;
		private System.Windows.Forms.ToolBarButton tbbStartFixed;
		/// <summary>
		/// Renaming a Tag changes which command the button applies and tests.
		/// </summary>
		private System.Windows.Forms.ToolBarButton tbbStop;

		public AutoGameCommandBar()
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
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.tbbStart = new System.Windows.Forms.ToolBarButton();
			this.tbbStartFixed = new System.Windows.Forms.ToolBarButton();
			this.tbbStop = new System.Windows.Forms.ToolBarButton();
			// 
			// tbbStart
			// 
			this.tbbStart.ImageIndex = 9;
			this.tbbStart.Tag = "Start";
			this.tbbStart.ToolTipText = "Start run";
			// 
			// tbbStartFixed
			// 
			this.tbbStartFixed.ImageIndex = 10;
			this.tbbStartFixed.Tag = "StartFixed";
			this.tbbStartFixed.ToolTipText = "Start run with fixed random seed";
			// 
			// tbbStop
			// 
			this.tbbStop.ImageIndex = 11;
			this.tbbStop.Tag = "Stop";
			this.tbbStop.ToolTipText = "Stop run";
			// 
			// AutoGameCommandBar
			// 
			this.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
			this.tbbStart,
			this.tbbStartFixed,
			this.tbbStop});
		}
		#endregion
	}
}
