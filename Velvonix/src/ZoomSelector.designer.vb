Namespace Velvonix
Partial Class ZoomSelector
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

    Public WithEvents CmZoomValues As ZoomContextMenu
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ZoomSelector))
        Me.CmZoomValues = New Velvonix.ZoomContextMenu()
        Me.pbMagnGlass = New System.Windows.Forms.PictureBox()
        Me.SuspendLayout()
        '
        'pbMagnGlass
        '
        Me.pbMagnGlass.ContextMenu = Me.CmZoomValues
        Me.pbMagnGlass.Image = CType(resources.GetObject("pbMagnGlass.Image"), System.Drawing.Image)
        Me.pbMagnGlass.Location = New System.Drawing.Point(0, 0)
        Me.pbMagnGlass.Name = "pbMagnGlass"
        Me.pbMagnGlass.Size = New System.Drawing.Size(16, 16)
        Me.pbMagnGlass.TabIndex = 1
        Me.pbMagnGlass.TabStop = False
        '
        'ZoomSelector
        '
        Me.Controls.Add(Me.pbMagnGlass)
        Me.Name = "ZoomSelector"
        Me.Size = New System.Drawing.Size(16, 16)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents pbMagnGlass As System.Windows.Forms.PictureBox

End Class
End Namespace
