' Scans the selection's place entries and reports True at the first place that holds a non-empty
' marking while having an empty postset, otherwise False.
Option Strict On
Imports PNML 
Imports PNML.Collections

Namespace PNMLProperties
Public Class PNMLHasMarkedFinalPlace
    Inherits PNMLProperty
    ''' <summary>
    '''   Selection contains a marked place without outgoing transitions
    ''' </summary>
    Overrides Default ReadOnly Property Applies(ByVal sel As PNML.IPNMLSelectionRO) As Boolean
        Get
            Dim place As PNML.PNMLPlace
            Dim refp As PNML.PNMLRefOrPlace

            For Each refp In sel.RefOrPlaces
                ' Each entry is tested through its MyPlace place.
                place = refp.MyPlace
                If Not place.Marking.IsEmpty AndAlso place.Postset.IsEmpty() Then Return True
            Next
            ' An empty selection also reaches here and yields False.
            Return False
        End Get
    End Property
End Class 'PNMLHasMarkedFinalPlace
End Namespace 'PNMLProperties
