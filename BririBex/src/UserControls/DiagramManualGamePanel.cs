/*
 * Hosts a manual token-game diagram player above a role fire selector and links the two once the
 * player loads. The selector is docked at the bottom and the player fills the remaining area.
 * Callers reach the player through DiagramViewer.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Drawing ;
using PNMLTokenGame;
using PNMLIO ;
using PNML ;
using PNMLUtilities ;
using BaseControls ;

namespace BririBex.UserControls
{
	/// <summary>
	/// Panel combining a manual token game diagram player with a role fire selector.
	/// </summary>
	public class DiagramManualGamePanel : System.Windows.Forms.UserControl
	{
        private System.ComponentModel.Container components;

        /// <summary>
        /// Protected so derived panels can reach the player directly; other code goes through
        /// DiagramViewer.
        /// </summary>
        protected DiagramManualPlayer ucDiagramManualPlayer;
        private RoleFireSelect ucRoleFireSelect ;


        public DiagramManualGamePanel()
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
                if ( components != null )
                {
                    components.Dispose() ;
                }
            }
            base.Dispose( disposing );
        }

		#region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DiagramManualGamePanel));
            this.ucDiagramManualPlayer = new BririBex.UserControls.DiagramManualPlayer();
            this.ucRoleFireSelect = new BririBex.UserControls.RoleFireSelect();
            this.SuspendLayout();
            // 
            // ucDiagramManualPlayer
            // 
            this.ucDiagramManualPlayer.AllowDrop = true;
            this.ucDiagramManualPlayer.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.ucDiagramManualPlayer.ConsumptionIsFifo = false;
            this.ucDiagramManualPlayer.GridOffset = new System.Drawing.Size(0, 0);
            this.ucDiagramManualPlayer.GridSize = new System.Drawing.Size(0, 0);
            this.ucDiagramManualPlayer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucDiagramManualPlayer.GridLineWidth = 0;
            this.ucDiagramManualPlayer.InUmlAdMode = false;
            this.ucDiagramManualPlayer.Location = new System.Drawing.Point(0, 0);
            this.ucDiagramManualPlayer.Name = "ucDiagramManualPlayer";
            this.ucDiagramManualPlayer.Size = new System.Drawing.Size(720, 300);
            this.ucDiagramManualPlayer.TabIndex = 57;
            this.ucDiagramManualPlayer.Load += this.ucDiagramManualPlayer_Load ;
            // 
            // ucRoleFireSelect
            // 
            this.ucRoleFireSelect.AutoScroll = true;
            this.ucRoleFireSelect.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.ucRoleFireSelect.Location = new System.Drawing.Point(0, 300);
            this.ucRoleFireSelect.Name = "ucRoleFireSelect";
            this.ucRoleFireSelect.Size = new System.Drawing.Size(720, 140);
            this.ucRoleFireSelect.TabIndex = 1;
            // 
            // DiagramManualGamePanel
            // 
            this.Controls.Add(ucDiagramManualPlayer);
            this.Controls.Add(this.ucRoleFireSelect);
            this.Name = "DiagramManualGamePanel";
            this.Size = new System.Drawing.Size(720, 440);
            this.ResumeLayout(false);
            
        }
		#endregion

        public DiagramManualPlayer DiagramViewer
        {
            get
            {
                return ucDiagramManualPlayer;
            }
        }

        /// <summary>
        /// Runs when the player raises its Load event, which WinForms fires when the control is
        /// first shown. It then hands the selector to the player as its role picker.
        /// </summary>
        private void ucDiagramManualPlayer_Load(object sender, EventArgs e)
        {
            // must do this here: load event is not available until class has been constructed
            ucDiagramManualPlayer.SetRolePicker(ucRoleFireSelect);
        }
	}

}
