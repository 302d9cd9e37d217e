Namespace UserControls
Partial Class TextControl
    Inherits System.Windows.Forms.UserControl

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.tbText = New YasForms.UserControls.AutoScrollingTextBox
        Me.SuspendLayout()
        '
        'tbText
        '
        Me.tbText.AcceptsReturn = True
        Me.tbText.AcceptsTab = True
        Me.tbText.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbText.AutoSize = False
        Me.tbText.Location = New System.Drawing.Point(0, 0)
        Me.tbText.Multiline = True
        Me.tbText.Name = "tbText"
        Me.tbText.Size = New System.Drawing.Size(392, 296)
        Me.tbText.TabIndex = 1
        Me.tbText.Text = ""
        Me.tbText.WordWrap = False
        '
        'TextControl
        '
        Me.AutoScroll = True
        Me.Controls.Add(Me.tbText)
        Me.Name = "TextControl"
        Me.Size = New System.Drawing.Size(392, 296)
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents tbText As AutoScrollingTextBox
End Class
End Namespace
