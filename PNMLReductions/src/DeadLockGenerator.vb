' Finds a firing sequence that leads a Petri net into a dead state. Applies rejects nets with
' pages, nodes with special arcs or XORs. Execute clones the net, shrinks the clone with Murata
' reduction steps and passes it to LoLA. It then maps LoLA's transition path back through the same
' ReductionExecuter. It returns Nothing when the checks fail or no dead state is reported.
Option Strict On
Option Explicit On

Imports FiringSequences

Namespace PNMLReductions
''' <summary>
''' Determines the firing sequence leading into a dead lock
''' state using LoLA.
''' </summary>
Public Class DeadlockGenerator
    Inherits FiringSequences.FiringSequenceGenerator

#Region " Applies "
    Public Overrides Function Applies(ByVal sel As PNML.IPNMLSelectionRO) As Boolean
        Dim p2 As New PNMLClassChecks.NodesWithSpecialArcs
        ' Any selection that contains pages is rejected, so only flat content goes on.
        If Not sel.Pages.IsEmpty() Then Return False
        If p2.Applies(sel) Then Return False

        ' lola can't guarantee the validity of the firing sequences if xors are present
        Dim p As New PNMLClassChecks.ContainsXORs
        If p.Applies(sel) Then Return False

        Return True
    End Function
#End Region

#Region " Derived Executors "
    Public Overrides Function Execute(ByVal sel As PNML.IPNMLSelectionRO) As FiringSequence
        Return Execute(CType(sel.Net, PNML.PNMLNet))
    End Function
    Public Overrides Function Execute(ByVal net As PNML.PNMLNet) As FiringSequence
        If Not Applies(net.ContentAsSelection) Then Return Nothing

        Dim doc As PNML.PNMLDocument = CType(net.Clone, PNML.PNMLDocument)
        Dim sel As PNML.IPNMLSelection = doc.ContentAsSelection
        Dim rexec As New ReductionExecuter(New IPNMLReduction() {
            New Murata.EliminationOfSelfLoopPlacesStep,
            New Murata.EliminationOfSelfLoopTransitionsStep,
            New Murata.FusionOfParallelPlaces,
            New Murata.FusionOfParallelTransitions,
            New Murata.FusionOfSeriesPlacesStep,
            New Murata.FusionOfSeriesTransitionsStep})

        ' The same executer later expands LoLA's names, so it must be the one that applied the
        ' reductions.
        rexec.Apply(sel)

        Dim lola As String = LoLACaller.LolACaller.getAnalysis(doc)
        ' A match at position 0 counts as not found, because the test is greater than zero.
        If lola.IndexOf("dead state found") > 0 Then
            ' The path text starts five characters after "PATH", which skips the word and one
            ' separator.
            Dim path As String = lola.Substring(lola.IndexOf("PATH") + 5).Trim
            Dim names As New Specialized.StringCollection
            ' Only lines before the first blank line are kept, so "t1\nt2\n\nx" yields t1 and t2.
            ' With no blank line, names stays empty.
            If path.IndexOf(vbLf & vbLf) > 0 Then
                path = path.Substring(0, path.IndexOf(vbLf & vbLf))
                names.AddRange(path.Split(vbLf.ToCharArray))
            End If

            Return Col2Firing(rexec.Expand(names))
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Names are pushed in collection order.
    ''' </summary>
    Protected Function Col2Firing(ByVal col As Specialized.StringCollection) As FiringSequence
        Dim f As New FiringSequences.FiringSequence
        Dim s As String
        For Each s In col
            f.Push(s)
        Next
        Return f
    End Function
#End Region


End Class
End Namespace
