' Edits a capacity as either a limited count, taken from the numeric up-down, or as unlimited,
' which is represented by Integer.MaxValue. The Capacity property converts between that integer
' and the two radio buttons, and the checked-change handlers enable the numeric box only while the
' limited option is selected.
Option Explicit On 
Option Strict On

Namespace Velvonix.UserControls
Friend Class CapacityEditor

#Region " Code "

    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Friend Property Capacity() As Integer
        Get
            If Me.rbCapacityIsLimited.Checked Then
                Return CInt(Me.nudCapacity.Value)
            Else
                Return Integer.MaxValue
            End If
        End Get
        Set(ByVal Value As Integer)
            ' Negative values are also treated as unlimited, so setting -1 and reading it back
            ' gives Integer.MaxValue, not -1.
            If Value < 0 OrElse Value = Integer.MaxValue Then
                Me.rbCapacityIsUnlimited.Checked = True
            Else
                Me.rbCapacityIsLimited.Checked = True
                ' The designer sets no bounds, so the maximum is raised here when a larger value arrives.
                If CDec(Value) > Me.nudCapacity.Maximum Then Me.nudCapacity.Maximum = CDec(Value)
                Me.nudCapacity.Value = CDec(Value)
            End If
        End Set
    End Property

#End Region

    Private Sub rbCapacityIsUnlimited_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbCapacityIsUnlimited.CheckedChanged

        Me.nudCapacity.Enabled = Me.rbCapacityIsLimited.Checked

    End Sub

    Private Sub rbCapacityIsLimited_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbCapacityIsUnlimited.CheckedChanged

        Me.nudCapacity.Enabled = Me.rbCapacityIsLimited.Checked

    End Sub

End Class
End Namespace
