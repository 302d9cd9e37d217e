' Modifier that applies only to selections containing at least one place, so a selection of
' transitions alone is rejected.
Option Strict On
Option Explicit On

Imports PNML
Imports PNML.Factories
Imports PNML.PNMLClassChecks
Imports PNMLModifiers
Namespace PNMLSynthesis.Murata
Public Class PNMLLoopAddition
    Inherits PNMLModifier

    Protected Overrides Function applies(ByVal sel As PNML.IPNMLSelectionRO) As Boolean
        Return sel.Places.Count > 0
    End Function

End Class
End Namespace
