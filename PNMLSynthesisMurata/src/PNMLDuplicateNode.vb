' Duplicates one selected node through the inherited duplicator, but only when the selection has
' no special arcs, contains no pages and holds exactly one node.
Option Strict On
Option Explicit On

Imports PNML
Imports PNML.Factories
Imports PNML.PNMLClassChecks
Imports PNML.Collections
Imports PNMLModifiers
Namespace PNMLSynthesis.Murata
Public Class PNMLDuplicateNode
    Inherits PNMLModifier

    Protected Overrides Function applies(ByVal sel As PNML.IPNMLSelectionRO) As Boolean
        If Me.hasSpecialArcs.Applies(sel) Then
            Return False
        ElseIf Not sel.Pages.IsEmpty Then
            Return False
        Else
            Return sel.Nodes.IsSingleton
        End If
    End Function

    Protected Overrides Sub apply(ByVal sel As PNML.IPNMLSelection)
        ' apply re-checks applies itself, so a selection that fails the test is left unchanged.
        If applies(sel) Then
            Me.duplicator.Apply(sel)
        End If
    End Sub

End Class
End Namespace
