Option Strict On

Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml

Namespace UserControls
Public Class XmlControl

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The setter parses Value into the document and shows Value as the text.
    ''' Malformed XML throws and leaves an empty document.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            _xDoc = New XmlDocument
            ' Without a resolver, no external DTDs or entities are fetched while loading.
            _xDoc.XmlResolver = Nothing
            _xDoc.LoadXml(Value)
            MyBase.Text = Value
        End Set
    End Property

    Private Overloads ReadOnly Property textFromXml() As String
        Get
            Dim result As New StringBuilder
            Dim writer As New XmlTextWriter(New StringWriter(result))
            writer.Formatting = Formatting.Indented
            _xDoc.WriteContentTo(writer)
            writer.Close()
            Return result.ToString
        End Get
    End Property

    Private _xDoc As New XmlDocument

    Public Property Document() As XmlDocument
        Get
            ' A deep clone is returned, so callers cannot change the document behind the displayed
            ' text. Text the user edited is parsed again first.
            If MyBase.Text <> textFromXml Then
                Dim doc As New XmlDocument
                doc.XmlResolver = Nothing
                doc.LoadXml(MyBase.Text)
                _xDoc = doc
            End If
            Return CType(_xDoc.CloneNode(True), XmlDocument)
        End Get
        Set(ByVal Value As XmlDocument)
            ' The stored copy is independent of Value; the text shown is regenerated as indented
            ' XML.
            _xDoc = CType(Value.CloneNode(True), XmlDocument)
            MyBase.Text = textFromXml
        End Set
    End Property

End Class
End Namespace
