Namespace UserControls
Partial Class XmlControl
    Inherits TextControl

    'Erforderlich für den Windows Form-Designer
	Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
	'Sie kann mit dem Windows Form-Designer modifiziert werden.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AutoScroll = True
        Me.Name = "XmlControl"
        MyBase.SelectedText = ""

    End Sub

End Class
End Namespace
