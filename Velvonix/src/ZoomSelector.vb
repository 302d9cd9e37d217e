' User control whose Zoom property exposes the zoom observable held by its CmZoomValues member.
Imports PNMLUtilities

Namespace Velvonix
Public Class ZoomSelector
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property Zoom() As DoubleObservable
        Get
            Return CmZoomValues.Zoom
        End Get
    End Property

End Class
End Namespace
