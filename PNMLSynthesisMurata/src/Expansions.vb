' Defines net modifiers for Murata-style synthesis. Two only check whether they apply: one needs
' at least one transition selected, the other at least one place. One copies a selected node
' together with its connecting arcs and selects the copy. Two grid-based modifiers hold a node
' offset derived from the grid height.
Imports PNML
Imports PNML.Collections
Imports PNMLProperties
Imports PNMLModifiers
Imports PNMLClassChecks

Namespace PNMLSynthesis.Murata
Public Class PNMLPlaceLoopAddition
    Inherits PNMLModifier

    Protected Overrides Function applies(ByVal sel As PNML.IPNMLSelectionRO) As Boolean
        ' An empty selection or one holding only places does not qualify.
        Return sel.Transitions.Count() > 0
    End Function
End Class

Public Class PNMLLoopAddition
    Inherits PNMLModifier

    Protected Overrides Function applies(ByVal sel As PNML.IPNMLSelectionRO) As Boolean
        Return sel.Places.Count() > 0
    End Function
End Class

Public Class PNMLDuplicateNode
    Inherits PNMLModifier

    Protected Overrides Sub apply(ByVal sel As PNML.IPNMLSelection)
        If Not Me.applies(sel) Then Return

        'The selection contains at least one Node
        Dim e As PNMLNetElement = sel.One
        ' The subnet and its arcs are gathered before sel.Clear, while sel still holds the node.
        Dim subnet As IPNMLSelection = sel.Clone
        subnet.AddRange(sel.ConnectingArcsWithVirtual)
        sel.Clear()
        ' The counterpart of e in the copy becomes the sole selection.
        sel.Add(sel.Net.CopyFrom(subnet).Of(e))
    End Sub
End Class

Public Class ExpansionOfSeriesTransitions
    Inherits PNMLGridBasedModifier

    Sub New(ByVal g As GridProvider)
        MyBase.New(g)
    End Sub

    Private ReadOnly Property nodeOffset() As Integer
        Get
            ' A grid height of 10 gives an offset of 20.
            Return 2 * Me.Grid.Size.Height
        End Get
    End Property
End Class

Public Class ExpansionOfSeriesPlaces
    Inherits PNMLGridBasedModifier

    Sub New(ByVal g As GridProvider)
        MyBase.New(g)
    End Sub

    Private ReadOnly Property nodeOffset() As Integer
        Get
            Return 2 * Me.Grid.Size.Height
        End Get
    End Property
End Class
End Namespace
