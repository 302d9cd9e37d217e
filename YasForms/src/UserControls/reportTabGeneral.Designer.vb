Namespace UserControls
Partial Class reportTabGeneral
  Inherits System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  Friend WithEvents ucCurrentSimulationCounts As YasForms.UserControls.CurrentSimulationCounts
  Friend WithEvents gbWarningNoReport As System.Windows.Forms.GroupBox
  Friend WithEvents lbWarningNoReport As System.Windows.Forms.Label

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ucCurrentSimulationCounts = New YasForms.UserControls.CurrentSimulationCounts
        Me.gbWarningNoReport = New System.Windows.Forms.GroupBox
        Me.lbWarningNoReport = New System.Windows.Forms.Label
        Me.gbWarningNoReport.SuspendLayout()
        Me.SuspendLayout()
        '
        'ucCurrentSimulationCounts
        '
        Me.ucCurrentSimulationCounts.Location = New System.Drawing.Point(8, 8)
        Me.ucCurrentSimulationCounts.Name = "ucCurrentSimulationCounts"
        Me.ucCurrentSimulationCounts.Size = New System.Drawing.Size(280, 40)
        Me.ucCurrentSimulationCounts.TabIndex = 0
        '
        'gbWarningNoReport
        '
        Me.gbWarningNoReport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbWarningNoReport.Controls.Add(Me.lbWarningNoReport)
        Me.gbWarningNoReport.Location = New System.Drawing.Point(8, 60)
        Me.gbWarningNoReport.Name = "gbWarningNoReport"
        Me.gbWarningNoReport.Size = New System.Drawing.Size(280, 96)
        Me.gbWarningNoReport.TabIndex = 14
        Me.gbWarningNoReport.TabStop = False
        Me.gbWarningNoReport.Text = "notice"
        '
        'lbWarningNoReport
        '
        Me.lbWarningNoReport.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbWarningNoReport.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.lbWarningNoReport.Location = New System.Drawing.Point(16, 16)
        Me.lbWarningNoReport.Name = "lbWarningNoReport"
        Me.lbWarningNoReport.Size = New System.Drawing.Size(248, 64)
        Me.lbWarningNoReport.TabIndex = 1
        '
        'reportTabGeneral
        '
        Me.Controls.Add(Me.gbWarningNoReport)
        Me.Controls.Add(Me.ucCurrentSimulationCounts)
        Me.Text = "General"
        Me.Name = "reportTabGeneral"
        Me.Size = New System.Drawing.Size(584, 280)
        Me.gbWarningNoReport.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
