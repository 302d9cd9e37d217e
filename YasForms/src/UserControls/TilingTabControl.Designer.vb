Namespace UserControls
    Partial Class TilingTabControl
        Inherits System.Windows.Forms.UserControl

        'UserControl überschreibt den Dispose-Vorgang zum Bereinigen der Komponentenliste.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Erforderlich für den Windows Form-Designer
        Private components As System.ComponentModel.IContainer

        'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
        'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
        'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            ' TilingTabControl
            '
            Me.Name = "TilingTabControl"
            Me.Size = New System.Drawing.Size(336, 336)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
