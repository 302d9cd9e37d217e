' Moves Petri nets through the Windows clipboard as PNML XML and as pictures. Copying exports a
' clone of the net, with origins shifted to the left top, as XML text under the text/xml format.
' Pasting reads the clipboard, checks that this format is present, imports the XML and shifts
' origins to the center. CopyAsImage offers a bitmap and an enhanced metafile of the drawn net.
' Failures produce Nothing or are swallowed, so callers see no exceptions.
Imports System.Windows.Forms
Imports System.Text
Imports NBmEps

Imports PNML
Imports PNMLUtilities
Imports PNMLIO
Imports PNMLImaging

Public Module CopyPaste
    ''' <summary>
    ''' Clipboard format named text/xml under which nets are stored and looked up.
    ''' </summary>
    Public XmlDataFormat As DataFormats.Format = DataFormats.GetFormat("text/xml")

    Public Function PNMLDataObject(ByVal net As PNMLNet) As DataObject
        Dim dObj As New DataObject
        Dim stringBuilder As New System.Text.StringBuilder
        Try
            ' Origins are shifted on the clone rather than on net; paste shifts them back toward
            ' the center.
            Dim doc As PNMLDocument = CType(net.Clone(), PNMLDocument)
            doc.ShiftOriginsToLeftTop()
#Disable Warning BC42104
            PNMLIO.PNMLIO.Export(doc, PNMLIO.PNMLIO.XmlStringWriter(stringBuilder), Nothing)
#Enable Warning BC42104
        Catch exc As Exception
            ' Any failure in cloning or export gives Nothing rather than a partial data object.
            Return Nothing
        End Try
        ' Only reached after a successful export; the text set is the exported XML.
        dObj.SetData(XmlDataFormat.Name, False, stringBuilder.ToString)
        Return dObj
    End Function

    ' Function to construct a pnml doc from a DataObject.
    Public Function PNMLDocFromDataObject(ByVal dataObj As IDataObject) As PNMLDocument
        Try
            ' Keeps the last pasted document across calls; if GetData returns Nothing, ToString
            ' throws and the outer Try turns that into Nothing.
            Static pNMLDocPasted As PNMLDocument = Nothing
            Dim xmlText As String = dataObj.GetData(XmlDataFormat.Name).ToString
            Try
#Disable Warning BC42104
                pNMLDocPasted = PNMLIO.PNMLIO.Import(PNMLIO.PNMLIO.XmlStringReader(xmlText, True), Nothing)
#Enable Warning BC42104
            Catch exc As Exception
                Return Nothing
            End Try
            pNMLDocPasted.ShiftOriginsToCenter()
            Return pNMLDocPasted
        Catch exc As Exception
            Return Nothing
        End Try
    End Function

    Public Sub CopyPNMLDocument(ByVal doc As PNMLDocument)
        If doc Is Nothing Then Return
        Try
            ' Clipboard errors are swallowed, so the caller gets no sign of a failed copy.
            Clipboard.SetDataObject(PNMLDataObject(doc))
        Catch exc As Exception
        End Try
    End Sub

    Public Sub CopyAsImage(ByVal net As PNMLNet, ByVal asUmlAd As Boolean, ByVal scale As Single)
        Dim bm = Imager.BitmapWithNet(net, asUmlAd, scale)
        Dim dObj As New DataObject
        ' Both bitmap and metafile are offered when available, with auto-conversion allowed, so
        ' the pasting program can pick a form.
        If Not bm Is Nothing Then dObj.SetData(DataFormats.Bitmap, True, bm)
        Dim meta = Imager.MetaFileWithNet(net, asUmlAd, scale)
        If Not meta Is Nothing Then dObj.SetData(DataFormats.EnhancedMetafile, True, meta)
        ' With neither image, the clipboard is left untouched.
        If bm Is Nothing AndAlso meta Is Nothing Then Return

        Try
            Clipboard.SetDataObject(dObj)
            Return
        Catch exc As Exception
        End Try
    End Sub

    Function PNMLDocumentToPaste() As PNMLDocument
        Dim dataObj As IDataObject
        Try
            dataObj = Clipboard.GetDataObject()
        Catch e As Runtime.Serialization.SerializationException
            Return Nothing
        Catch e As System.Runtime.InteropServices.ExternalException
            Return Nothing
        Catch exc As Exception
            Return Nothing
        End Try
        ' Without a text/xml entry there is nothing to paste as a net.
        If dataObj Is Nothing OrElse Not dataObj.GetDataPresent(XmlDataFormat.Name) Then
            Return Nothing
        End If
        Return PNMLDocFromDataObject(dataObj)
    End Function

End Module
