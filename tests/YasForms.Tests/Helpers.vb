Imports System.Reflection

''' <summary>
''' The nets the tests use, and access to the private parts of the components under test.
''' </summary>
Friend Module Helpers
    Function Place(ByVal doc As PNMLDocument, ByVal name As String, ByVal cased As Boolean, ByVal x As Integer) As PNMLPlace
        Return New PNMLPlace(False, cased, New Point(x, 50), New Size(20, 20), doc) With {.Name = name}
    End Function

    Function Trans(ByVal doc As PNMLDocument, ByVal name As String, ByVal time As Double, ByVal x As Integer) As PNMLTransition
        Return New PNMLTransition(False, New Point(x, 50), New Size(20, 20), doc) With {.Name = name, .ProcessingTimeMean = time}
    End Function

    ''' <summary>p1 (2 tokens) -> t -> p2</summary>
    Function SmallNet() As PNMLDocument
        Dim doc As New PNMLDocument()
        Dim p1 = Place(doc, "p1", False, 50)
        Dim t = Trans(doc, "t", 0, 100)
        Dim p2 = Place(doc, "p2", False, 150)
        Connecting.Connect(p1, t)
        Connecting.Connect(t, p2)
        p1.Marking.Add(New PNMLTokenContent())
        p1.Marking.Add(New PNMLTokenContent())
        Return doc
    End Function

    ''' <summary>emitter e (time 1) -> p -> t (time 0.5) -> q -> collector c</summary>
    Function EmitterToCollector() As PNMLDocument
        Dim doc As New PNMLDocument()
        Dim e = Trans(doc, "e", 1, 50)
        Dim p = Place(doc, "p", True, 100)
        Dim t = Trans(doc, "t", 0.5, 150)
        Dim q = Place(doc, "q", True, 200)
        Dim c = Trans(doc, "c", 0, 250)
        Connecting.Connect(e, p)
        Connecting.Connect(p, t)
        Connecting.Connect(t, q)
        Connecting.Connect(q, c)
        Return doc
    End Function

    Function TempFile(ByVal ext As String) As String
        Return Path.Combine(Path.GetTempPath(), "yasforms-" & Guid.NewGuid().ToString("N") & ext)
    End Function

    ''' <summary>The members of a PNML collection, in its order.</summary>
    <Runtime.CompilerServices.Extension()>
    Function L(Of T As Class)(ByVal items As PNML.Collections.IPNMLEnumerable(Of T)) As List(Of T)
        Dim list As New List(Of T)
        For Each item As T In items
            list.Add(item)
        Next
        Return list
    End Function

    Function Names(Of T As PNMLObject)(ByVal items As PNML.Collections.IPNMLEnumerable(Of T)) As String()
        Return items.L().Select(Function(i) i.Name).OrderBy(Function(n) n).ToArray()
    End Function

    ''' <summary>A private field of a component (WithEvents fields are kept as _name).</summary>
    Function Field(Of T)(ByVal obj As Object, ByVal name As String) As T
        Dim ty As Type = obj.GetType()
        Dim fi As FieldInfo = Nothing
        While fi Is Nothing
            fi = If(ty.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance), ty.GetField("_" & name, BindingFlags.NonPublic Or BindingFlags.Instance))
            ty = ty.BaseType
        End While
        Return CType(fi.GetValue(obj), T)
    End Function

    ''' <summary>A control inside another, by its designer name.</summary>
    Function Child(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True).Single(), T)
    End Function
End Module

''' <summary>
''' While alive, answers the modal dialogs that open on this thread: the given file dialog gets the
''' path (and filter index, 1-based) and is confirmed; message boxes are recorded as
''' "caption: text" and closed. It fills in the parts of Mono's own (managed) dialogs.
''' </summary>
Friend Class ModalAnswerer
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly _timer As New Timer With {.Interval = 50}
    Private _dialog As FileDialog
    Private ReadOnly _path As String
    Private ReadOnly _filterIndex As Integer

    Sub New(Optional ByVal dialog As FileDialog = Nothing, Optional ByVal path As String = Nothing, Optional ByVal filterIndex As Integer = 0)
        _dialog = dialog
        _path = path
        _filterIndex = filterIndex
        AddHandler _timer.Tick, AddressOf answer
        _timer.Start()
    End Sub

    Private Function dialogPart(Of T)(ByVal name As String) As T
        Return CType(GetType(FileDialog).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_dialog), T)
    End Function

    Private Sub answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(f.Text & ": " & CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.Close()
            End If
        Next
        If _dialog Is Nothing Then Return
        Dim form As Form = dialogPart(Of Form)("form")
        If form Is Nothing OrElse Not form.Visible Then Return
        If _filterIndex > 0 Then dialogPart(Of ComboBox)("fileTypeComboBox").SelectedIndex = _filterIndex - 1
        dialogPart(Of ComboBox)("fileNameComboBox").Text = _path
        dialogPart(Of Button)("openSaveButton").PerformClick()
        _dialog = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop()
        _timer.Dispose()
    End Sub
End Class
