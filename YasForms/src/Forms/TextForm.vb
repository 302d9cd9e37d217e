' Puts the text and the editability of ucText behind two properties, so callers never reach into
' the control itself.
Namespace Forms
Public Class TextForm

    Public Property Content() As String
        Get
            Return ucText.Text
        End Get
        Set(ByVal value As String)
            ucText.Text = value
        End Set
    End Property

    ''' <summary>
    ''' The name is bracketed because ReadOnly is a reserved Visual Basic keyword.
    ''' </summary>
    Public Property [ReadOnly]() As Boolean
        Get
            Return ucText.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            ucText.ReadOnly = value
        End Set
    End Property

End Class
End Namespace
