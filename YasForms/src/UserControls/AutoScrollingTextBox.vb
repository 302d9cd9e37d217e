Imports System.Drawing

Namespace UserControls

''' <summary>
''' TextBox that shows scrollbars only when its measured text does not fit. It is rechecked on text,
''' multiline, visibility and size changes.
''' </summary>
Public Class AutoScrollingTextBox

    Public Sub New()
        InitializeComponent()
        Me.reEvaluateScrollbarPresence()
    End Sub

    Private Sub reEvaluateScrollbarPresence()

        'if the TextBox is not displayed, we skip our checks:
        If Me.Visible = False Then
            ' The check runs again through VisibleChanged once the box is shown.
            Return
        End If
        Dim Graphics As System.Drawing.Graphics = Nothing

        Try
            Graphics = Me.CreateGraphics

            'we need to find out whether the text fits into the textbox with or without scrollbar:
            Dim MeasureFontFormatFlags As System.Drawing.StringFormatFlags = StringFormatFlags.MeasureTrailingSpaces
            If Me.RightToLeft = Windows.Forms.RightToLeft.Yes Then
                MeasureFontFormatFlags = MeasureFontFormatFlags Or StringFormatFlags.DirectionRightToLeft
            End If
            If Not WordWrap Then
                MeasureFontFormatFlags = MeasureFontFormatFlags Or StringFormatFlags.NoWrap
            End If
            'this calculates the number of chars being displayed horizontally:
            Dim textSize As SizeF = Graphics.MeasureString(Me.Text, Me.Font, If(WordWrap, Me.ClientSize.Width, Int32.MaxValue), _
                New System.Drawing.StringFormat(MeasureFontFormatFlags))
            ' Wrapped text is measured at the client width; Int32.MaxValue keeps unwrapped text from wrapping.
            Dim newWithScrollBars As ScrollBars = ScrollBars.None
            ' A debatable fudge factor on Textbox's left & right borders:
            If textSize.Width * 1.1 > Me.Width Then
                newWithScrollBars = ScrollBars.Horizontal
            End If
            Dim newHeightScrollBars As ScrollBars = ScrollBars.None
            ' Rather than using ClientSize.Height = FontHeight * Me.Lines.Length,
            ' I prefer another debatable fudge factor..
            If textSize.Height * 1.25 > Me.Height Then
                newHeightScrollBars = ScrollBars.Vertical
            End If
            ' ScrollBars is a flags enum, so both conditions combine to Both.
            Me.ScrollBars = newWithScrollBars Or newHeightScrollBars
        Finally
            Graphics.Dispose()
        End Try
    End Sub


    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        ' Evaluated before the base raises TextChanged, so handlers already see the new
        ' ScrollBars. Invalidate repaints after the change.
        reEvaluateScrollbarPresence()
        MyBase.OnTextChanged(e)
        Me.Invalidate()
    End Sub

    Private Sub AutoScrollingTextBox_MultilineChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MultilineChanged
        reEvaluateScrollbarPresence()
    End Sub

    Private Sub AutoScrollingTextBox_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        reEvaluateScrollbarPresence()
    End Sub

    Private Sub AutoScrollingTextBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        reEvaluateScrollbarPresence()
    End Sub

End Class

End Namespace
