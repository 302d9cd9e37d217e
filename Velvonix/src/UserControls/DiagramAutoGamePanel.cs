/*
 * Places an automatic token-game player and a run reporter in the same area, both docked to fill
 * the panel, and lets the Reporting property decide which one is visible. The player's Started and
 * Stopped events each refresh the report. Once the player has loaded, its Initialized event is
 * wired to the reporter's StartMonitoring, so each game the player builds from then on is handed
 * to the reporter.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using BririBex.UserControls;
using PNML;
using PNMLUtilities;
using PNMLTokenGame;
using Velvonix.Globals;
using YasForms.UserControls;
using Drawing;


namespace Velvonix.UserControls
{
    public class DiagramAutoGamePanel : System.Windows.Forms.UserControl
    {
        #region creation
        public DiagramAutoGamePanel() : base()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.ucDiagramAutoPlayer = new global::Velvonix.UserControls.DiagramAutoPlayer();
            this.ucDiagramAutoPlayer.Started += new Velvonix.UserControls.DiagramAutoPlayer.StartedEventHandler(this.ucDiagramAutoPlayer_Started);
            this.ucDiagramAutoPlayer.Stopped += new Velvonix.UserControls.DiagramAutoPlayer.StoppedEventHandler(this.ucDiagramAutoPlayer_Stopped);
            this.ucDiagramAutoPlayer.Load += new System.EventHandler(this.ucDiagramAutoPlayer_Load);
            this.ucRunReporter = new YasForms.UserControls.RunReporterWrapper();
            this.SuspendLayout();
            // 
            // ucDiagramAutoPlayer
            // 
            this.ucDiagramAutoPlayer.AllowDrop = true;
            this.ucDiagramAutoPlayer.AutoScroll = true;
            this.ucDiagramAutoPlayer.AutoScrollMinSize = new System.Drawing.Size(720, 440);
            this.ucDiagramAutoPlayer.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.ucDiagramAutoPlayer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucDiagramAutoPlayer.GridLineWidth = 0;
            this.ucDiagramAutoPlayer.InUmlAdMode = false;
            this.ucDiagramAutoPlayer.Location = new System.Drawing.Point(0, 0);
            this.ucDiagramAutoPlayer.Name = "ucDiagramAutoPlayer";
            this.ucDiagramAutoPlayer.Size = new System.Drawing.Size(720, 440);
            this.ucDiagramAutoPlayer.TabIndex = 57;
            // 
            // ucRunReporter
            // 
            this.ucRunReporter.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucRunReporter.Location = new System.Drawing.Point(0, 0);
            this.ucRunReporter.Name = "ucRunReporter";
            this.ucRunReporter.Size = new System.Drawing.Size(720, 440);
            this.ucRunReporter.TabIndex = 1;
            // 
            // DiagramAutoGamePanel
            // 
            this.Controls.Add(this.ucDiagramAutoPlayer);
            this.Controls.Add(this.ucRunReporter);
            this.Name = "DiagramAutoGamePanel";
            this.Size = new System.Drawing.Size(720, 440);
            this.ResumeLayout(false);

        }
        #endregion
        #endregion

        #region operations

        public DiagramAutoPlayer DiagramViewer { get { return ucDiagramAutoPlayer; } }

        /// <summary>
        /// Setting true shows only the reporter and hides the player, and false does the reverse.
        /// The getter returns the last value set, which starts as false.
        /// </summary>
        public bool Reporting
        {
            get { return _reporting; }
            set { _reporting = value;
            ucRunReporter.Visible = value;
            ucDiagramAutoPlayer.Visible = !value; }
        }

        #endregion

        /// <summary>
        /// Both start and stop refresh the report, so it reflects a run's state at both of its
        /// edges.
        /// </summary>
        private void ucDiagramAutoPlayer_Started()
        {
            ucRunReporter.UpdateReport();
        }

        private void ucDiagramAutoPlayer_Stopped()
        {
            ucRunReporter.UpdateReport();
        }

        /// <summary>
        /// From here on, each Initialize call on the player passes its new PNMLGame to the
        /// reporter. A game initialized before this handler was attached is not forwarded.
        /// </summary>
        private void ucDiagramAutoPlayer_Load(object sender, EventArgs e)
        {
            this.DiagramViewer.Initialized += new DiagramAutoPlayer.InitializedEventHandler(ucRunReporter.StartMonitoring);
        }

        #region data

        private System.ComponentModel.Container components = null;
        private DiagramAutoPlayer ucDiagramAutoPlayer;
        private RunReporterWrapper ucRunReporter;
        private bool _reporting = false;


        #endregion

    }
}
