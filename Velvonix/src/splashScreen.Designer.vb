Namespace Velvonix
Partial Friend Class splashScreen
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents lblVersion As System.Windows.Forms.Label
    Private WithEvents pbVellezoLogo As System.Windows.Forms.PictureBox
    Private WithEvents lbVelvonix As System.Windows.Forms.Label
    Private WithEvents lbSubtitle As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Private WithEvents lbCopyright As System.Windows.Forms.Label

    Private WithEvents pbVelvonixLogo As System.Windows.Forms.PictureBox
    Private WithEvents pbNORROTIX As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(splashScreen))
        Me.lbVelvonix = New System.Windows.Forms.Label
        Me.pbNORROTIX = New System.Windows.Forms.PictureBox
        Me.lbSubtitle = New System.Windows.Forms.Label
        Me.lbCopyright = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.pbVellezoLogo = New System.Windows.Forms.PictureBox
        Me.pbVelvonixLogo = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'lbVelvonix
        '
        Me.lbVelvonix.Font = New System.Drawing.Font("Verdana", 26.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbVelvonix.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.lbVelvonix.Location = New System.Drawing.Point(168, 64)
        Me.lbVelvonix.Name = "lbVelvonix"
        Me.lbVelvonix.Size = New System.Drawing.Size(136, 48)
        Me.lbVelvonix.TabIndex = 0
        Me.lbVelvonix.Text = "Velvonix"
        Me.lbVelvonix.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbNORROTIX
        '
        Me.pbNORROTIX.Image = CType(resources.GetObject("pbNORROTIX.Image"), System.Drawing.Image)
        Me.pbNORROTIX.Location = New System.Drawing.Point(352, 16)
        Me.pbNORROTIX.Name = "pbNORROTIX"
        Me.pbNORROTIX.Size = New System.Drawing.Size(100, 56)
        Me.pbNORROTIX.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbNORROTIX.TabIndex = 1
        Me.pbNORROTIX.TabStop = False
        '
        'lbSubtitle
        '
        Me.lbSubtitle.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbSubtitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.lbSubtitle.Location = New System.Drawing.Point(96, 112)
        Me.lbSubtitle.Name = "lbSubtitle"
        Me.lbSubtitle.Size = New System.Drawing.Size(288, 24)
        Me.lbSubtitle.TabIndex = 2
        Me.lbSubtitle.Text = "Yet Another Smart Process EditoR"
        Me.lbSubtitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbCopyright
        '
        Me.lbCopyright.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbCopyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbCopyright.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.lbCopyright.Location = New System.Drawing.Point(352, 192)
        Me.lbCopyright.Name = "lbCopyright"
        Me.lbCopyright.Size = New System.Drawing.Size(100, 40)
        Me.lbCopyright.TabIndex = 3
        Me.lbCopyright.Text = "© 2003-2005 Sample Foundation"
        Me.lbCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblVersion
        '
        Me.lblVersion.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.lblVersion.Location = New System.Drawing.Point(24, 184)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(200, 56)
        Me.lblVersion.TabIndex = 5
        Me.lblVersion.Text = "build"
        '
        'pbVellezoLogo
        '
        Me.pbVellezoLogo.Image = CType(resources.GetObject("pbVellezoLogo.Image"), System.Drawing.Image)
        Me.pbVellezoLogo.Location = New System.Drawing.Point(16, 16)
        Me.pbVellezoLogo.Name = "pbVellezoLogo"
        Me.pbVellezoLogo.Size = New System.Drawing.Size(100, 60)
        Me.pbVellezoLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbVellezoLogo.TabIndex = 6
        Me.pbVellezoLogo.TabStop = False
        '
        'pbVelvonixLogo
        '
        Me.pbVelvonixLogo.Image = CType(resources.GetObject("pbVelvonixLogo.Image"), System.Drawing.Image)
        Me.pbVelvonixLogo.Location = New System.Drawing.Point(224, 16)
        Me.pbVelvonixLogo.Name = "pbVelvonixLogo"
        Me.pbVelvonixLogo.Size = New System.Drawing.Size(32, 32)
        Me.pbVelvonixLogo.TabIndex = 7
        Me.pbVelvonixLogo.TabStop = False
        '
        'splashScreen
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(470, 246)
        Me.ControlBox = False
        Me.Controls.Add(Me.pbVelvonixLogo)
        Me.Controls.Add(Me.pbVellezoLogo)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lbCopyright)
        Me.Controls.Add(Me.lbSubtitle)
        Me.Controls.Add(Me.pbNORROTIX)
        Me.Controls.Add(Me.lbVelvonix)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "splashScreen"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
