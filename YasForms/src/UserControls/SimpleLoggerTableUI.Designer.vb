Namespace UserControls
Partial Class SimpleLoggerTableUI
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dgLog = New BaseControls.UserControls.DataGridWithSaving
        Me.SuspendLayout()
        '
        'dgLog
        '
        Me.dgLog.DataSource = Nothing
        Me.dgLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgLog.Location = New System.Drawing.Point(0, 0)
        Me.dgLog.Name = "dgLog"
        Me.dgLog.Size = New System.Drawing.Size(320, 232)
        Me.dgLog.TabIndex = 0
        '
        'SimpleLoggerTableUI
        '
        Me.Controls.Add(Me.dgLog)
        Me.Text = "Simple Logger"
        Me.Name = "SimpleLoggerTableUI"
        Me.Size = New System.Drawing.Size(320, 232)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgLog As BaseControls.UserControls.DataGridWithSaving

End Class
End Namespace
