' Keeps a firing sequence as an XML document whose root firingSequence element holds firing
' elements with consume and/or produce children, each such child being one half firing. A
' zero-based cursor counts these half firings in document order, with -1 meaning before the first;
' MoveNext, MovePrevious and Reset move it, and Current turns the element under it back into a
' PNMLHalfFiring resolved against a PNMLDocument. Push drops everything after the cursor, appends
' new firings and moves the cursor onto them. ReadXml replaces the document, validating when the
' installed schema compiled cleanly, and WriteXml writes it whole.
Imports System.Xml.XPath

Imports PNML
Imports PNML.Collections

Namespace FiringSequences
''''''''''''''''''''''''''''
''' FiringSequence
''''
Public Class FiringSequence : Implements Xml.Serialization.IXmlSerializable
    ''''''''''''''''''''''''
    Private _xmlDoc As Xml.XmlDocument
    ''''''''''''''''''''''''
    Private _validationEventHandler As Xml.Schema.ValidationEventHandler = New Xml.Schema.ValidationEventHandler(AddressOf ignoreSchemaValidationEvents)
    ''' <summary>
    ''' Stays Nothing when the installed schema file cannot be read or compiles with errors, and
    ''' ReadXml then loads without validation.
    ''' </summary>
    Private _schema As Xml.Schema.XmlSchema
    ''''''''''''''''''''''''
    ''' <seealso cref="FiringSequence.recordSchemaValidityEvent" />
    Private _nrErrorsInLastSchema As Integer = 0
    ''''''''''''''''''''''''
    ''' <shared />
    Private Const fsqNs As String = "http://www.petriweb.org/specs/fsq/FiringSequence.xsd"
    ''' <summary>
    ''' Every XPath query in the class passes this manager so the fsq: prefix resolves; XPath 1.0
    ''' has no default namespace, so the namespaced elements can only be matched through a prefix.
    ''' </summary>
    Private _nsMgr As Xml.XmlNamespaceManager
    ''''''''''''''''''''''''
    Private _halfFiringIdx As Integer = -1
    ''''''''''''''''''''''''
    ''' <see cref="FiringSequence._halfFiringIdx" />
    Public ReadOnly Property IsEmpty() As Boolean
        Get
            ' Probes one step back and then forward, undoing each successful move so the cursor
            ' ends where it started; for example at -1 on a non-empty sequence MovePrevious fails,
            ' MoveNext reaches 0 and MovePrevious returns to -1.
            If MovePrevious() Then
                MoveNext()
                Return False
            End If
            If MoveNext() Then
                MovePrevious()
                Return False
            End If
            ' Neither direction could move, so no half firing is reachable from the cursor.
            Return True
        End Get
    End Property
#Region "addSchemaValidation"
    ''''''''''''''''''''''''
    Private Sub ignoreSchemaValidationEvents(ByVal sender As Object, ByVal e As Xml.Schema.ValidationEventArgs)
    End Sub
    ''' <summary>
    ''' Receives validation events raised while ReadXml loads a document; by default they go to a
    ''' handler that ignores them.
    ''' </summary>
    Public Property SchemaValidationEventHandler() As Xml.Schema.ValidationEventHandler
        Get
            Return _validationEventHandler
        End Get
        Set(ByVal value As Xml.Schema.ValidationEventHandler)
            ' Nothing is ignored, so the handler attached in ReadXml is never Nothing.
            If Not value Is Nothing Then _validationEventHandler = value
        End Set
    End Property
    ''''''''''''''''''''''''
    ''' <seealso cref="FiringSequence._schema" />
    Private Function GetSchema() As Xml.Schema.XmlSchema Implements Xml.Serialization.IXmlSerializable.GetSchema
        Return _schema
    End Function
#End Region
#Region "validSchema"
    ''''''''''''''''''''''''
    ''' <seealso cref="FiringSequence._nrErrorsInLastSchema" />
    Private Sub recordSchemaValidityEvent(ByVal sender As Object, ByVal e As Xml.Schema.ValidationEventArgs)
        ' Only errors are counted; warnings leave the schema usable.
        If e.Severity = Xml.Schema.XmlSeverityType.Error Then
            _nrErrorsInLastSchema += 1
        End If
    End Sub
#End Region
    Public Sub New()
        Dim v As New Xml.Schema.ValidationEventHandler(AddressOf recordSchemaValidityEvent)
        Try
            Using fsReader As New Xml.XmlTextReader(PNMLUtilities.Installation.FullPathToFile("XMLSchema\FiringSequence.xsd"))
                _schema = Xml.Schema.XmlSchema.Read(fsReader, v)
            End Using
            _schema.Compile(v)
            ' Errors reported during both Read and Compile feed the same counter, so a schema with
            ' any error is discarded.
            If _nrErrorsInLastSchema > 0 Then _schema = Nothing
        Catch ex As Exception
            _schema = Nothing
        End Try

        ' The start document holds only an XML declaration and an empty root in the fsq namespace,
        ' the path that Clear and currentHalfFiringNode query.
        _xmlDoc = New Xml.XmlDocument()
        _xmlDoc.AppendChild(_xmlDoc.CreateXmlDeclaration("1.0", String.Empty, String.Empty))
        _xmlDoc.AppendChild(_xmlDoc.CreateElement("firingSequence", fsqNs))
        _nsMgr = PNMLUtilities.XML.RootNamespaceManager(_xmlDoc)
        ' Maps the fsq prefix used in all XPath expressions to the manager's default namespace.
        _nsMgr.AddNamespace("fsq", _nsMgr.DefaultNamespace)
        Reset()
    End Sub
    Private ReadOnly Property fsqPrefix() As String
        Get
            Return "fsq:"
        End Get
    End Property
    Public Sub ReadXml(ByVal rdr As Xml.XmlReader) Implements Xml.Serialization.IXmlSerializable.ReadXml
        Dim xRdr As Xml.XmlValidatingReader
        ' XmlValidatingReader is given an XmlTextReader directly; any other reader is converted
        ' first through PNMLUtilities.
        If TypeOf rdr Is Xml.XmlTextReader Then
            xRdr = New Xml.XmlValidatingReader(rdr)
        Else
            xRdr = New Xml.XmlValidatingReader(PNMLUtilities.XML.TextReaderFromReader(rdr))
        End If
        ' With no resolver, external resources referenced by the input are not fetched.
        xRdr.XmlResolver = Nothing
        AddHandler xRdr.ValidationEventHandler, _validationEventHandler
        ' Schema validation is only switched on when the constructor kept a schema; otherwise the
        ' document is loaded unvalidated.
        If Not GetSchema() Is Nothing Then xRdr.Schemas.Add(GetSchema()) : xRdr.ValidationType = Xml.ValidationType.Schema Else xRdr.ValidationType = Xml.ValidationType.None
        ' An XmlSchemaException from Load is caught and dropped; any other exception reaches the
        ' caller.
        Try
            _xmlDoc.Load(xRdr)
        Catch ex As Xml.Schema.XmlSchemaException
        End Try
        ' The cursor returns to before the first half firing of the loaded document.
        _halfFiringIdx = -1
    End Sub
    Public Sub WriteXml(ByVal writer As Xml.XmlWriter) Implements Xml.Serialization.IXmlSerializable.WriteXml
        ' Writes the entire document, declaration included.
        _xmlDoc.WriteTo(writer)
    End Sub
    ''' <summary>
    ''' If no element exists at the new index the increment is undone and False returned, so the
    ''' cursor stops on the last half firing.
    ''' </summary>
    Public Function MoveNext() As Boolean
        _halfFiringIdx += 1
        If currentHalfFiringNode Is Nothing Then _halfFiringIdx -= 1 : Return False
        Return True
    End Function
    Public Function MovePrevious() As Boolean
        If _halfFiringIdx < 0 Then Return False
        _halfFiringIdx -= 1
        ' Stepping from 0 to -1 counts as a successful move even though no element sits at -1.
        If _halfFiringIdx <> -1 AndAlso currentHalfFiringNode Is Nothing Then Return False
        Return True
    End Function
    Public Sub Reset()
        _halfFiringIdx = -1
    End Sub
    ''''''''''''''''''''''''
    Private Sub clearAfterCurrent()
        ' At -1 nothing is kept, so the whole sequence is emptied.
        If _halfFiringIdx < 0 Then Clear() : Return
        Dim halfFiringNode As Xml.XmlNode = currentHalfFiringNode
        If halfFiringNode Is Nothing Then Return
        With halfFiringNode
            Dim nxtConsume_produce As Xml.XmlNode
            Dim _firingNode As Xml.XmlNode
            Dim _firingSequenceNode As Xml.XmlNode
            _firingNode = .ParentNode
            ' Only the one next sibling within the firing is removed, e.g. the produce after a
            ' current consume, leaving that firing with just its consume.
            nxtConsume_produce = .NextSibling
            If Not nxtConsume_produce Is Nothing Then _firingNode.RemoveChild(nxtConsume_produce)
            _firingSequenceNode = _firingNode.ParentNode
            ' Removes whole firings after the current one, from the end, until the current firing
            ' is the last child.
            Do Until _firingSequenceNode.LastChild Is _firingNode
                _firingSequenceNode.RemoveChild(_firingSequenceNode.LastChild)
            Loop
        End With
    End Sub
    ''' <summary>
    ''' Elements are created in the fsq namespace so the prefixed XPath queries find them.
    ''' </summary>
    Private Shared Function appendNewElement(ByVal node As Xml.XmlElement, ByVal name As String) As Xml.XmlElement
        appendNewElement = node.OwnerDocument.CreateElement(name, fsqNs)
        node.AppendChild(appendNewElement)
    End Function
    ''' <summary>
    ''' Attributes carry no namespace, matching the unprefixed actor, after and place queries.
    ''' </summary>
    Private Shared Function appendNewAttribute(ByVal node As Xml.XmlElement, ByVal name As String) As Xml.XmlAttribute
        appendNewAttribute = node.OwnerDocument.CreateAttribute(name)
        node.Attributes.Append(appendNewAttribute)
    End Function
    ''' <summary>
    ''' Stores a value as an element named by name containing a text element whose text is the
    ''' value.
    ''' </summary>
    Private Shared Function appendNewPnmlAttribute(ByVal node As Xml.XmlElement, ByVal name As String, ByVal value As String) As Xml.XmlElement
        appendNewPnmlAttribute = appendNewElement(node, name)
        With appendNewElement(appendNewPnmlAttribute, "text")
            .AppendChild(node.OwnerDocument.CreateTextNode(value))
        End With
    End Function
    ''''''''''''''''''''''''
    Private Sub appendCP(ByVal transId As String)
        Dim firingNode As Xml.XmlElement

        ' A firing with empty consume and produce children adds two half firings, which is why
        ' Push with a transition id advances the cursor by two.
        firingNode = FiringSequence.appendNewElement(_xmlDoc.DocumentElement, "firing")
        firingNode.Prefix = ""
        FiringSequence.appendNewAttribute(firingNode, "actor").Value = transId
        FiringSequence.appendNewElement(firingNode, "consume")
        FiringSequence.appendNewElement(firingNode, "produce")
    End Sub
    ''''''''''''''''''''''''
    ''' <attend name="PNMLJob.ProcessingTime" />
    ''' <attend name="PNMLNetElement.Id" />
    ''' <attend name="PNMLNetElement.Name" />
    Private Sub append(ByVal hf As PNMLHalfFiring)
        Dim firingNode As Xml.XmlElement
        Dim cp As String
        Dim cp_firing As Xml.XmlElement
        Dim place As PNMLPlace
        Dim tc As PNMLTokenContent
        Dim lastToken As Xml.XmlElement

        ' Each half firing gets its own firing element, so a consumption and the matching
        ' production of a transition end up in two separate firings.
        firingNode = appendNewElement(_xmlDoc.DocumentElement, "firing")
        firingNode.Prefix = ""
        appendNewAttribute(firingNode, "actor").Value = hf.Transition.Id
        If hf.Transition.Name <> "" Then appendNewPnmlAttribute(firingNode, "actorname", hf.Transition.Name)
        ' The delay is only written for productions with a nonzero processing time; Current reads
        ' it back from the after attribute and uses 0 when absent.
        If hf.Job.ProcessingTime <> 0 AndAlso Not hf.IsConsumption Then appendNewAttribute(firingNode, "after").Value = hf.Job.ProcessingTime.ToString()
        If hf.IsConsumption Then
            cp = "consume"
        Else
            cp = "produce"
        End If
        cp_firing = appendNewElement(firingNode, cp)
        ' One token element per token content, e.g. a place holding three token contents gives
        ' three token elements naming that place.
        For Each place In hf.Tokens
            For Each tc In hf.Tokens.Item(place)
                lastToken = appendNewElement(cp_firing, "token")
                appendNewAttribute(lastToken, "place").Value = place.Id
                If place.Name <> "" Then appendNewPnmlAttribute(lastToken, "placename", place.Name)
            Next tc
        Next place
    End Sub
    ''''''''''''''''''''''''
    ''' <seealso cref="FiringSequence.clearAfterCurrent" />
    ''' <seealso cref="FiringSequence.append" />
    ''' <seealso cref="FiringSequence._halfFiringIdx" />
    Public Sub Push(ByVal hf As PNMLHalfFiring)
        ' Everything after the cursor is dropped first, so the appended element lands exactly at
        ' the next index; e.g. cursor 2 of five half firings keeps three, appends a fourth and
        ' moves to 3.
        clearAfterCurrent()
        append(hf)
        _halfFiringIdx += 1
    End Sub
    ''''''''''''''''''''''''
    ''' <seealso cref="FiringSequence.clearAfterCurrent" />
    ''' <seealso cref="FiringSequence.appendCP" />
    ''' <seealso cref="FiringSequence._halfFiringIdx" />
    Public Sub Push(ByVal transId As String)
        clearAfterCurrent()
        appendCP(transId)
        ' The cursor ends on the new produce element, e.g. -1 on an empty sequence becomes 1.
        _halfFiringIdx += 2
    End Sub
    ''''''''''''''''''''''''
    Public Sub Clear()
        Reset()
        ' If the loaded document has no root at this path, nothing is removed, though the cursor
        ' is still reset.
        Dim fsqNode As Xml.XmlNode = _xmlDoc.SelectSingleNode("/" & fsqPrefix & "firingSequence", _nsMgr)
        If fsqNode Is Nothing Then Return
        With fsqNode
            Do Until .ChildNodes.Count = 0
                .RemoveChild(.LastChild)
            Loop
        End With
    End Sub
    ''''''''''''''''''''''''
    Private Function getSingleValue(ByVal node As Xml.XmlNode, ByVal expr As String, ByVal defaultValue As String) As String
        ' Returns defaultValue when the node or the match is missing, e.g. a firing without an
        ' after attribute gives "0" in Current.
        If node Is Nothing Then Return defaultValue
        Dim nd As Xml.XmlNode = node.SelectSingleNode(expr, _nsMgr)
        ' Retried without the namespace manager when the prefixed lookup finds nothing.
        If nd Is Nothing Then nd = node.SelectSingleNode(expr)
        If nd Is Nothing Then Return defaultValue
        Return nd.Value
    End Function
    ''''''''''''''''''''''''
    ''' <seealso cref="FiringSequence._halfFiringIdx" />
    Private ReadOnly Property currentHalfFiringNode() As Xml.XmlNode
        Get
            If _halfFiringIdx < 0 Then Return Nothing
            ' XPath positions start at 1, hence index plus one; e.g. index 1 with firings holding
            ' consume, produce and then produce selects the first produce.
            Return _xmlDoc.SelectSingleNode("(/" & fsqPrefix & "firingSequence/" & fsqPrefix & "firing/*[local-name() = 'consume' or local-name() = 'produce'])[" & _halfFiringIdx + 1 & "]", _nsMgr)
        End Get
    End Property
    ''''''''''''''''''''''''
    ''' <seealso cref="FiringSequence.currentHalfFiringNode" />
    Public Function Current(ByVal doc As PNMLDocument) As PNMLHalfFiring
        Dim firingNode As Xml.XmlNode = currentHalfFiringNode()
        If firingNode Is Nothing Then Return Nothing
        Dim isConsume As Boolean
        Dim transId As String
        Dim transition As PNMLTransition = Nothing
        Dim ne As PNMLElement
        Dim processingTime As Double
        Dim cp, tokenPlaceId As String
        Dim tokenPlaceNod As Xml.XmlNode
        Dim tokenPlace As PNMLElement
        Dim p As PNMLPlace
        Dim markedPlaces As PNMLPlaceMarking

        ' The transition comes from the actor attribute of the enclosing firing; an unknown id or
        ' a non-transition element yields Nothing.
        transId = getSingleValue(firingNode, "../@actor", "")
        ne = doc.NetElementByID(transId)
        If ne Is Nothing OrElse Not TypeOf ne Is PNMLTransition Then Return Nothing
        transition = ne
        processingTime = 0
        Try
            ' A missing after attribute yields "0"; an unparsable value leaves the processing time
            ' at 0.
            processingTime = Convert.ToDouble(getSingleValue(firingNode, "../@after", "0"))
        Catch frmt As FormatException
        End Try
        ' LocalName ignores any prefix, so prefixed and unprefixed consume and produce elements
        ' are recognised.
        cp = firingNode.LocalName
        Select Case cp
            Case "consume" : isConsume = True 'Consuming
            Case "produce" : isConsume = False 'Producing
            Case Else : Return Nothing 'No token is produced or consumed.
        End Select
        markedPlaces = New PNMLPlaceMarking()
        ' Only the count of tokens per place survives: each token element adds one new
        ' PNMLTokenContent to its place, place ids are resolved through doc.Document, and ids not
        ' naming a place are skipped.
        For Each tokenPlaceNod In firingNode.SelectNodes(fsqPrefix & "token", _nsMgr)
            tokenPlaceId = getSingleValue(tokenPlaceNod, "@place", "")
            tokenPlace = doc.Document.NetElementByID(tokenPlaceId)
            If tokenPlace Is Nothing OrElse Not TypeOf tokenPlace Is PNMLPlace Then Continue For
            p = CType(tokenPlace, PNMLPlace)
            markedPlaces.Item(p).Add(New PNMLTokenContent())
        Next
        ' The job is built from the merged marking and the processing time read above.
        Return New PNMLHalfFiring(isConsume, New PNMLJob(markedPlaces.Merged, Nothing, processingTime), transition, markedPlaces)
    End Function
End Class
''''''''''''''''''''''''''''
End Namespace
