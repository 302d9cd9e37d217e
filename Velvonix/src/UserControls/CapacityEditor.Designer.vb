Namespace Velvonix.UserControls
Partial Friend Class CapacityEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents gbCapacity As System.Windows.Forms.GroupBox
    Friend WithEvents rbCapacityIsLimited As System.Windows.Forms.RadioButton
    Friend WithEvents rbCapacityIsUnlimited As System.Windows.Forms.RadioButton
    Friend WithEvents nudCapacity As System.Windows.Forms.NumericUpDown
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gbCapacity = New System.Windows.Forms.GroupBox()
        Me.rbCapacityIsLimited = New System.Windows.Forms.RadioButton()
        Me.rbCapacityIsUnlimited = New System.Windows.Forms.RadioButton()
        Me.nudCapacity = New System.Windows.Forms.NumericUpDown()
        Me.gbCapacity.SuspendLayout()
        CType(Me.nudCapacity, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbCapacity
        '
        Me.gbCapacity.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbCapacity.Controls.Add(Me.rbCapacityIsLimited)
        Me.gbCapacity.Controls.Add(Me.rbCapacityIsUnlimited)
        Me.gbCapacity.Controls.Add(Me.nudCapacity)
        Me.gbCapacity.Location = New System.Drawing.Point(0, 0)
        Me.gbCapacity.Name = "gbCapacity"
        Me.gbCapacity.Size = New System.Drawing.Size(160, 96)
        Me.gbCapacity.TabIndex = 55
        Me.gbCapacity.TabStop = False
        Me.gbCapacity.Text = "capacity"
        '
        'rbCapacityIsLimited
        '
        Me.rbCapacityIsLimited.Location = New System.Drawing.Point(16, 48)
        Me.rbCapacityIsLimited.Name = "rbCapacityIsLimited"
        Me.rbCapacityIsLimited.Size = New System.Drawing.Size(16, 24)
        Me.rbCapacityIsLimited.TabIndex = 2
        '
        'rbCapacityIsUnlimited
        '
        Me.rbCapacityIsUnlimited.Location = New System.Drawing.Point(16, 24)
        Me.rbCapacityIsUnlimited.Name = "rbCapacityIsUnlimited"
        Me.rbCapacityIsUnlimited.Size = New System.Drawing.Size(80, 24)
        Me.rbCapacityIsUnlimited.TabIndex = 1
        Me.rbCapacityIsUnlimited.Text = "   unlimited"
        '
        'nudCapacity
        '
        Me.nudCapacity.Location = New System.Drawing.Point(40, 50)
        Me.nudCapacity.Name = "nudCapacity"
        Me.nudCapacity.Size = New System.Drawing.Size(80, 20)
        Me.nudCapacity.TabIndex = 0
        Me.nudCapacity.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'CapacityEditor
        '
        Me.Controls.Add(Me.gbCapacity)
        Me.Name = "CapacityEditor"
        Me.Size = New System.Drawing.Size(160, 96)
        Me.gbCapacity.ResumeLayout(False)
        CType(Me.nudCapacity, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
