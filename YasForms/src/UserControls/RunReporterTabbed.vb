' A tab control that acts as a single reporter for a game run by forwarding each reporter call to
' those tabs that themselves implement IReporter. Tabs come in through Add, which shows them and
' records the reporters in a list. Both constructors add the general tab first, and that tab
' receives the status warnings. StartMonitoring resets all registered reporters before starting
' them on a game, and UpdateReport refreshes each one in turn.
Option Strict On
Imports PNMLTokenGame.PNMLGame

Namespace UserControls
Public Class RunReporterTabbed
    Inherits TilingTabControl
    Implements PNMLTokenGame.IReporter

    Private gentab As reportTabGeneral
    Private _reportercontrols As New ArrayList()

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        gentab = New reportTabGeneral
        Me.Add(gentab)
    End Sub

    ''' <summary>
    ''' Overriding the base Add means constructor calls and outside callers alike register any
    ''' IReporter tab; other controls are only displayed.
    ''' </summary>
    Public Overloads Overrides Sub Add(ByVal control As System.Windows.Forms.Control)
        MyBase.Add(control)
        If TypeOf control Is PNMLTokenGame.IReporter Then
            _reportercontrols.Add(control)
        End If
    End Sub
    Public Sub New(ByVal controls() As Control)
        MyBase.New()
        InitializeComponent()

        gentab = New reportTabGeneral

        Me.Add(gentab)
        For Each ctrl As Control In controls
            Me.Add(ctrl)
        Next
    End Sub

    Public ReadOnly Property ReportName() As String Implements PNMLTokenGame.IReporter.ReportName
        Get
            Return Me.Text
        End Get
    End Property

    Public Sub StartMonitoring(ByVal game As PNMLTokenGame.PNMLGame) Implements PNMLTokenGame.IReporter.StartMonitoring
        ' Stopping and resetting before starting means a second call with a new game never leaves
        ' reporters attached to the old one; a Nothing game leaves them all reset and idle.
        For Each rep As PNMLTokenGame.IReporter In _reportercontrols
            rep.StopMonitoring()
            rep.Reset()
        Next
        emptyReports()

        If game Is Nothing Then Exit Sub

        For Each stat As PNMLTokenGame.IReporter In _reportercontrols
            stat.StartMonitoring(game)
        Next
        ' Brings the first tab back into view once the new run is being monitored.
        Me.SelectedIndex = 0
    End Sub

    Public Sub StopMonitoring() Implements PNMLTokenGame.IReporter.StopMonitoring
        For Each stat As PNMLTokenGame.IReporter In _reportercontrols
            stat.StopMonitoring()
        Next
    End Sub

    Public Sub UpdateReport() Implements PNMLTokenGame.IReporter.UpdateReport
        If Not generateGameReports() Then Exit Sub
    End Sub

    Private Function emptyReports() As Boolean
        If Not CanReport Then
            gentab.GiveWarning("No simulation report can be shown for the present model.")
            Return False
        Else
            gentab.GiveWarning("Run a simulation to obtain a report.")
            Return True
        End If
    End Function

    Private Function generateGameReports() As Boolean
        ' CanReport always returns True, so this step sets the "Run a simulation" warning and
        ' carries on.
        If Not emptyReports() Then Return False

        ' Every reporter is updated; the first exception from a reporter is passed on afterwards.
        Dim firstError As Exception = Nothing
        For Each stat As PNMLTokenGame.IReporter In _reportercontrols
            Try
                stat.UpdateReport()
            Catch ex As Exception
                If firstError Is Nothing Then firstError = ex
            End Try
        Next
        If firstError IsNot Nothing Then
            ' The failing reporter's exception is kept as InnerException, and the outer exception
            ' signals that the combined report is incomplete.
            Throw New InvalidOperationException("A reporter failed to update its report.", firstError)
        End If
    End Function

    Public ReadOnly Property CanReport() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Sub Reset() Implements PNMLTokenGame.IReporter.Reset
        For Each rep As PNMLTokenGame.IReporter In _reportercontrols
            rep.Reset()
        Next
    End Sub
End Class
End Namespace
