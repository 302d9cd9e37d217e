' Modifier that applies only to selections containing at least one transition, so a selection of
' places alone is rejected.
Option Strict On
Option Explicit On

Imports PNML
Imports PNML.Factories
Imports PNML.PNMLClassChecks
Imports PNMLModifiers
Namespace PNMLSynthesis.Murata
Public Class PNMLPlaceLoopAddition
    Inherits PNMLModifier

    Protected Overrides Function applies(ByVal sel As PNML.IPNMLSelectionRO) As Boolean
        Return sel.Transitions.Count > 0
    End Function

End Class
End Namespace
