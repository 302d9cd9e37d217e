Imports YasForms

''' <summary>
''' The editor's Import..., Export... and Export as image... jobs, through the components' own dialogs.
''' </summary>
Public Class ImportExportTests

    ''' <summary>
    ''' Opens a file through PNMLImporter's own open-file dialog: ModalAnswerer is handed the
    ''' importer's private ofdPnml dialog, fetched by Field, and the path to answer with. The retry
    ''' flag goes to Open as its third argument.
    ''' </summary>
    Private Shared Function importThroughDialog(ByVal path As String, Optional ByVal retryOnFailure As Boolean = False, Optional ByVal messages As List(Of String) = Nothing) As PNMLDocument
        Using importer As New PNMLImporter(), answerer As New ModalAnswerer(Field(Of OpenFileDialog)(importer, "ofdPnml"), path)
            Dim doc As PNMLDocument = importer.Open("", True, retryOnFailure)
            ' The messages are copied only after Open returns, so they hold what the answerer
            ' recorded during the whole call. They are dropped when no list is given.
            If messages IsNot Nothing Then messages.AddRange(answerer.Messages)
            Return doc
        End Using
    End Function

    <Fact>
    Public Sub ImporterOpensPnml()
        Dim path As String = TempFile(".pnml")
        Dim text As New Text.StringBuilder()
        ' The file is written by PNMLIO's own exporter, so the test checks that the importer reads
        ' back what the editor writes. The StringBuilder collects the XML before it goes to disk.
        PNMLIO.PNMLIO.Export(SmallNet(), PNMLIO.PNMLIO.XmlStringWriter(text))
        File.WriteAllText(path, text.ToString())

        Dim doc As PNMLDocument = importThroughDialog(path)

        Assert.Equal({"p1", "p2"}, Names(doc.place))
        ' The marking must come through too: p1 is expected to hold two marking entries.
        Assert.Equal(2, doc.place.L().Single(Function(p) p.Name = "p1").Marking.Count)
        Assert.Equal("t", doc.trans.L().Single().Name)
        ' The document keeps the path of the file it was read from.
        Assert.Equal(path, doc.FilePath)
    End Sub

    <Fact>
    Public Sub ImporterOpensLola()
        Dim path As String = TempFile(".lola")
        ' The text declares two places, two tokens on p1, and one transition that consumes from p1
        ' and produces into p2. That gives the counts checked below: 2 places, 2 tokens, 1
        ' transition, 2 arcs.
        File.WriteAllText(path, "PLACE p1, p2;" & vbLf & "MARKING p1: 2;" & vbLf & "TRANSITION t" & vbLf & "CONSUME p1: 1;" & vbLf & "PRODUCE p2: 1;" & vbLf)

        Dim doc As PNMLDocument = importThroughDialog(path)

        Assert.Equal(2, doc.place.Count)
        ' The tokens are summed over all places, so the check holds whichever place carries them.
        Assert.Equal(2, doc.place.L().Sum(Function(p) p.Marking.Count))
        Assert.Equal(1, doc.trans.Count)
        Assert.Equal(2, doc.arc.Count)
    End Sub

    <Fact>
    Public Sub ImporterOpensBpmn()
        Dim path As String = TempFile(".bpmn")
        ' The process is a start event, a task and an end event joined by two flows. The asserts
        ' expect both events to become places and the task a transition, each named by its name
        ' attribute, and each flow an arc.
        File.WriteAllText(path, "<definitions xmlns=""http://www.omg.org/spec/BPMN/20100524/MODEL""><process id=""order"">" &
            "<startEvent id=""s"" name=""received""/><task id=""a"" name=""ship""/><endEvent id=""e"" name=""done""/>" &
            "<sequenceFlow id=""f1"" sourceRef=""s"" targetRef=""a""/><sequenceFlow id=""f2"" sourceRef=""a"" targetRef=""e""/>" &
            "</process></definitions>")

        Dim doc As PNMLDocument = importThroughDialog(path)

        Assert.Equal({"done", "received"}, Names(doc.place))
        Assert.Equal("ship", doc.trans.L().Single().Name)
        Assert.Equal(2, doc.arc.Count)
    End Sub

    <Fact>
    Public Sub ImporterGivesNothingForAnUnreadableFileAndOffersARetry()
        Dim path As String = TempFile(".pnml")
        File.WriteAllText(path, "not a net")
        Dim messages As New List(Of String)

        ' Without retry, an unreadable file gives Nothing. With retry and a list, exactly one
        ' message must have been shown, because Single fails on none or on several.
        Assert.Null(importThroughDialog(path))
        Assert.Null(importThroughDialog(path, True, messages))
        Assert.Contains("could not be read", messages.Single())
    End Sub

    ''' <summary>
    ''' Does for saving what importThroughDialog does for opening, but with the exporter's sfdExport
    ''' dialog. The format follows the path's extension, as the .lola, .cpn and .txt cases show. The
    ''' list returned is what the answerer caught during Save.
    ''' </summary>
    Private Shared Function exportThroughDialog(ByVal doc As PNMLDocument, ByVal path As String) As List(Of String)
        Using exporter As New PNMLNetExporter(), answerer As New ModalAnswerer(Field(Of SaveFileDialog)(exporter, "sfdExport"), path)
            exporter.Save(New PNMLSelection(doc))
            Return answerer.Messages
        End Using
    End Function

    <Fact>
    Public Sub NetExporterSavesLola()
        Dim path As String = TempFile(".lola")

        Assert.Empty(exportThroughDialog(SmallNet(), path))

        ' The file is read back with the matching importer, not compared as text, so the check
        ' does not depend on the writer's layout.
        Dim back As PNMLDocument = PNML2Lola.IO.ImportLola(File.ReadAllText(path))
        Assert.Equal(2, back.place.Count)
        Assert.Equal(2, back.place.L().Sum(Function(p) p.Marking.Count))
        Assert.Equal(1, back.trans.Count)
    End Sub

    <Fact>
    Public Sub NetExporterSavesCpn()
        Dim path As String = TempFile(".cpn")

        Assert.Empty(exportThroughDialog(SmallNet(), path))

        ' With XmlResolver set to Nothing, Load resolves no external DTDs or entities named in the
        ' file.
        Dim cpn As New Xml.XmlDocument() With {.XmlResolver = Nothing}
        cpn.Load(path)
        Assert.Equal("workspaceElements", cpn.DocumentElement.Name)
        ' Two places, one transition and two arcs match the counts the other tests expect of
        ' SmallNet.
        Assert.Equal(2, cpn.SelectNodes("//page/place").Count)
        Assert.Equal(1, cpn.SelectNodes("//page/trans").Count)
        Assert.Equal(2, cpn.SelectNodes("//page/arc").Count)
    End Sub

    <Fact>
    Public Sub NetExporterRefusesAnUnknownFormat()
        Dim path As String = TempFile(".txt")

        ' Exactly one message is allowed, and the refused save must leave no file behind.
        Assert.Contains("Don't know which file format", exportThroughDialog(SmallNet(), path).Single())
        Assert.False(File.Exists(path))
    End Sub

    ''' <summary>The filter index picks the dialog entry, as the user would.</summary>
    Private Shared Function saveImageThroughDialog(ByVal ext As String, ByVal filterIndex As Integer) As String
        Dim path As String = TempFile(ext)
        ' The filter index goes to the answerer along with the path. That is why .eps appears with
        ' two different entries.
        Using exporter As New PNMLImageExporter(), answerer As New ModalAnswerer(Field(Of SaveFileDialog)(exporter, "sfdExport"), path, filterIndex)
            Assert.True(exporter.Save(New PNMLSelection(SmallNet()), False))
            Assert.Empty(answerer.Messages)
        End Using
        ' The path is returned after the Using block, so the caller reads the file only once the
        ' exporter and answerer are disposed.
        Return path
    End Function

    <Theory>
    <InlineData(".bmp", 1, "BM")>
    <InlineData(".eps", 3, "%!PS")>
    <InlineData(".eps", 4, "%!PS")>
    <InlineData(".gif", 5, "GIF8")>
    <InlineData(".jpg", 6, "\xFF\xD8")>
    <InlineData(".png", 7, "\x89PNG")>
    <InlineData(".tif", 8, "II*")>
    Public Sub ImageExporterSavesEachFormat(ByVal ext As String, ByVal filterIndex As Integer, ByVal start As String)
        ' Each case gives an extension, a dialog entry and the file's expected leading bytes,
        ' written with \x escapes.
        Dim bytes As Byte() = File.ReadAllBytes(saveImageThroughDialog(ext, filterIndex))

        ' Regex.Unescape turns the \x escapes into single characters, and code page 28591 maps
        ' each byte to the character with the same code. So the first expected.Length bytes
        ' compare one to one: "\x89PNG" becomes 4 characters and checks 4 bytes.
        Dim expected As String = Text.RegularExpressions.Regex.Unescape(start)
        Assert.Equal(expected, Text.Encoding.GetEncoding(28591).GetString(bytes, 0, expected.Length))
    End Sub

    ''' <summary>libgdiplus records no metafile content, so only the path through the imager is checked.</summary>
    <Fact>
    Public Sub ImageExporterSavesEmf()
        ' Entry 2 lies between BMP at 1 and EPS at 3 in the filter list used above.
        Assert.True(File.Exists(saveImageThroughDialog(".emf", 2)))
    End Sub

    ''' <summary>Entry 9 is Visio 2002; any other entry uses the 2003 template.</summary>
    <Theory>
    <InlineData(9, "urn:schemas-microsoft-com:office:visio")>
    <InlineData(10, "http://schemas.microsoft.com/visio/2003/core")>
    Public Sub ImageExporterSavesVisioFromTheChosenTemplate(ByVal filterIndex As Integer, ByVal ns As String)
        ' Both templates yield XML, and the root's namespace shows which template was used.
        Dim vdx As New Xml.XmlDocument()
        vdx.Load(saveImageThroughDialog(".vdx", filterIndex))

        Assert.Equal(ns, vdx.DocumentElement.NamespaceURI)
        Dim shapes As New Xml.XmlNamespaceManager(vdx.NameTable)
        shapes.AddNamespace("v", ns)
        ' At least three shapes must sit on the pages, so the net's elements reached the drawing
        ' whatever else the template brings.
        Assert.True(vdx.SelectNodes("/v:VisioDocument/v:Pages/v:Page/v:Shapes/v:Shape", shapes).Count >= 3)
    End Sub
End Class
