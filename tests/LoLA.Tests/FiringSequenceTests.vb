Imports System.IO
Imports System.Text
Imports System.Xml
Imports PNML
Imports PNML.Collections
Imports FiringSequences
Imports Xunit

Public Class FiringSequenceTests
    ''' <summary>
    ''' Builds a marking holding one token on the given place, used as the token set of a half
    ''' firing.
    ''' </summary>
    Private Shared Function Tokens(place As PNMLPlace) As PNMLPlaceMarking
        Dim marking As New PNMLPlaceMarking()
        marking.Item(place).Add(New PNMLTokenContent())
        Return marking
    End Function

    <Fact>
    Public Sub RecordedHalfFiringsReplayAfterExportAndImport()
        Dim doc As New PNMLDocument()
        Dim p1 = Place(doc, 1), p2 = Place(doc, 0)
        Dim t = Transition(doc, p1, p2)
        Dim recorded As New FiringSequence()
        ' True marks the consumption half at time 0 and False the production half with processing
        ' time 2.5; together they are one firing of t from p1 to p2.
        recorded.Push(New PNMLHalfFiring(True, New PNMLJob(Nothing, Nothing, 0), t, Tokens(p1)))
        recorded.Push(New PNMLHalfFiring(False, New PNMLJob(Nothing, Nothing, 2.5), t, Tokens(p2)))
        Dim xml As New StringBuilder()
        Using w As XmlWriter = XmlWriter.Create(xml)
            recorded.WriteXml(w)
        End Using

        Dim replayed As New FiringSequence()
        ' Current(doc) resolves what was read against doc, so the replayed half firings give back
        ' the very same transition object, as Assert.Same checks.
        replayed.ReadXml(New XmlTextReader(New StringReader(xml.ToString())))

        ' A freshly read sequence sits before its first entry, so the first MoveNext lands on the
        ' consumption.
        Assert.True(replayed.MoveNext())
        Dim consume As PNMLHalfFiring = replayed.Current(doc)
        Assert.True(consume.IsConsumption)
        Assert.Same(t, consume.Transition)
        Assert.Equal(1, consume.Tokens.Count(p1))
        Assert.True(replayed.MoveNext())
        Dim produce As PNMLHalfFiring = replayed.Current(doc)
        Assert.False(produce.IsConsumption)
        Assert.Equal(2.5, produce.Job.ProcessingTime)
        Assert.Equal(1, produce.Tokens.Count(p2))
        ' Exactly two entries came back, no more.
        Assert.False(replayed.MoveNext())
    End Sub

    <Fact>
    Public Sub PushAfterSteppingBackReplacesTheFiringsAhead()
        Dim doc As New PNMLDocument()
        Dim p1 = Place(doc, 1), p2 = Place(doc, 0)
        Dim t1 = Transition(doc, p1, p2), t2 = Transition(doc, p2, p1), t3 = Transition(doc, p1, p2)
        Dim fsq As New FiringSequence()
        ' Pushing a transition id records two half firings, which is why every id shows up twice
        ' in the expected list.
        fsq.Push(t1.Id)
        fsq.Push(t2.Id)
        Assert.False(fsq.IsEmpty)

        ' Back over t2's produce and consume, onto t1's produce.
        fsq.MovePrevious()
        fsq.MovePrevious()
        ' This push drops t2's two halves that lay ahead and appends t3's, giving t1, t1, t3, t3.
        fsq.Push(t3.Id)

        Dim ids As New List(Of String)
        ' Reset goes back before the start, so the loop visits every half firing from the first
        ' one.
        fsq.Reset()
        While fsq.MoveNext()
            ids.Add(fsq.Current(doc).Transition.Id)
        End While
        Assert.Equal(New String() {t1.Id, t1.Id, t3.Id, t3.Id}, ids)
    End Sub

    <Fact>
    Public Sub PushAfterClearIsTheCurrentFiring()
        Dim doc As New PNMLDocument()
        Dim p1 = Place(doc, 1), p2 = Place(doc, 0)
        Dim t1 = Transition(doc, p1, p2), t2 = Transition(doc, p2, p1)
        Dim fsq As New FiringSequence()
        fsq.Push(t1.Id)
        fsq.Clear()
        fsq.Push(t2.Id)
        ' After Clear, the next Push is Current at once, with no MoveNext in between.
        Assert.Same(t2, fsq.Current(doc).Transition)
    End Sub
End Class
