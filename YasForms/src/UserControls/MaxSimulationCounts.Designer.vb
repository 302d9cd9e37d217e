Namespace UserControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MaxSimulationCounts
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents gbAutoGame As System.Windows.Forms.GroupBox
    Private WithEvents nudMaxTime As System.Windows.Forms.NumericUpDown
    Private WithEvents nudMaxNrCasesCompleted As System.Windows.Forms.NumericUpDown
    Private WithEvents lbWhile As System.Windows.Forms.Label
    Private WithEvents rbMaxTime As System.Windows.Forms.RadioButton
    Private WithEvents rbMaxNrCasesCompleted As System.Windows.Forms.RadioButton
    Private WithEvents rbMaxNrCasesGenerated As System.Windows.Forms.RadioButton
    Private WithEvents nudMaxNrCasesGenerated As System.Windows.Forms.NumericUpDown
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbAutoGame = New System.Windows.Forms.GroupBox
        Me.rbMaxNrCasesGenerated = New System.Windows.Forms.RadioButton
        Me.nudMaxNrCasesGenerated = New System.Windows.Forms.NumericUpDown
        Me.rbMaxNrCasesCompleted = New System.Windows.Forms.RadioButton
        Me.rbMaxTime = New System.Windows.Forms.RadioButton
        Me.nudMaxTime = New System.Windows.Forms.NumericUpDown
        Me.nudMaxNrCasesCompleted = New System.Windows.Forms.NumericUpDown
        Me.lbWhile = New System.Windows.Forms.Label
        Me.gbAutoGame.SuspendLayout()
        CType(Me.nudMaxNrCasesGenerated, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMaxTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMaxNrCasesCompleted, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbAutoGame
        '
        Me.gbAutoGame.Controls.Add(Me.rbMaxNrCasesGenerated)
        Me.gbAutoGame.Controls.Add(Me.nudMaxNrCasesGenerated)
        Me.gbAutoGame.Controls.Add(Me.rbMaxNrCasesCompleted)
        Me.gbAutoGame.Controls.Add(Me.rbMaxTime)
        Me.gbAutoGame.Controls.Add(Me.nudMaxTime)
        Me.gbAutoGame.Controls.Add(Me.nudMaxNrCasesCompleted)
        Me.gbAutoGame.Controls.Add(Me.lbWhile)
        Me.gbAutoGame.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbAutoGame.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.gbAutoGame.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbAutoGame.Location = New System.Drawing.Point(0, 0)
        Me.gbAutoGame.Name = "gbAutoGame"
        Me.gbAutoGame.Size = New System.Drawing.Size(128, 192)
        Me.gbAutoGame.TabIndex = 54
        Me.gbAutoGame.TabStop = False
        Me.gbAutoGame.Text = "Automatic simulation"
        '
        'rbMaxNrCasesGenerated
        '
        Me.rbMaxNrCasesGenerated.Location = New System.Drawing.Point(16, 80)
        Me.rbMaxNrCasesGenerated.Name = "rbMaxNrCasesGenerated"
        Me.rbMaxNrCasesGenerated.Size = New System.Drawing.Size(96, 24)
        Me.rbMaxNrCasesGenerated.TabIndex = 57
        Me.rbMaxNrCasesGenerated.Text = "# generated ="
        '
        'nudMaxNrCasesGenerated
        '
        Me.nudMaxNrCasesGenerated.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudMaxNrCasesGenerated.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudMaxNrCasesGenerated.Location = New System.Drawing.Point(48, 104)
        Me.nudMaxNrCasesGenerated.Maximum = New Decimal(New Integer() {2147483647, 0, 0, 0})
        Me.nudMaxNrCasesGenerated.Name = "nudMaxNrCasesGenerated"
        Me.nudMaxNrCasesGenerated.Size = New System.Drawing.Size(64, 20)
        Me.nudMaxNrCasesGenerated.TabIndex = 56
        Me.nudMaxNrCasesGenerated.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'rbMaxNrCasesCompleted
        '
        Me.rbMaxNrCasesCompleted.Location = New System.Drawing.Point(16, 128)
        Me.rbMaxNrCasesCompleted.Name = "rbMaxNrCasesCompleted"
        Me.rbMaxNrCasesCompleted.Size = New System.Drawing.Size(96, 24)
        Me.rbMaxNrCasesCompleted.TabIndex = 55
        Me.rbMaxNrCasesCompleted.Text = "# completed ="
        '
        'rbMaxTime
        '
        Me.rbMaxTime.Location = New System.Drawing.Point(16, 40)
        Me.rbMaxTime.Name = "rbMaxTime"
        Me.rbMaxTime.Size = New System.Drawing.Size(64, 16)
        Me.rbMaxTime.TabIndex = 54
        Me.rbMaxTime.Text = "time >"
        '
        'nudMaxTime
        '
        Me.nudMaxTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudMaxTime.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudMaxTime.Location = New System.Drawing.Point(48, 56)
        Me.nudMaxTime.Maximum = New Decimal(New Integer() {2147483647, 0, 0, 0})
        Me.nudMaxTime.Name = "nudMaxTime"
        Me.nudMaxTime.Size = New System.Drawing.Size(64, 20)
        Me.nudMaxTime.TabIndex = 40
        Me.nudMaxTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudMaxTime.ThousandsSeparator = True
        '
        'nudMaxNrCasesCompleted
        '
        Me.nudMaxNrCasesCompleted.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudMaxNrCasesCompleted.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudMaxNrCasesCompleted.Location = New System.Drawing.Point(48, 152)
        Me.nudMaxNrCasesCompleted.Maximum = New Decimal(New Integer() {2147483647, 0, 0, 0})
        Me.nudMaxNrCasesCompleted.Name = "nudMaxNrCasesCompleted"
        Me.nudMaxNrCasesCompleted.Size = New System.Drawing.Size(64, 20)
        Me.nudMaxNrCasesCompleted.TabIndex = 44
        Me.nudMaxNrCasesCompleted.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbWhile
        '
        Me.lbWhile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbWhile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbWhile.Location = New System.Drawing.Point(8, 16)
        Me.lbWhile.Name = "lbWhile"
        Me.lbWhile.Size = New System.Drawing.Size(106, 16)
        Me.lbWhile.TabIndex = 48
        Me.lbWhile.Text = "continues until ..."
        Me.lbWhile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MaxSimulationCounts
        '
        Me.Controls.Add(Me.gbAutoGame)
        Me.Name = "MaxSimulationCounts"
        Me.Size = New System.Drawing.Size(128, 192)
        Me.gbAutoGame.ResumeLayout(False)
        CType(Me.nudMaxNrCasesGenerated, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMaxTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMaxNrCasesCompleted, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
