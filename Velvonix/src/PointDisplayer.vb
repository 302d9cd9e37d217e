' User control that shows a given point as text in its label.
Namespace Velvonix
Public Class PointDisplayer
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub SetPoint(ByVal p As Point)
        lbPoint.Text = p.ToString
    End Sub
End Class
End Namespace
