Namespace Velvonix.UserControls
Partial Friend Class RoleFire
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

    Private WithEvents gbRole As System.Windows.Forms.GroupBox
    Private WithEvents lbTransitions As System.Windows.Forms.ListBox
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gbRole = New System.Windows.Forms.GroupBox()
        Me.lbTransitions = New System.Windows.Forms.ListBox()
        Me.gbRole.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbRole
        '
        Me.gbRole.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.gbRole.Controls.Add(Me.lbTransitions)
        Me.gbRole.Location = New System.Drawing.Point(0, 0)
        Me.gbRole.Name = "gbRole"
        Me.gbRole.Size = New System.Drawing.Size(128, 128)
        Me.gbRole.TabIndex = 0
        Me.gbRole.TabStop = False
        Me.gbRole.Text = "a role"
        '
        'lbTransitions
        '
        Me.lbTransitions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbTransitions.Location = New System.Drawing.Point(3, 16)
        Me.lbTransitions.Name = "lbTransitions"
        Me.lbTransitions.Size = New System.Drawing.Size(122, 108)
        Me.lbTransitions.TabIndex = 0
        '
        'RoleFire
        '
        Me.Controls.Add(Me.gbRole)
        Me.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Name = "RoleFire"
        Me.Size = New System.Drawing.Size(128, 128)
        Me.gbRole.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
