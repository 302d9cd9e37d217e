/*
 * Extends the application's CommandBar with edit buttons for clipboard, delete, undo and redo,
 * alignment and distribution, snap, flip, rotate and un-overlap. Each button carries a string Tag
 * naming its command and an ImageIndex into the bar's image list. Separators split the clipboard,
 * history and layout groups.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace Velvonix.UserControls
{
	public class EditCommandBar : Velvonix.UserControls.CommandBar
	{	private System.Windows.Forms.ToolBarButton tbbCut;
		private System.Windows.Forms.ToolBarButton tbbCopy;
		private System.Windows.Forms.ToolBarButton tbbPaste;
		private System.Windows.Forms.ToolBarButton tbbDelete;
		private System.Windows.Forms.ToolBarButton tbbSep2;
		private System.Windows.Forms.ToolBarButton tbbEditUndo;
		private System.Windows.Forms.ToolBarButton tbbEditRedo;
		private System.Windows.Forms.ToolBarButton tbbSep3;
		private System.Windows.Forms.ToolBarButton tbbHAlign;
		private System.Windows.Forms.ToolBarButton tbbVAlign;
		private System.Windows.Forms.ToolBarButton tbbHDistr;
		private System.Windows.Forms.ToolBarButton tbbVDistr;
		/// <summary>
		/// Created with Enabled set to false, so it ignores clicks until something sets it to true.
		/// </summary>
		private System.Windows.Forms.ToolBarButton tbbSnap;
		private System.Windows.Forms.ToolBarButton tbbHFlip;
		private System.Windows.Forms.ToolBarButton tbbVFlip;
		private System.Windows.Forms.ToolBarButton tbbLRotate;
		private System.Windows.Forms.ToolBarButton tbbRRotate;
        private System.Windows.Forms.ToolBarButton tbbUnOverlap; 
		private System.ComponentModel.Container components = null;
	
		public EditCommandBar()
		{ InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{	if( disposing )
			{	if (components != null) 
				{	components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code

		/// <summary>
		/// AddRange order is the left-to-right order on the bar, and Tag strings mix case ("cut",
		/// "HAlign"), so matching them needs the exact spelling.
		/// </summary>
		private void InitializeComponent()
		{	this.tbbCut = new System.Windows.Forms.ToolBarButton();
			this.tbbCopy = new System.Windows.Forms.ToolBarButton();
			this.tbbPaste = new System.Windows.Forms.ToolBarButton();
			this.tbbDelete = new System.Windows.Forms.ToolBarButton();
			this.tbbSep2 = new System.Windows.Forms.ToolBarButton();
			this.tbbEditUndo = new System.Windows.Forms.ToolBarButton();
			this.tbbEditRedo = new System.Windows.Forms.ToolBarButton();
			this.tbbSep3 = new System.Windows.Forms.ToolBarButton();
			this.tbbHAlign = new System.Windows.Forms.ToolBarButton();
			this.tbbVAlign = new System.Windows.Forms.ToolBarButton();
			this.tbbHDistr = new System.Windows.Forms.ToolBarButton();
			this.tbbVDistr = new System.Windows.Forms.ToolBarButton();
			this.tbbSnap = new System.Windows.Forms.ToolBarButton();
			this.tbbHFlip = new System.Windows.Forms.ToolBarButton();
			this.tbbVFlip = new System.Windows.Forms.ToolBarButton();
			this.tbbLRotate = new System.Windows.Forms.ToolBarButton();
			this.tbbRRotate = new System.Windows.Forms.ToolBarButton();
			this.tbbUnOverlap = new System.Windows.Forms.ToolBarButton();
			// 
			// tbbCut
			// 
			this.tbbCut.ImageIndex = 1;
			this.tbbCut.Tag = "cut";
			this.tbbCut.ToolTipText = "Cut";
			// 
			// tbbCopy
			// 
			this.tbbCopy.ImageIndex = 0;
			this.tbbCopy.Tag = "copy";
			this.tbbCopy.ToolTipText = "Copy";
			// 
			// tbbPaste
			// 
			this.tbbPaste.ImageIndex = 7;
			this.tbbPaste.Tag = "paste";
			this.tbbPaste.ToolTipText = "Paste";
			// 
			// tbbDelete
			// 
			this.tbbDelete.ImageIndex = 2;
			this.tbbDelete.Tag = "delete";
			this.tbbDelete.ToolTipText = "Delete";
			// 
			// tbbSep2
			// 
			this.tbbSep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// tbbEditUndo
			// 
			this.tbbEditUndo.ImageIndex = 18;
			this.tbbEditUndo.Tag = "undo";
			this.tbbEditUndo.ToolTipText = "Undo";
			// 
			// tbbEditRedo
			// 
			this.tbbEditRedo.ImageIndex = 12;
			this.tbbEditRedo.Tag = "redo";
			this.tbbEditRedo.ToolTipText = "Redo";
			// 
			// tbbSep3
			// 
			this.tbbSep3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// tbbHAlign
			// 
			this.tbbHAlign.ImageIndex = 3;
			this.tbbHAlign.Tag = "HAlign";
			this.tbbHAlign.ToolTipText = "Horizontally align the selected elements";
			// 
			// tbbVAlign
			// 
			this.tbbVAlign.ImageIndex = 19;
			this.tbbVAlign.Tag = "VAlign";
			this.tbbVAlign.ToolTipText = "Vertically align the selected elements";
			// 
			// tbbHDistr
			// 
			this.tbbHDistr.ImageIndex = 4;
			this.tbbHDistr.Tag = "HDistr";
			this.tbbHDistr.ToolTipText = "Horizontally distribute the selected elements";
			// 
			// tbbVDistr
			// 
			this.tbbVDistr.ImageIndex = 20;
			this.tbbVDistr.Tag = "VDistr";
			this.tbbVDistr.ToolTipText = "Vertically distribute the selected elements";
			// 
			// tbbSnap
			// 
			this.tbbSnap.Enabled = false;
			this.tbbSnap.ImageIndex = 23;
			this.tbbSnap.Tag = "Snap";
			this.tbbSnap.ToolTipText = "Snap selected elements to grid";
			// 
			// tbbHFlip
			// 
			this.tbbHFlip.ImageIndex = 26;
			this.tbbHFlip.Tag = "HFlip";
			this.tbbHFlip.ToolTipText = "Flip the selection left <-> right";
			// 
			// tbbVFlip
			// 
			this.tbbVFlip.ImageIndex = 27;
			this.tbbVFlip.Tag = "VFlip";
			this.tbbVFlip.ToolTipText = "Flip the selection top <-> bottom";
			// 
			// tbbLRotate
			// 
			this.tbbLRotate.ImageIndex = 28;
			this.tbbLRotate.Tag = "LRotate";
			this.tbbLRotate.ToolTipText = "Rotate the selection 90 degrees counter-clockwise";
			// 
			// tbbRRotate
			// 
			this.tbbRRotate.ImageIndex = 29;
			this.tbbRRotate.Tag = "RRotate";
			this.tbbRRotate.ToolTipText = "Rotate the selection 90 degrees clockwise";
			// 
			// tbbUnOverlap
			// 
			this.tbbUnOverlap.ImageIndex = 30;
			this.tbbUnOverlap.Tag = "unoverlap";
			this.tbbUnOverlap.ToolTipText = "Shift overlapping nodes away";
			// 
			// EditCommandBar
			// 
			this.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																			   this.tbbCut,
																			   this.tbbCopy,
																			   this.tbbPaste,
																			   this.tbbDelete,
																			   this.tbbSep2,
																			   this.tbbEditUndo,
																			   this.tbbEditRedo,
																			   this.tbbSep3,
																			   this.tbbHAlign,
																			   this.tbbVAlign,
																			   this.tbbHDistr,
																			   this.tbbVDistr,
																			   this.tbbSnap,
																			   this.tbbHFlip,
																			   this.tbbVFlip,
																			   this.tbbLRotate,
																			   this.tbbRRotate,
																			   this.tbbUnOverlap});
		}

		#endregion
	}
}
