Option Strict On
Namespace UserControls
Partial Class RunReporterTabbed
    Inherits TilingTabControl

    'Component overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'RunReporterTabbed
        '
        Me.Text = "Simulation Report"
        Me.Name = "RunReporterTabbed"
        Me.Size = New System.Drawing.Size(592, 416)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
