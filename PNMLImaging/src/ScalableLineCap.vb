Imports System.Drawing.Drawing2D

Namespace PNMLImaging
Friend NotInheritable Class ScalableLineCap
    Private Unscaled As CustomLineCap = Nothing

    Friend Shared none As ScalableLineCap
    Friend Shared epnmlArrow As ScalableLineCap
    Friend Shared epnmlInhibitor As ScalableLineCap
    Friend Shared epnmlResetter As ScalableLineCap
    Friend Shared umlCompositeArrow As ScalableLineCap
    Friend Shared umlShared As ScalableLineCap
    Friend Shared umlGeneralization As ScalableLineCap
    Friend Shared umlActivityDiagram As ScalableLineCap

    ''' <summary>
    ''' Returns a copy of the cap with the given width scale, or Nothing
    ''' if there is no cap.
    ''' </summary>
    Friend Function Scaled(ByVal factor As Single) As CustomLineCap
        Dim capCopy As CustomLineCap
        ' A holder without a cap yields Nothing, so callers must allow for a line end with no
        ' shape.
        If Unscaled Is Nothing Then
            capCopy = Nothing
        Else
            ' Clone first, so setting WidthScale leaves the stored unscaled cap unchanged for
            ' later calls.
            capCopy = CType(Unscaled.Clone(), CustomLineCap)
            capCopy.WidthScale = factor
        End If
        Return capCopy
    End Function
End Class
End Namespace
