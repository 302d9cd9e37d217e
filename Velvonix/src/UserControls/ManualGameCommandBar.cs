namespace Velvonix.UserControls {
    using System;
    using System.Windows.Forms;

    using MenuHandler = System.EventHandler;

    /// <summary>
    /// Toolbar for stepping through a recorded run of moves in manual simulation. The buttons carry
    /// their command in Tag, so code that reacts to a click can tell them apart by that string.
    /// </summary>
    public class ManualGameCommandBar : CommandBar {
        #region Visual Component Designer Support
        /// <summary>
        /// This method and the whole region are needed to work together with Visual Studio .NT IDE
        /// </summary>
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Buttons are added in this field order, so they appear left to right as undo all, undo,
        /// redo, redo all.
        /// </summary>
        private System.Windows.Forms.ToolBarButton tbbPlayUndoAll;
        private System.Windows.Forms.ToolBarButton tbbPlayUndo;
        private System.Windows.Forms.ToolBarButton tbbPlayRedo;
        private System.Windows.Forms.ToolBarButton tbbPlayRedoAll;

        public ManualGameCommandBar() {
            // This call is required by the Windows.Forms Designer.
            this.InitializeComponent();

        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing ) {
            // Only dispose the container on an explicit dispose, not from a finalizer.
            if( disposing && (this.components != null) ) {
                this.components.Dispose();
            }
            base.Dispose( disposing );
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
			this.components = new System.ComponentModel.Container();
			this.tbbPlayUndoAll = new System.Windows.Forms.ToolBarButton();
			this.tbbPlayUndo = new System.Windows.Forms.ToolBarButton();
			this.tbbPlayRedo = new System.Windows.Forms.ToolBarButton();
			this.tbbPlayRedoAll = new System.Windows.Forms.ToolBarButton();
			this.SuspendLayout();
			// 
			// Buttons
			// 
			this.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																			   this.tbbPlayUndoAll,
																			   this.tbbPlayUndo,
																			   this.tbbPlayRedo,
																			   this.tbbPlayRedoAll});
			// 
			// tbbPlayUndoAll
			// 
			this.tbbPlayUndoAll.ImageIndex = 17;
			this.tbbPlayUndoAll.Tag = "undo all";
			this.tbbPlayUndoAll.ToolTipText = "Back to start";
			// 
			// tbbPlayUndo
			// 
			this.tbbPlayUndo.ImageIndex = 13;
			this.tbbPlayUndo.Tag = "undo";
			this.tbbPlayUndo.ToolTipText = "Step back";
			// 
			// tbbPlayRedo
			// 
			this.tbbPlayRedo.ImageIndex = 8;
			this.tbbPlayRedo.Tag = "redo";
			this.tbbPlayRedo.ToolTipText = "Step forward";
			// 
			// tbbPlayRedoAll
			// 
			this.tbbPlayRedoAll.ImageIndex = 16;
			this.tbbPlayRedoAll.Tag = "redo all";
			this.tbbPlayRedoAll.ToolTipText = "Forward to end";
			// 
			// ManualGameCommandBar
			// 
			this.Name = "ManualGameCommandBar";
			this.ResumeLayout(false);
		}
		#endregion
        #endregion
	}
}
