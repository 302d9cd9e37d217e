Namespace Velvonix.UserControls
Partial Class BuildingBlock
    Inherits System.Windows.Forms.UserControl

#Region " Component Designer generated code "
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Cursor = System.Windows.Forms.Cursors.Hand
        '
        'BuildingBlock
        '
        Me.Name = "BuildingBlock"
    End Sub
#End Region

End Class
End Namespace
