/*
 * A toolbar built on CommandBar with New, Open and Save buttons, each given an image index, a
 * string Tag and a tooltip; the constructor creates and adds them through InitializeComponent.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace Velvonix.UserControls
{
	public class FileCommandBar : CommandBar
	{
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.ToolBarButton tbbNew;
		private System.Windows.Forms.ToolBarButton tbbOpen;
		private System.Windows.Forms.ToolBarButton tbbSave;

		public FileCommandBar()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				// Nothing here assigns components, so it stays null and this check skips disposing
				// it.
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		[System.Diagnostics.DebuggerStepThrough]
		void InitializeComponent()
		{
            this.tbbNew = new System.Windows.Forms.ToolBarButton();
            this.tbbOpen = new System.Windows.Forms.ToolBarButton();
            this.tbbSave = new System.Windows.Forms.ToolBarButton();
            // 
            // tbbNew
            // 
            this.tbbNew.ImageIndex = 5;
            this.tbbNew.Tag = "new";
            this.tbbNew.ToolTipText = "New net";
            // 
            // tbbOpen
            // 
            this.tbbOpen.ImageIndex = 6;
            this.tbbOpen.Tag = "open";
            this.tbbOpen.ToolTipText = "Open net";
            // 
            // tbbSave
            // 
            this.tbbSave.ImageIndex = 14;
            this.tbbSave.Tag = "resave";
            this.tbbSave.ToolTipText = "Save net";
            // 
            // FileCommandBar
            // 
            this.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)));
            this.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
            this.tbbNew,
            this.tbbOpen,
            this.tbbSave});
		}
		#endregion
	}
}
