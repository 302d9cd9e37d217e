Namespace Velvonix
Partial Class PointDisplayer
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

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private WithEvents lbPoint As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbPoint = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lbPoint
        '
        Me.lbPoint.AutoSize = True
        Me.lbPoint.CausesValidation = False
        Me.lbPoint.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbPoint.Location = New System.Drawing.Point(0, 0)
        Me.lbPoint.Name = "lbPoint"
        Me.lbPoint.Size = New System.Drawing.Size(0, 16)
        Me.lbPoint.TabIndex = 0
        Me.lbPoint.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PointDisplayer
        '
        Me.Controls.Add(Me.lbPoint)
        Me.Name = "PointDisplayer"
        Me.Size = New System.Drawing.Size(112, 24)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
