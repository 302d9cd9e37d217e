' Lets the user set up to three simulation limits (a maximum time, a maximum number of cases
' generated and a maximum number of cases completed), each paired with a radio button and a
' numeric up-down. Each limit lives in an observable. The radio button decides whether the limit
' is defined, and the up-down holds its number. Control events write into the observables.
' Observers registered at construction copy observable changes back into the controls, so the
' limits can also be set from outside.
Imports PNMLUtilities
Namespace UserControls
Public Class MaxSimulationCounts


    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myInitialize()
    End Sub

    ''' <summary>
    ''' Hooks each reflect method to its observable, so a limit changed from outside is mirrored
    ''' into its radio button and up-down.
    ''' </summary>
    Private Sub myInitialize()
        Try
            MaxNrCasesGenerated.AddObserver(AddressOf reflectMaxNrCasesGenerated)
            MaxNrCasesCompleted.AddObserver(AddressOf reflectMaxNrCasesCompleted)
            MaxTime.AddObserver(AddressOf reflectMaxTime)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The Static local is created on the first read with value 0, and that same object is returned
    ''' on every later read for this control instance. The two count properties below work the same
    ''' way.
    ''' </summary>
    Public ReadOnly Property MaxTime() As IDoubleObservable
    Get
        Static myMaxTime As New DoubleObservable(0)
        Return myMaxTime
    End Get
    End Property
    Public ReadOnly Property MaxNrCasesGenerated() As IIntegerObservable
    Get
        Static myMaxNrCasesGenerated As New IntegerObservable(0)
        Return myMaxNrCasesGenerated
    End Get
    End Property
    Public ReadOnly Property MaxNrCasesCompleted() As IIntegerObservable
    Get
        Static myMaxNrCasesCompleted As New IntegerObservable(0)
        Return myMaxNrCasesCompleted
    End Get
    End Property
    ''' <summary>
    ''' When the limit is defined, its value is written as up-down text with up to two decimals, for
    ''' example 12.345 gives "12.35" and 500 gives "500", and the radio is checked. When the limit
    ''' is undefined, only the radio is unchecked, and the last number stays visible.
    ''' </summary>
    Private Sub reflectMaxTime()
        If MaxTime.IsDefined Then
            nudMaxTime.Text = MaxTime.Value.ToString("#######0.##")
            rbMaxTime.Checked = True
        Else
            rbMaxTime.Checked = False
        End If
    End Sub
    Private Sub reflectMaxNrCasesGenerated()
        If MaxNrCasesGenerated.IsDefined Then
            nudMaxNrCasesGenerated.Text = MaxNrCasesGenerated.Value.ToString("#######0.##")
            rbMaxNrCasesGenerated.Checked = True
        Else
            rbMaxNrCasesGenerated.Checked = False
        End If
    End Sub
    Private Sub reflectMaxNrCasesCompleted()
        If MaxNrCasesCompleted.IsDefined Then
            nudMaxNrCasesCompleted.Text = MaxNrCasesCompleted.Value.ToString("#######0.##")
            rbMaxNrCasesCompleted.Checked = True
        Else
            rbMaxNrCasesCompleted.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' The order matters. When the limit was undefined, the up-down's number is copied in before
    ''' IsDefined is set, so the limit becomes defined already holding the number shown. Unchecking
    ''' only clears IsDefined and keeps the stored Value.
    ''' </summary>
    Private Sub rbMaxTime_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbMaxTime.CheckedChanged
        If Not MaxTime.IsDefined Then
            MaxTime.Value = nudMaxTime.Value
        End If
        MaxTime.IsDefined = rbMaxTime.Checked
    End Sub
    ''' <summary>
    ''' Edits made while the limit is undefined are not stored; the number is picked up later when
    ''' the radio is checked.
    ''' </summary>
    Private Sub nudMaxTime_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudMaxTime.ValueChanged
        If MaxTime.IsDefined Then
            MaxTime.Value = nudMaxTime.Value
        End If
    End Sub
    ''' <summary>
    ''' Typing into the up-down runs the same write as a value change.
    ''' </summary>
    Private Sub nudMaxTime_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles nudMaxTime.KeyUp
        nudMaxTime_ValueChanged(sender, e)
    End Sub
    ''' <summary>
    ''' Follows the same copy-then-define order as rbMaxTime, here for the generated-cases limit.
    ''' </summary>
    Private Sub cbMaxNrCasesGenerated_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbMaxNrCasesGenerated.CheckedChanged
        If Not MaxNrCasesGenerated.IsDefined Then
            MaxNrCasesGenerated.Value = nudMaxNrCasesGenerated.Value
        End If
        MaxNrCasesGenerated.IsDefined = rbMaxNrCasesGenerated.Checked
    End Sub
    Private Sub nudMaxNrCasesGenerated_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudMaxNrCasesGenerated.ValueChanged
        If MaxNrCasesGenerated.IsDefined Then
            MaxNrCasesGenerated.Value = nudMaxNrCasesGenerated.Value
        End If
    End Sub

    Private Sub nudMaxNrCasesGenerated_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles nudMaxNrCasesGenerated.KeyUp
        nudMaxNrCasesGenerated_ValueChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Follows the same copy-then-define order as rbMaxTime, here for the completed-cases limit.
    ''' </summary>
    Private Sub cbMaxNrCasesCompleted_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbMaxNrCasesCompleted.CheckedChanged
        If Not MaxNrCasesCompleted.IsDefined Then
            MaxNrCasesCompleted.Value = nudMaxNrCasesCompleted.Value
        End If
        MaxNrCasesCompleted.IsDefined = rbMaxNrCasesCompleted.Checked
    End Sub
    Private Sub nudMaxNrCasesCompleted_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudMaxNrCasesCompleted.ValueChanged
        If MaxNrCasesCompleted.IsDefined Then
            MaxNrCasesCompleted.Value = nudMaxNrCasesCompleted.Value
        End If
    End Sub

    Private Sub nudMaxNrCasesCompleted_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles nudMaxNrCasesCompleted.KeyUp
        nudMaxNrCasesCompleted_ValueChanged(sender, e)
    End Sub

    Private Sub MaxSimulationCounts_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
    End Sub

End Class
End Namespace
