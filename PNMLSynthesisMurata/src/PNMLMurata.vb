' Defines Petri-net modifiers: two are applicable only when the selection is non-empty in
' transitions or in places, one adds nothing to its base, and two grid-based ones pass their grid
' provider to the base and derive a node offset from the grid height.
Imports PNML
Imports PNMLModifiers
Namespace PNMLSynthesis.Murata

    Public Class PNMLPlaceLoopAddition : Inherits PNMLModifier

        ''' <summary>
        ''' Applies only when at least one transition is selected; places are not checked.
        ''' </summary>
        Protected Overrides ReadOnly Property applies(ByVal sel As PNML.IPNMLSelectionRO) As Boolean
            Get
                Return sel.Transitions.Count > 0
            End Get
        End Property

    End Class

    Public Class PNMLLoopAddition : Inherits PNMLModifier
        ''' <summary>
        ''' Applies only when at least one place is selected; transitions are not checked.
        ''' </summary>
        Protected Overrides ReadOnly Property applies(ByVal sel As PNML.IPNMLSelectionRO) As Boolean
            Get
                Return sel.Places.Count > 0
            End Get
        End Property

    End Class


    Public Class PNMLDuplicateNode : Inherits PNMLModifier

    End Class

    Public Class ExpansionOfSeriesTransitions : Inherits PNMLGridBasedModifier

        Public Sub New(ByVal g As GridProvider)
            MyBase.New(g)
        End Sub

        ''' <summary>
        ''' The offset is twice the grid height, so a grid height of 10 gives 20.
        ''' </summary>
        Private ReadOnly Property nodeOffset As Integer
            Get
                Return 2 * Grid.Size.Height
            End Get
        End Property

    End Class

    Public Class ExpansionOfSeriesPlaces : Inherits PNMLGridBasedModifier

        Public Sub New(ByVal g As GridProvider)
            MyBase.New(g)
        End Sub

        ''' <summary>
        ''' Uses the same rule as the transition variant, so a grid height of 10 gives 20.
        ''' </summary>
        Private ReadOnly Property nodeOffset As Integer
            Get
                Return 2 * Grid.Size.Height
            End Get
        End Property

    End Class

End Namespace
