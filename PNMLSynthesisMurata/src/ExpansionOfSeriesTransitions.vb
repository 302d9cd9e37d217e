' Grid-based modifier that passes its grid provider to the base class and derives a private node
' offset from the grid's height.
Option Strict On
Option Explicit On

Imports PNML
Imports PNML.Factories
Imports PNML.PNMLClassChecks
Imports PNMLModifiers
Namespace PNMLSynthesis.Murata
Public Class ExpansionOfSeriesTransitions
    Inherits PNMLGridBasedModifier

    Public Sub New(ByVal g As GridProvider)
        MyBase.New(g)
    End Sub

    Private ReadOnly Property nodeOffset() As Integer
        Get
            ' The offset is twice the grid height, so a height of 5 gives 10.
            Return 2 * Me.Grid.Size.Height
        End Get
    End Property

End Class
End Namespace
