namespace Velvonix.UserControls
{
	public class ZoomCommandBar : CommandBar
	{

		private System.ComponentModel.Container components;
        private System.Windows.Forms.ToolBarButton tbbZoomIn;
        private System.Windows.Forms.ToolBarButton tbbZoomFactor1;
        private System.Windows.Forms.ToolBarButton tbbZoomFactor2;
        private System.Windows.Forms.ToolBarButton tbbAutoZoom;
        private System.Windows.Forms.ToolBarButton tbbZoomOut;

		public ZoomCommandBar()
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
            this.tbbZoomIn = new System.Windows.Forms.ToolBarButton();
            this.tbbZoomFactor1 = new System.Windows.Forms.ToolBarButton();
            this.tbbZoomFactor2 = new System.Windows.Forms.ToolBarButton();
            this.tbbZoomOut = new System.Windows.Forms.ToolBarButton();
            this.tbbAutoZoom = new System.Windows.Forms.ToolBarButton();
            this.SuspendLayout();
            // 
            // tbbZoomIn
            // 
            this.tbbZoomIn.ImageIndex = 24;
            this.tbbZoomIn.Name = "tbbZoomIn";
            this.tbbZoomIn.Tag = "ZoomIn";
            this.tbbZoomIn.ToolTipText = "Zoom in";
            // 
            // tbbZoomFactor1
            // 
            this.tbbZoomFactor1.Name = "tbbZoomFactor1";
            this.tbbZoomFactor1.ToolTipText = "Drawing scale";
            // 
            // tbbZoomFactor2
            // 
            this.tbbZoomFactor2.Name = "tbbZoomFactor2";
            this.tbbZoomFactor2.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton;
            // 
            // tbbZoomOut
            // 
            this.tbbZoomOut.ImageIndex = 25;
            this.tbbZoomOut.Name = "tbbZoomOut";
            this.tbbZoomOut.Tag = "ZoomOut";
            this.tbbZoomOut.ToolTipText = "Zoom out";
            // 
            // tbbAutoZoom
            // 
            this.tbbAutoZoom.ImageIndex = 32;
            this.tbbAutoZoom.Name = "tbbAutoZoom";
            this.tbbAutoZoom.Tag = "AutoZoom?";
            this.tbbAutoZoom.ToolTipText = "Fit diagram automatically";
            // 
            // ZoomCommandBar
            // 
            this.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
            this.tbbAutoZoom,
            this.tbbZoomOut,
            this.tbbZoomFactor1,
            this.tbbZoomFactor2,
            this.tbbZoomIn});
            this.Size = new System.Drawing.Size(139, 28);
            this.ResumeLayout(false);

		}
		#endregion

        public void SetDropDownMenu(System.Windows.Forms.ContextMenu m)
        {
            tbbZoomFactor2.DropDownMenu = m;
        }
	}
}
