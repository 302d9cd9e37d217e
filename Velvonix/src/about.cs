/*
 * Shows a fixed-size About dialog with logos, credit lines and a build label. InitializeComponent
 * creates and places every control, loading images and the icon from embedded resources. The Load
 * handler then overwrites the placeholder build text.
 */
namespace Velvonix {
    using System;
    using System.Drawing;
    using System.ComponentModel;
    using System.Windows.Forms;
    
    /// <summary>
    /// OK is both accept and cancel button with a Cancel result, so Enter, Esc and the button all
    /// close the dialog.
    /// </summary>
    public class about : System.Windows.Forms.Form {
        private System.ComponentModel.Container components;
        private System.Windows.Forms.Button btOK;
        private System.Windows.Forms.Label lblVersion;
        private System.Windows.Forms.PictureBox pbTueLogo;
        private System.Windows.Forms.PictureBox pbNORROTIX;
        private System.Windows.Forms.Label lbCopyright;
        private System.Windows.Forms.PictureBox pbVelvonixLogo;
        private System.Windows.Forms.Label lbEpsCopyright;
        private System.Windows.Forms.Label lbBpmnCopyright;
        public about() {
            this.InitializeComponent();
        }
        /// <summary>
        /// Releases the designer container only when called through Dispose and not from the
        /// finalizer, then lets the base form free its controls.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// The debugger steps over this generated layout code.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(about));
            this.pbNORROTIX = new System.Windows.Forms.PictureBox();
            this.lbCopyright = new System.Windows.Forms.Label();
            this.btOK = new System.Windows.Forms.Button();
            this.lblVersion = new System.Windows.Forms.Label();
            this.pbTueLogo = new System.Windows.Forms.PictureBox();
            this.pbVelvonixLogo = new System.Windows.Forms.PictureBox();
            this.lbEpsCopyright = new System.Windows.Forms.Label();
            this.lbBpmnCopyright = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pbNORROTIX)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbTueLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbVelvonixLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // pbNORROTIX
            // 
            this.pbNORROTIX.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pbNORROTIX.Image = ((System.Drawing.Image)(resources.GetObject("pbNORROTIX.Image")));
            this.pbNORROTIX.Location = new System.Drawing.Point(172, 5);
            this.pbNORROTIX.Name = "pbNORROTIX";
            this.pbNORROTIX.Size = new System.Drawing.Size(100, 56);
            this.pbNORROTIX.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pbNORROTIX.TabIndex = 0;
            this.pbNORROTIX.TabStop = false;
            // 
            // lbCopyright
            // 
            this.lbCopyright.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lbCopyright.Font = new System.Drawing.Font("Verdana", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbCopyright.Location = new System.Drawing.Point(16, 64);
            this.lbCopyright.Name = "lbCopyright";
            this.lbCopyright.Size = new System.Drawing.Size(256, 16);
            this.lbCopyright.TabIndex = 2;
            this.lbCopyright.Text = "© 2003-2013, Stichting NORROTIX";
            this.lbCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // btOK
            // 
            this.btOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btOK.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btOK.Location = new System.Drawing.Point(196, 144);
            this.btOK.Name = "btOK";
            this.btOK.Size = new System.Drawing.Size(75, 23);
            this.btOK.TabIndex = 3;
            this.btOK.Text = "OK";
            // 
            // lblVersion
            // 
            this.lblVersion.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblVersion.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblVersion.Location = new System.Drawing.Point(16, 120);
            this.lblVersion.Name = "lblVersion";
            this.lblVersion.Size = new System.Drawing.Size(168, 48);
            this.lblVersion.TabIndex = 4;
            this.lblVersion.Text = "build: ???";
            // 
            // pbTueLogo
            // 
            this.pbTueLogo.Image = ((System.Drawing.Image)(resources.GetObject("pbTueLogo.Image")));
            this.pbTueLogo.Location = new System.Drawing.Point(8, 8);
            this.pbTueLogo.Name = "pbTueLogo";
            this.pbTueLogo.Size = new System.Drawing.Size(100, 56);
            this.pbTueLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pbTueLogo.TabIndex = 5;
            this.pbTueLogo.TabStop = false;
            // 
            // pbVelvonixLogo
            // 
            this.pbVelvonixLogo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.pbVelvonixLogo.Image = ((System.Drawing.Image)(resources.GetObject("pbVelvonixLogo.Image")));
            this.pbVelvonixLogo.Location = new System.Drawing.Point(124, 20);
            this.pbVelvonixLogo.Name = "pbVelvonixLogo";
            this.pbVelvonixLogo.Size = new System.Drawing.Size(32, 32);
            this.pbVelvonixLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pbVelvonixLogo.TabIndex = 6;
            this.pbVelvonixLogo.TabStop = false;
            // 
            // lbEpsCopyright
            // 
            this.lbEpsCopyright.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lbEpsCopyright.Font = new System.Drawing.Font("Verdana", 7F);
            this.lbEpsCopyright.Location = new System.Drawing.Point(17, 98);
            this.lbEpsCopyright.Name = "lbEpsCopyright";
            this.lbEpsCopyright.Size = new System.Drawing.Size(256, 16);
            this.lbEpsCopyright.TabIndex = 7;
            this.lbEpsCopyright.Text = "EPS export © 2000-2005, Jan Smit";
            this.lbEpsCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lbBpmnCopyright
            // 
            this.lbBpmnCopyright.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lbBpmnCopyright.Font = new System.Drawing.Font("Verdana", 7F);
            this.lbBpmnCopyright.Location = new System.Drawing.Point(17, 83);
            this.lbBpmnCopyright.Name = "lbBpmnCopyright";
            this.lbBpmnCopyright.Size = new System.Drawing.Size(256, 16);
            this.lbBpmnCopyright.TabIndex = 8;
            this.lbBpmnCopyright.Text = "BPMN import © 2005, P.R. Jansen";
            this.lbBpmnCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // about
            // 
            this.AcceptButton = this.btOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btOK;
            this.ClientSize = new System.Drawing.Size(282, 175);
            this.Controls.Add(this.lbBpmnCopyright);
            this.Controls.Add(this.lbEpsCopyright);
            this.Controls.Add(this.pbVelvonixLogo);
            this.Controls.Add(this.lblVersion);
            this.Controls.Add(this.pbTueLogo);
            this.Controls.Add(this.btOK);
            this.Controls.Add(this.pbNORROTIX);
            this.Controls.Add(this.lbCopyright);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "about";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "About Velvonix";
            this.Load += new System.EventHandler(this.about_Load);
            ((System.ComponentModel.ISupportInitialize)(this.pbNORROTIX)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbTueLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbVelvonixLogo)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
            // Last: set before the controls, Mono takes the caption's height off the client area and cuts OK.
            this.ControlBox = false;
        }
        /// <summary>
        /// Replaces the designer placeholder with the installed build text each time the dialog
        /// loads.
        /// </summary>
        private void about_Load(object sender, System.EventArgs e) {
            // The label is 168 by 48 pixels, so longer version text wraps over several lines.
            lblVersion.Text = PNMLUtilities.Installation.ProductVersionText;
        }
    }
}
