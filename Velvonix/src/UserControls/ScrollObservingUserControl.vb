' User control that raises a Scroll event whenever a horizontal or vertical scroll message reaches
' its window, then lets normal processing continue.
Option Explicit On 
Option Strict On

Namespace Velvonix.UserControls
Public Class ScrollObservingUserControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Standard Win32 scroll message codes; the S suffix makes them Short literals that widen to
    ''' Int32.
    ''' </summary>
    Private Const WM_VSCROLL As Int32 = &H115S
    Private Const WM_HSCROLL As Int32 = &H114S

    Public Event Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs)
    Public Class ScrollEventArgs

        Public Enum ScrollDirection
            Horizontal
            Vertical
        End Enum

        Public Sub New(ByVal Direction As ScrollDirection)
            Me.Direction = Direction
        End Sub

        Private _direction As ScrollDirection
        Public Property Direction() As ScrollDirection
            Get
                Return _direction
            End Get
            Set(ByVal value As ScrollDirection)
                _direction = value
            End Set
        End Property
    End Class

    Protected Sub OnScroll(ByVal e As ScrollEventArgs)
        RaiseEvent Scroll(Me, e)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_HSCROLL Then
            Me.OnScroll(New ScrollEventArgs(ScrollEventArgs.ScrollDirection.Horizontal))
        ElseIf m.Msg = WM_VSCROLL Then
            Me.OnScroll(New ScrollEventArgs(ScrollEventArgs.ScrollDirection.Vertical))
        End If
        ' The base handler runs after the event, so subscribers hear of the scroll before the
        ' control moves, and scrolling itself is unchanged.
        MyBase.WndProc(m)
    End Sub
End Class
End Namespace
