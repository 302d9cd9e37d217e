' Wraps the Windows Forms clipboard so that text and PNML XML are added next to whatever formats
' are already there instead of replacing them, and so that PNML read back is parsed only when the
' XML text has changed. Two list-plus-cursor rings hold PNML documents or strings and keep a
' current position that moves on push, pop and rotate. A TextBox subclass keeps a double value
' beside its text and turns red when the text and value disagree or when a correction function
' would change the value. Option Strict Off lets the Object items returned by ArrayList be handed
' back as typed results without casts.
Option Strict Off

Imports System.Windows.Forms
Imports System.IO
Imports System.Drawing
Imports PNML

Namespace Velvonix

    ''' <summary>
    ''' this is a helper class to get over some limitations in Windows.Forms.Clipboard:
    ''' 1) clipboard can not be emptied - without technical restrictions, beyond scope of this exercise
    ''' 2) multiple or custom formats are not supported
    ''' 3) no history - first limitation restricts one-item-only clipboard.
    ''' </summary>
    ''' <remarks></remarks>
    Public Module ClipboardWithHistory

        ''''''''''''''''''''''''''''''''''''''''''''''
        '' declarations - basics
        Public XmlDataFormat As DataFormats.Format = DataFormats.GetFormat("text/xml")

        ' ''' <summary>
        ' ''' This method copies all the data in the clipboard into an IDataObject
        ' ''' </summary>
        ' ''' <returns>a DataObject which ownes a copy of all data that was originally in the clipboard</returns>
        ' ''' <remarks>
        ' ''' </remarks>
        Private Function CopyOfExistingDataObject() As System.Windows.Forms.DataObject
            ' Builds a fresh DataObject holding every format found on the clipboard, so a setter
            ' can add one format without losing the others; if the clipboard cannot be opened, an
            ' empty object comes back.
            Dim dataObj2 As New DataObject, dataObj As IDataObject
            Try
                dataObj = Clipboard.GetDataObject
            Catch ex As System.Runtime.InteropServices.ExternalException
                Return dataObj2
            End Try
            For Each s As String In dataObj.GetFormats
                dataObj2.SetData(s, dataObj.GetData(s))
            Next
            Return dataObj2
        End Function

        Private Property TextOnClipboard() As String
            Get
                Dim dataObj As IDataObject
                Try
                    dataObj = Clipboard.GetDataObject
                Catch ex As System.Runtime.InteropServices.ExternalException
                    ' An inaccessible clipboard reads as empty text, the same as a clipboard with
                    ' no text.
                    Return ""
                End Try
                ' GetData() automtically triggers a RuntimeMarshalling DragDrop. it is called only when text is present
                If (dataObj.GetDataPresent(DataFormats.Text)) Then
                    Return Convert.ToString(dataObj.GetData(DataFormats.Text))
                Else
                    Return ""
                End If
            End Get
            Set(ByVal Value As String)
                ' Starting from a copy of the current contents keeps PNML XML or other formats
                ' beside the new text.
                Dim dataObj As DataObject = CopyOfExistingDataObject()
                dataObj.SetData(DataFormats.Text, Value)
                Clipboard.SetDataObject(dataObj)
            End Set
        End Property

        ''' <summary>
        ''' Reads the "text/xml" format and parses it only when its text differs from the text
        ''' parsed last time, so repeated pastes of the same XML return the same PNMLDocument
        ''' instance. Any clipboard or parse failure gives Nothing.
        ''' </summary>
        Private Property PNMLDocumentOnClipboard() As PNML.PNMLDocument
            Get
                Try
                    Dim dataObj As IDataObject = Clipboard.GetDataObject
                    If Not dataObj.GetDataPresent(XmlDataFormat.Name) Then
                        Return Nothing
                    End If
                    Try
                        ' These Static locals keep their values between calls, so the last XML
                        ' text and its parsed document are shared by every read of this property.
                        Static PnmlAsText As String = ""
                        Static result As PNMLDocument = Nothing
                        Dim actual As String = dataObj.GetData(XmlDataFormat.Name).ToString()
                        If (actual <> PnmlAsText) Then
                            ' new petri net in clipboard
                            PnmlAsText = actual
                            result = (New XMLHandler(Nothing)).ImportPNML(New System.Xml.XmlTextReader(New System.IO.StringReader(PnmlAsText)), Nothing)
                        End If
                        Return result
                    Catch ex As Exception
                        Return Nothing
                    End Try
                Catch ex As System.Runtime.InteropServices.ExternalException
                    Return Nothing
                End Try
            End Get
            Set(ByVal Value As PNML.PNMLDocument)
                ' Nothing is ignored, so the clipboard keeps its current contents.
                If (Value Is Nothing) Then Exit Property
                Dim dataObj As DataObject = CopyOfExistingDataObject()
                ' The document is stored as its XML string with autoConvert False, so it is
                ' offered only under the "text/xml" format.
                dataObj.SetData(XmlDataFormat.Name, False, XMLHandler.ToPNML(Value))
                Try
                    ' Any exception here is swallowed, so the caller gets no sign that the copy
                    ' failed.
                    Clipboard.SetDataObject(dataObj)
                Catch ex As Exception
                    ' bug in SetDataObject, spurious exception.
                    ' see information stores at http://support.microsoft.com/?id=311169 (not mine,not tested)
                End Try
            End Set
        End Property

        ''''''''''''''''''''''
        '' Public methods, data type specific.
        Public Sub CopyText(ByVal txt As String)
            ' An empty string is not copied, so the clipboard keeps its current contents.
            If txt = "" Then Exit Sub
            TextOnClipboard = txt
        End Sub

        Public Sub CopyPNMLDocument(ByVal doc As PNMLDocument)
            PNMLDocumentOnClipboard = doc
        End Sub

        Public Sub CopyBitmap(ByVal img As Bitmap)
            If img Is Nothing Then Exit Sub
            ' Unlike text and PNML, a bitmap replaces all clipboard contents, because no copy of
            ' the existing data is merged in.
            Clipboard.SetDataObject(img)
        End Sub

        Public Function PNMLDocumentToPaste() As PNMLDocument
            ' Nothing when the clipboard has no "text/xml" data or that data cannot be parsed.
            Dim r As PNMLDocument = PNMLDocumentOnClipboard
            Return r
        End Function

        Public Sub RotatePNMLDocuments()
        End Sub
    End Module

    ''' <summary>
    ''' Push inserts after the current item and makes the new item current, wrapping to the front
    ''' when the cursor is on the last item. Pop removes the current item and steps back, wrapping
    ''' to the end. For example, with [A,B] and B current, Push C gives [C,A,B] with C current.
    ''' </summary>
    Public Class PNMLDocumentRing
        Private _items As ArrayList
        Private _currentIndex As Integer

        Public Sub New()
            _items = New ArrayList
            _currentIndex = 0
        End Sub

        Private Sub rotateindex()
            If _currentIndex < (_items.Count - 1) Then
                _currentIndex += 1
            Else
                _currentIndex = 0
            End If
        End Sub

        Private Sub antirotateindex()
            If _currentIndex > 0 Then
                _currentIndex -= 1
            Else
                ' Once the last item has been popped, this sets the index to -1; current then
                ' returns Nothing, and the next rotateindex brings the index back to 0.
                _currentIndex = _items.Count - 1
            End If
        End Sub

        Private ReadOnly Property current() As PNMLDocument
            Get
                ' Covers an empty ring and the -1 index left behind after popping the last item.
                If _currentIndex < 0 OrElse _currentIndex >= _items.Count Then Return Nothing
                Return _items(_currentIndex)
            End Get
        End Property

        Public Function Pop() As PNMLDocument
            Dim result As PNMLDocument = Me.current
            If _items.Count > 0 Then
                _items.RemoveAt(_currentIndex)
                ' avoiding calling rotateindex - losin an item.
                ' _current index is the right index :)
                antirotateindex()
            End If
            Return result
        End Function

        ''' <summary>
        ''' PNMLDoc Stack: push document
        ''' </summary>
        ''' <param name="doc"></param>
        ''' <remarks>push on top of current document</remarks>
        Public Sub Push(ByVal doc As PNMLDocument)
            If doc Is Nothing Then Exit Sub
            rotateindex()
            _items.Insert(_currentIndex, doc)
        End Sub

        ''' <summary>
        ''' Rotate. If pushed document is nothing, result is previously pushed doc.
        ''' </summary>
        ''' <param name="doc"></param>
        ''' <returns>the document that was popped</returns>
        ''' <remarks>
        ''' There will be no implement statement for this method in the interface
        ''' when implementing a pure-stack component, this method should be moved to an auxiliary class
        ''' </remarks>
        Public Function Rotate(ByVal doc As PNML.PNMLDocument) As PNML.PNMLDocument
            ' An empty ring hands the argument straight back without storing it.
            If _items.Count = 0 Then Return doc
            If doc IsNot Nothing Then
                ' Inserting after the current item and stepping back makes Pop return the old
                ' current item, leaving doc in its place. For example, with [A,B] and A current,
                ' Rotate(C) returns A and leaves [C,B] with B current.
                Push(doc)
                antirotateindex()
            End If
            Return Pop()
        End Function
    End Class

    Public Class StringRing
        Private _items As ArrayList
        Private _currentIndex As Integer

        Public Sub New()
            _items = New ArrayList
            _currentIndex = 0
        End Sub

        ''' <summary>
        ''' Every read of this property removes an item. It returns Nothing when the cursor is past
        ''' the end, which includes an empty ring. The index never drops below 0.
        ''' </summary>
        Public ReadOnly Property Pop() As String
            Get
                If _currentIndex >= _items.Count Then Return Nothing
                Pop = _items(_currentIndex)
                _items.RemoveAt(_currentIndex)
                ' leave curentIndex as it is
                If _currentIndex > 0 Then
                    _currentIndex -= 1
                End If
            End Get
        End Property

        Public Sub Push(ByVal doc As String)
            ' The cursor moves only when it is not on the last item, so a push at the last item
            ' inserts before it. For example, with [a,b] at index 1, pushing x gives [a,x,b] with
            ' x current.
            If _currentIndex < (_items.Count - 1) Then
                _currentIndex += 1
            End If
            _items.Insert(_currentIndex, doc)
            ' don't rotate
        End Sub

        Public Sub Rotate()
            ' The index can reach Count, one past the end, where Pop returns Nothing; the next
            ' Rotate wraps it to 0. For example, with two items the index goes 0, 1, 2, 0.
            If _currentIndex < _items.Count Then
                _currentIndex += 1
            Else
                _currentIndex = 0
            End If
        End Sub
    End Class

    Friend Class CorrectingDoubleTextBox
        Inherits TextBox
        Friend Delegate Function Double2DoubleDelegate(ByVal x As Double) As Double
        ''' <summary>
        ''' Holds the full-precision value. The text shows it rounded, so the two can differ.
        ''' </summary>
        Private _actualValue As Double = 0.0#

        Private Function doubleIdentity(ByVal x As Double) As Double
            Return x
        End Function

        ''' <summary>
        ''' With the identity corrector, any text that parses counts as valid.
        ''' </summary>
        Private _corrector As Double2DoubleDelegate = AddressOf doubleIdentity
        Friend Property Corrected() As Double2DoubleDelegate
            Get
                Return Me._corrector
            End Get
            Set(ByVal value As Double2DoubleDelegate)
                If value Is Nothing Then
                    ' Replacing Nothing with the identity keeps Invoke in IsValid from being
                    ' called on a null delegate.
                    Me._corrector = AddressOf doubleIdentity
                Else
                    Me._corrector = value
                End If
                ' Recolors at once, since a new corrector can change whether the current value is
                ' valid.
                markValidity()
            End Set
        End Property

        Friend Sub New()
            MyBase.New()
        End Sub

        Friend Property Value() As Double
            Get
                Return _actualValue
            End Get
            Set(ByVal val As Double)
                _actualValue = val
                ' The format gives at least one integer digit and at most two rounded decimals, so
                ' 3.14159 shows as "3.14". Setting Text raises TextChanged, which keeps 3.14159
                ' because its formatted form equals the text.
                Me.Text = _actualValue.ToString("#######0.##")
            End Set
        End Property

        Friend ReadOnly Property IsValid() As Boolean
            Get
                Try
                    ' Valid when the text and the stored value round to the same display and the
                    ' corrector maps the value to itself within 1e-9. For example, a rounding
                    ' corrector makes 3.5 invalid because 4 differs from it. Non-numeric text
                    ' throws InvalidCastException in CDbl and counts as invalid.
                    Return (CDbl(Text).ToString("#######0.##") = _actualValue.ToString("#######0.##")) AndAlso (Math.Abs(_actualValue - Corrected.Invoke(_actualValue)) < 0.000000001)
                Catch ex As InvalidCastException
                    Return False
                End Try
            End Get
        End Property

        Private Sub markValidity()
            ' A Static local in an instance method is kept per instance. It records the colour
            ' from the first call so that red can be turned back.
            Static ForeColor0 As Color = ForeColor
            If IsValid Then
                ForeColor = ForeColor0
            Else
                ForeColor = Color.Red
            End If
        End Sub

        Private Sub me_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
            Try
                ' Non-numeric text such as "abc" or "" throws here and leaves _actualValue
                ' unchanged; markValidity still runs and marks it red.
                Dim newValue As Double = CType(Text, Double)
                ' Comparing the formatted value with the raw text stops the value's own display
                ' from overwriting it with a rounded number. Typing "3.141" differs from "3.14",
                ' so it becomes the new value.
                If _actualValue.ToString("#######0.##") <> Text Then _actualValue = newValue
            Catch ex As InvalidCastException
            End Try
            markValidity()
        End Sub
    End Class
End Namespace
