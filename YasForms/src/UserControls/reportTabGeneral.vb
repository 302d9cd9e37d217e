' Reporter tab that shows a PNMLGame's current time and its counts of generated and completed
' cases, plus an optional warning. StartMonitoring subscribes advanceTime to the game's
' TimeAdvanced event and creates two case-count reporters that call updateCaseCounters.
' StopMonitoring detaches only the time handler. UpdateReport does nothing, so the display changes
' only through these callbacks.
Imports PNMLUtilities
Imports PNMLTokenGame

Namespace UserControls
Public Class reportTabGeneral
  Implements IReporter

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

  Private Sub advanceTime(ByVal now As Double)
    Me.ucCurrentSimulationCounts.CurrentTime.Value = now
  End Sub

  Private _game As PNMLTokenGame.PNMLGame
  Public ReadOnly Property ReportName() As String Implements IReporter.ReportName
    Get
      Return Text
    End Get
  End Property

  Private _completedCasesReporter As PNMLNrCompletedCasesReporter
  Private _generatedCasesReporter As PNMLNrGeneratedCasesReporter

  ''' <summary>
  ''' Detaching from the previous game first stops it from also driving this display after a
  ''' restart.
  ''' </summary>
  Public Sub StartMonitoring(ByVal game As PNMLTokenGame.PNMLGame) Implements PNMLTokenGame.IReporter.StartMonitoring
    If Not _game Is Nothing Then
      RemoveHandler _game.TimeAdvanced, AddressOf advanceTime
    End If
    _game = game
    AddHandler _game.TimeAdvanced, AddressOf advanceTime

    ' Both reporters share one callback that reads both counts, so a call from either refreshes
    ' both fields.
    _completedCasesReporter = New PNMLNrCompletedCasesReporter(game, AddressOf updateCaseCounters)
    _generatedCasesReporter = New PNMLNrGeneratedCasesReporter(game, AddressOf updateCaseCounters)
  End Sub

  Public Sub StopMonitoring() Implements PNMLTokenGame.IReporter.StopMonitoring
    If _game Is Nothing Then
      Exit Sub
    End If

    RemoveHandler _game.TimeAdvanced, AddressOf advanceTime
    _game = Nothing
  End Sub

  Public Sub UpdateReport() Implements PNMLTokenGame.IReporter.UpdateReport
  End Sub

  ''' <summary>
  ''' The counters are zeroed only when no game is monitored, so Reset works after StopMonitoring
  ''' and is ignored while monitoring.
  ''' </summary>
  Public Sub Reset() Implements IReporter.Reset
    If _game Is Nothing Then
      Me.ucCurrentSimulationCounts.CurrentNrCasesCompleted.Value = 0
      Me.ucCurrentSimulationCounts.CurrentNrCasesGenerated.Value = 0
      Me.ucCurrentSimulationCounts.CurrentTime.Value = 0
    End If
  End Sub

  Private Sub updateCaseCounters()
    Me.ucCurrentSimulationCounts.CurrentNrCasesGenerated.Value = _generatedCasesReporter.Count
    Me.ucCurrentSimulationCounts.CurrentNrCasesCompleted.Value = _completedCasesReporter.Count
  End Sub


  Public Sub GiveWarning(ByVal warning As String)
    Me.lbWarningNoReport.Text = warning
    updateWarningVisibility()
  End Sub

  Private Sub updateWarningVisibility()
    ' An empty warning hides both the group box and the label; the TextChanged handler reapplies
    ' this when the label text is set directly.
    Dim show As Boolean = (Me.lbWarningNoReport.Text <> "")
    Me.gbWarningNoReport.Visible = show
    Me.lbWarningNoReport.Visible = show
  End Sub

  Private Sub lbWarningNoReportTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lbWarningNoReport.TextChanged
    updateWarningVisibility()
  End Sub
End Class
End Namespace
