' Wraps a single TextBox, tbText, in a user control. Its text, font, multiline, read-only and
' selection state and the usual editing commands each delegate straight to that box. Changes to
' the box's text are re-raised as this control's own TextChanged event, and Ctrl+A selects all
' text.
Namespace UserControls
Public Class TextControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Shadows the inherited event so that subscribers are told about changes in the inner box,
    ''' with this control as the sender.
    ''' </summary>
    Public Shadows Event TextChanged(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen

    End Sub


    Public Property Multiline() As Boolean
        Get
            Return tbText.Multiline
        End Get
        Set(ByVal value As Boolean)
            tbText.Multiline = value
        End Set
    End Property

    Public Property TextFont() As Font
        Get
            Return tbText.Font
        End Get
        Set(ByVal value As Font)
            tbText.Font = value
        End Set
    End Property

#Region "Standard Text properties"
    Public Overrides Property Text() As String
        Get
            Return tbText.Text
        End Get
        Set(ByVal value As String)
            ' The base Text is set as well so the two stay equal, but the getter always reads the
            ' inner box.
            MyBase.Text = value
            tbText.Text = value
        End Set
    End Property

#Region "non saved Text properties"
    Public Property SelectedText() As String
        Get
            Return tbText.SelectedText
        End Get
        Set(ByVal value As String)
            tbText.SelectedText = value
        End Set
    End Property

    Public Property [ReadOnly]() As Boolean
        Get
            Return tbText.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            tbText.ReadOnly = value
        End Set
    End Property

#End Region
#End Region

#Region "Standard TextEditor interface"

    Public Sub Clear()
        tbText.Clear()
    End Sub
    Public Sub ClearUndo()
        tbText.ClearUndo()
    End Sub
    Public Sub Copy()
        tbText.Copy()
    End Sub
    Public Sub Cut()
        tbText.Cut()
    End Sub
    Public Sub Paste()
        tbText.Paste()
    End Sub
    Public Sub SelectAll()
        tbText.SelectAll()

    End Sub
    Public Sub Undo()
        tbText.Undo()

    End Sub
    Public ReadOnly Property CanUndo() As Boolean
        Get
            Return tbText.CanUndo
        End Get
    End Property
#End Region

    Private Sub tbText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbText.KeyDown
        ' This is an exact match on Modifiers: with Ctrl+Shift or Ctrl+Alt held the comparison
        ' fails, so Ctrl+A only works with Ctrl alone.
        If e.Modifiers = Keys.Control Then
            Select Case e.KeyCode

                Case Keys.A
                    SelectAll()
            End Select
        End If
    End Sub

    Private Sub tbText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbText.TextChanged
        ' Passes Me as the sender, so handlers see the wrapper and never tbText.
        RaiseEvent TextChanged(Me, e)
    End Sub

End Class
End Namespace
