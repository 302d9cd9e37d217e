' Passes the edited object straight through to pe, and retitles the window whenever a non-null
' object is assigned.
Imports PNML

Namespace Forms
Public Class PropertyEditorForm

    Public Property SelectedObject() As IPNMLObject
        Get
            Return pe.SelectedObject
        End Get
        Set(ByVal value As IPNMLObject)
            pe.SelectedObject = value
            ' Assigning Nothing leaves the previous title unchanged.
            If value IsNot Nothing Then
                Me.Text = "Edit " & value.kind & " " & value.ToString & " ..."
            End If
        End Set
    End Property

End Class
End Namespace
