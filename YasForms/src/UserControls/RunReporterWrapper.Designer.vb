Namespace UserControls
Partial Class RunReporterWrapper
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents runrep As YasForms.UserControls.RunReporter


    'HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.runrep = New YasForms.UserControls.RunReporter
        Me.SuspendLayout()
        '
        'runrep
        '
        Me.runrep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.runrep.Location = New System.Drawing.Point(0, 0)
        Me.runrep.Name = "runrep"
        Me.runrep.Size = New System.Drawing.Size(440, 336)
        Me.runrep.TabIndex = 0
        '
        'RunReporterWrapper
        '
        Me.Controls.Add(Me.runrep)
        Me.Text = "Old Reporting"
        Me.Name = "RunReporterWrapper"
        Me.Size = New System.Drawing.Size(440, 336)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
