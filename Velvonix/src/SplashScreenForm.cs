/*
 * A splash window that shows the product name, version text, logos and an optional beta warning,
 * then closes after a one-shot 3000 ms timer or when clicked. InitializeComponent builds the
 * controls and wires the Load, VisibleChanged, Click and timer handlers. On Load, the version text
 * and the warning's visibility are filled in.
 */
namespace Velvonix {	
    using System;
    using System.Drawing;
    using System.ComponentModel;
    using System.Windows.Forms;
    
    public class SplashScreenForm : System.Windows.Forms.Form {
        private System.ComponentModel.Container components;
        private System.Windows.Forms.Label lblVersion;
        private System.Windows.Forms.PictureBox pbTueLogo;
        private System.Windows.Forms.Label lbVelvonix;
        private System.Windows.Forms.Label lbSubtitle;
        private System.Windows.Forms.Label lbCopyright;
        private System.Windows.Forms.PictureBox pbVelvonixLogo;
        private System.Windows.Forms.PictureBox pbNORROTIX;
        private System.Windows.Forms.Label lbNotARelease;
        /// <summary>
        /// Fires once because AutoReset is false; SynchronizingObject is the form, so Elapsed runs
        /// on the UI thread where Close is allowed.
        /// </summary>
        private System.Timers.Timer tmToClose;
        private System.Windows.Forms.PictureBox pbRenrezo;
        public System.Windows.Forms.PictureBox pbWelreTec;
        public SplashScreenForm() {
            //
            // Required for Windows Form Designer support
            //
            this.InitializeComponent();
        }
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SplashScreenForm));
            this.lbVelvonix = new System.Windows.Forms.Label();
            this.pbNORROTIX = new System.Windows.Forms.PictureBox();
            this.lbSubtitle = new System.Windows.Forms.Label();
            this.lbCopyright = new System.Windows.Forms.Label();
            this.lblVersion = new System.Windows.Forms.Label();
            this.pbTueLogo = new System.Windows.Forms.PictureBox();
            this.pbVelvonixLogo = new System.Windows.Forms.PictureBox();
            this.lbNotARelease = new System.Windows.Forms.Label();
            this.tmToClose = new System.Timers.Timer();
            this.pbRenrezo = new System.Windows.Forms.PictureBox();
            this.pbWelreTec = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.pbNORROTIX)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbTueLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbVelvonixLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.tmToClose)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbRenrezo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbWelreTec)).BeginInit();
            this.SuspendLayout();
            // 
            // lbVelvonix
            // 
            this.lbVelvonix.Font = new System.Drawing.Font("Verdana", 26.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbVelvonix.Location = new System.Drawing.Point(164, 64);
            this.lbVelvonix.Name = "lbVelvonix";
            this.lbVelvonix.Size = new System.Drawing.Size(147, 48);
            this.lbVelvonix.TabIndex = 0;
            this.lbVelvonix.Text = "Velvonix";
            this.lbVelvonix.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // pbNORROTIX
            // 
            this.pbNORROTIX.Image = ((System.Drawing.Image)(resources.GetObject("pbNORROTIX.Image")));
            this.pbNORROTIX.Location = new System.Drawing.Point(352, 256);
            this.pbNORROTIX.Name = "pbNORROTIX";
            this.pbNORROTIX.Size = new System.Drawing.Size(104, 40);
            this.pbNORROTIX.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pbNORROTIX.TabIndex = 1;
            this.pbNORROTIX.TabStop = false;
            // 
            // lbSubtitle
            // 
            this.lbSubtitle.Font = new System.Drawing.Font("Verdana", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbSubtitle.Location = new System.Drawing.Point(96, 112);
            this.lbSubtitle.Name = "lbSubtitle";
            this.lbSubtitle.Size = new System.Drawing.Size(288, 24);
            this.lbSubtitle.TabIndex = 2;
            this.lbSubtitle.Text = "Yet Another Smart Process EditoR";
            this.lbSubtitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lbCopyright
            // 
            this.lbCopyright.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.lbCopyright.Font = new System.Drawing.Font("Verdana", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbCopyright.Location = new System.Drawing.Point(256, 256);
            this.lbCopyright.Name = "lbCopyright";
            this.lbCopyright.Size = new System.Drawing.Size(104, 40);
            this.lbCopyright.TabIndex = 3;
            this.lbCopyright.Text = "© 2003-2013 Stichting";
            this.lbCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblVersion
            // 
            this.lblVersion.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblVersion.Font = new System.Drawing.Font("Verdana", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblVersion.Location = new System.Drawing.Point(48, 192);
            this.lblVersion.Name = "lblVersion";
            this.lblVersion.Size = new System.Drawing.Size(200, 48);
            this.lblVersion.TabIndex = 5;
            this.lblVersion.Text = "build";
            // 
            // pbTueLogo
            // 
            this.pbTueLogo.Image = ((System.Drawing.Image)(resources.GetObject("pbTueLogo.Image")));
            this.pbTueLogo.Location = new System.Drawing.Point(16, 16);
            this.pbTueLogo.Name = "pbTueLogo";
            this.pbTueLogo.Size = new System.Drawing.Size(100, 40);
            this.pbTueLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pbTueLogo.TabIndex = 6;
            this.pbTueLogo.TabStop = false;
            // 
            // pbVelvonixLogo
            // 
            this.pbVelvonixLogo.Image = ((System.Drawing.Image)(resources.GetObject("pbVelvonixLogo.Image")));
            this.pbVelvonixLogo.Location = new System.Drawing.Point(224, 24);
            this.pbVelvonixLogo.Name = "pbVelvonixLogo";
            this.pbVelvonixLogo.Size = new System.Drawing.Size(32, 32);
            this.pbVelvonixLogo.TabIndex = 7;
            this.pbVelvonixLogo.TabStop = false;
            // 
            // lbNotARelease
            // 
            this.lbNotARelease.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                        | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lbNotARelease.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbNotARelease.ForeColor = System.Drawing.Color.Red;
            this.lbNotARelease.Location = new System.Drawing.Point(48, 120);
            this.lbNotARelease.Name = "lbNotARelease";
            this.lbNotARelease.Size = new System.Drawing.Size(408, 104);
            this.lbNotARelease.TabIndex = 8;
            this.lbNotARelease.Text = "WARNING: this is a beta; it contains experimental, poorly tested code.";
            this.lbNotARelease.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // tmToClose
            // 
            this.tmToClose.AutoReset = false;
            this.tmToClose.Enabled = true;
            this.tmToClose.Interval = 3000;
            this.tmToClose.SynchronizingObject = this;
            this.tmToClose.Elapsed += new System.Timers.ElapsedEventHandler(this.tmToClose_Elapsed);
            // 
            // pbRenrezo
            // 
            this.pbRenrezo.Image = ((System.Drawing.Image)(resources.GetObject("pbRenrezo.Image")));
            this.pbRenrezo.Location = new System.Drawing.Point(312, 16);
            this.pbRenrezo.Name = "pbRenrezo";
            this.pbRenrezo.Size = new System.Drawing.Size(147, 35);
            this.pbRenrezo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbRenrezo.TabIndex = 9;
            this.pbRenrezo.TabStop = false;
            // 
            // pbWelreTec
            // 
            this.pbWelreTec.Image = ((System.Drawing.Image)(resources.GetObject("pbWelreTec.Image")));
            this.pbWelreTec.Location = new System.Drawing.Point(32, 248);
            this.pbWelreTec.Name = "pbWelreTec";
            this.pbWelreTec.Size = new System.Drawing.Size(147, 64);
            this.pbWelreTec.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbWelreTec.TabIndex = 9;
            this.pbWelreTec.TabStop = false;
            // 
            // SplashScreenForm
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(470, 326);
            this.ControlBox = false;
            this.Controls.Add(this.pbNORROTIX);
            this.Controls.Add(this.pbRenrezo);
            this.Controls.Add(this.pbVelvonixLogo);
            this.Controls.Add(this.pbTueLogo);
            this.Controls.Add(this.lblVersion);
            this.Controls.Add(this.lbCopyright);
            this.Controls.Add(this.lbSubtitle);
            this.Controls.Add(this.lbVelvonix);
            this.Controls.Add(this.pbWelreTec);
            this.Controls.Add(this.lbNotARelease);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SplashScreenForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.TopMost = true;
            this.Load += new System.EventHandler(this.splashScreen_Load);
            this.VisibleChanged += new System.EventHandler(this.splashScreen_VisibleChanged);
            this.Click += new System.EventHandler(this.splashScreen_Click);
            ((System.ComponentModel.ISupportInitialize)(this.pbNORROTIX)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbTueLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbVelvonixLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.tmToClose)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbRenrezo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pbWelreTec)).EndInit();
            this.ResumeLayout(false);
        }
        private void splashScreen_Load(object sender, System.EventArgs e) {
            lblVersion.Text = PNMLUtilities.Installation.ProductVersionText;
            // When not a beta, the red warning label stays hidden.
            lbNotARelease.Visible = PNMLUtilities.Installation.IsBeta;
        }
        private void splashScreen_VisibleChanged(object sender, System.EventArgs e) {
            // Starting only when shown keeps a hidden form from closing.
            if(this.Visible) {
                tmToClose.Start();
            }
        }
        private void tmToClose_Elapsed(object sender, System.Timers.ElapsedEventArgs e) {
            this.Close();
        }
        /// <summary>
        /// Clicks on child controls do not raise the form's Click.
        /// </summary>
        private void splashScreen_Click(object sender, System.EventArgs e) {
            this.Close();
        }
    }
}
