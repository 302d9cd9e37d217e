Option Strict On
Imports PNML
Imports PNML.Collections

Namespace PNMLProperties
''' <summary>
''' Identify Pages that contains a Place XOR
''' </summary>
Public Class ContainsPlaceXor
    Inherits PNMLProperty

    Overrides Default ReadOnly Property Applies(ByVal sel As PNML.IPNMLSelectionRO) As Boolean
        Get
            Dim p As PNML.PNMLPage

            For Each p In sel.Pages
                ' One qualifying page is enough, so the remaining pages are not inspected.
                If p.IsPlaceXor Then Return True
            Next

            ' No pages, or none with a place XOR, gives False.
            Return False
        End Get
    End Property
End Class 'ContainsPlaceXor
End Namespace 'PNMLProperties
