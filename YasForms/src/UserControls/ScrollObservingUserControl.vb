Option Explicit On
Option Strict On

Imports System
Imports System.Windows.Forms

Namespace UserControls
Partial Public Class ScrollObservingUserControl
    Inherits UserControl

    ''' <summary>
    ''' Win32 message codes the window gets when its vertical (&amp;H115) or horizontal (&amp;H114)
    ''' scrollbar is used; WndProc compares m.Msg against them.
    ''' </summary>
    Private Const WM_VSCROLL As Integer = &H115
    Private Const WM_HSCROLL As Integer = &H114

    Public Const ScrollIsDetected As Boolean = True


    ''' <summary>
    ''' Raised once per scroll message, so one drag can raise it many times; the argument is the
    ''' nested ScrollEventArgs declared below, which carries only the orientation.
    ''' </summary>
    Public Event Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs)

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Scroll is raised after base processing, so handlers see the new position.
    ''' </summary>
    Protected Overloads Overrides Sub WndProc(ByRef m As Message)
        MyBase.WndProc(m)

        ' Every other message passes through untouched; only these two codes raise Scroll.
        If m.Msg = WM_HSCROLL Then
            RaiseEvent Scroll(Me, New ScrollEventArgs(ScrollEventArgs.ScrollOrientation.HorizontalScroll))
        ElseIf m.Msg = WM_VSCROLL Then
            RaiseEvent Scroll(Me, New ScrollEventArgs(ScrollEventArgs.ScrollOrientation.VerticalScroll))
        End If
    End Sub



    ''' <summary>
    ''' Nested type that hides the Windows Forms ScrollEventArgs inside this class; it carries only
    ''' the orientation.
    ''' </summary>
    Public Class ScrollEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Backing field of Orientation; the constructor fills it through the property setter.
        ''' </summary>
        Private _orientation As ScrollOrientation
        Public Enum ScrollOrientation
            HorizontalScroll
            VerticalScroll
        End Enum


        Public Sub New(ByVal orientation As ScrollOrientation)
            Me.Orientation = orientation
        End Sub


        Public Property Orientation() As ScrollOrientation
            Get
                Return _orientation
            End Get
            Set(ByVal value As ScrollOrientation)
                _orientation = value
            End Set
        End Property

    End Class

End Class
End Namespace
