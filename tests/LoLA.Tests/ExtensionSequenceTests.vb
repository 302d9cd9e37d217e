Imports System.Text
Imports System.Xml
Imports PNML
Imports PNMLExtension
Imports Xunit

Public Class ExtensionSequenceTests
    ''' <summary>Writes an element named after its tag holding each object's id; reads them back.</summary>
    Private Class Tagger
        Inherits Extension
        ''' <summary>
        ''' The tag names the element written, the elements searched for on read, and the path of
        ''' the namespace URI, so taggers with different tags stay apart.
        ''' </summary>
        Private ReadOnly _tag As String
        ''' <summary>
        ''' Each id found on read is appended with a trailing space, so ids from several nodes pile
        ''' up in one string.
        ''' </summary>
        Public ReadIds As String = ""
        Public Sub New(tag As String)
            _tag = tag
        End Sub
        Public Overrides ReadOnly Property ToolNamespace As Uri
            Get
                Return New Uri("http://example.org/" & _tag)
            End Get
        End Property
        Protected Overrides Sub readXml(node As XmlNode, obj As PNMLObject)
            ' The .// path searches every descendant of the node, not only its direct children.
            For Each tagged As XmlNode In node.SelectNodes(".//" & _tag)
                ReadIds &= tagged.InnerText & " "
            Next
        End Sub
        Protected Overrides Sub writeXml(wtr As XmlWriter, obj As PNMLObject)
            wtr.WriteElementString(_tag, obj.Id)
        End Sub
    End Class

    <Fact>
    Public Sub ASequencePassesExportAndImportToEachMemberInOrder()
        Dim doc As New PNMLDocument()
        Dim p = Place(doc, 1)
        Dim a As New Tagger("a"), b As New Tagger("b")
        Dim text As New StringBuilder()
        Using w As XmlWriter = PNMLIO.PNMLIO.XmlStringWriter(text)
            ' The Nothing between a and b must be passed over without breaking the export.
            PNMLIO.PNMLIO.Export(doc, w, New ExtensionSequence(New Extension() {a, Nothing, b}))
        End Using

        ' The pattern needs a's element directly followed by b's, which checks member order; [^>]*
        ' lets either element carry attributes.
        Assert.Matches("<a[^>]*>" & p.Id & "</a><b[^>]*>" & p.Id & "</b>", text.ToString())

        ' The same Tagger instances are reused, so ReadIds on a and b fill from the exported text;
        ' equal strings mean both members were given the same nodes.
        PNMLIO.PNMLIO.Import(PNMLIO.PNMLIO.XmlStringReader(text.ToString(), True), New ExtensionSequence(New Extension() {a, b}))
        Assert.Contains(p.Id & " ", a.ReadIds)
        Assert.Equal(a.ReadIds, b.ReadIds)
    End Sub
End Class
