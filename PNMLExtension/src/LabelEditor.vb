' Holds the PNMLObject an editor works on, set through SetSubject and read by subclasses via
' Subject. Commit does nothing unless overridden.
Imports PNML


Namespace PNMLExtension
Partial Public Class LabelEditor

private _subject as PNMLObject

Public Sub New()
    MyBase.New()
    InitializeComponent
End Sub
<System.ComponentModel.BrowsableAttribute(true)>Public Overrides Property Text as String
    Get
        Return MyBase.Text
    End Get
    Set
        MyBase.Text = Value
    End Set
End Property
Protected Function Subject() as PNMLObject
    Return _subject
End Function
Public Sub SetSubject(obj as PNMLobject)
    _subject = obj
End Sub

Public Overridable Sub Commit()
End Sub
End Class
End Namespace
