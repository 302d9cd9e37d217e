Namespace Velvonix
Partial Class DesignSurface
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'DesignSurface
        '
        Me.AllowDrop = True
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(640, 480)
        Me.BackColor = System.Drawing.Color.White
        Me.Location = New System.Drawing.Point(0, 32)
        Me.Name = "DesignSurface"
        Me.Size = New System.Drawing.Size(640, 480)

    End Sub

End Class
End Namespace
