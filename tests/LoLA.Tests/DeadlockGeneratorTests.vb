Imports PNML
Imports FiringSequences
Imports PNMLReductions
Imports Xunit

Public Class DeadlockGeneratorTests
    ''' <summary>The transition ids of the sequence's firings, in order.</summary>
    Private Shared Function Firings(fsq As FiringSequence, doc As PNMLDocument) As String()
        Dim ids As New List(Of String)
        fsq.Reset()
        While fsq.MoveNext()
            Dim hf As PNMLHalfFiring = fsq.Current(doc)
            If hf.IsConsumption Then ids.Add(hf.Transition.Id)
        End While
        Return ids.ToArray()
    End Function

    <Fact>
    Public Sub ExecuteGivesTheFiringSequenceToAReachableDeadMarking()
        ' p1 (1) -> t1 -> p2 -> t2 -> p3, and p3 has no way out.
        Dim doc As New PNMLDocument()
        Dim p1 = Place(doc, 1), p2 = Place(doc, 0), p3 = Place(doc, 0)
        Dim t1 = Transition(doc, p1, p2), t2 = Transition(doc, p2, p3)

        Dim fsq As FiringSequence = New DeadlockGenerator().Execute(doc.ContentAsSelection)

        Assert.NotNull(fsq)
        Assert.Equal(New String() {t1.Id, t2.Id}, Firings(fsq, doc))
        Assert.Equal(1, p1.Marking.Count)
    End Sub

    <Fact>
    Public Sub ExecuteGivesNoSequenceWhenNoDeadMarkingIsReachable()
        ' p1 (1) -> t1 -> p2 -> t2 -> p1: the token circles for ever.
        Dim doc As New PNMLDocument()
        Dim p1 = Place(doc, 1), p2 = Place(doc, 0)
        Transition(doc, p1, p2)
        Transition(doc, p2, p1)
        Dim generator As New DeadlockGenerator()

        Assert.True(generator.Applies(doc.ContentAsSelection))
        Assert.Null(generator.Execute(doc.ContentAsSelection))
    End Sub

    <Fact>
    Public Sub ExecuteGivesNoSequenceForNetsWithXors()
        ' LoLA's paths would not be valid firing sequences there, dead marking or not.
        Dim doc As New PNMLDocument()
        Dim p1 = Place(doc, 1), p2 = Place(doc, 0)
        Transition(doc, p1, p2, isXor:=True)
        Dim generator As New DeadlockGenerator()

        Assert.False(generator.Applies(doc.ContentAsSelection))
        Assert.Null(generator.Execute(doc.ContentAsSelection))
    End Sub
End Class
