' A Windows Forms control that follows one token game and shows its simulation results in three
' grids: a per-case list, an aggregated source-to-sink report and a resource report.
' StartMonitoring attaches the shared game reporter, a clock handler and two case-count reporters
' that push live figures into the counts panel. Report later pulls the collected data through
' generateGameReports, which filters and aggregates it into DataTables, and then fillDataGrids,
' which binds them and picks the warning text. Checkbox flags held in fields steer the filters,
' and group-box visibility decides how the panel height is shared.
Option Explicit On
Option Strict On

Imports PNMLTokenGame
Imports PNMLUtilities
Namespace UserControls
Public Class RunReporter
  Inherits System.Windows.Forms.UserControl

  ''' <summary>
  ''' View options mirrored by the checkboxes; each CheckedChanged handler compares against these to
  ''' ignore the events raised when the code itself sets Checked.
  ''' </summary>
  Private _showCaseList As Boolean = False
  ''' <summary>
  ''' Outside experimental mode refreshViewConfigurationControls forces these three filter flags
  ''' back to True.
  ''' </summary>
  Private _onlyEmitterToCollector As Boolean = True
  Private _onlyComplete As Boolean = True
  Private _averageTotals As Boolean = True

  ''' <summary>
  ''' Filled by generateGameReports and cleared to Nothing by emptyReports; a grid whose table is
  ''' Nothing gets disabled by displayTablifiedGameReport.
  ''' </summary>
  Private _latestReportAggregated As DataTable
  Private _latestReportByCase As DataTable
  Private _latestReportOnResources As DataTable

  ''' <summary>
  ''' Created once and reused for every game; StartMonitoring only rebinds it with Monitor.
  ''' </summary>
  Private _gameReporter As PNMLTokenGame.PNMLGameReporter = New PNMLTokenGame.PNMLGameReporter()

  Private ReadOnly Property gameReporter() As PNMLTokenGame.PNMLGameReporter
    Get
      Return _gameReporter
    End Get
  End Property
  ''' <summary>
  ''' Callback for both case reporters; it reads both counts each time, so the two figures are
  ''' refreshed together.
  ''' </summary>
  Private Sub updateCaseCounters()
    Me.ucCurrentSimulationCounts.CurrentNrCasesGenerated.Value = _generatedCasesReporter.Count
    Me.ucCurrentSimulationCounts.CurrentNrCasesCompleted.Value = _completedCasesReporter.Count
  End Sub

  Private _monitoredGame As PNMLGame

  ''' <summary>
  ''' The old game is detached and the reports cleared before the new game is stored, so the grids
  ''' never keep tables from the previous game; passing Nothing just stops monitoring.
  ''' </summary>
  Public Sub StartMonitoring(ByVal game As PNMLGame)
    ' Removing first also keeps repeated calls with the same game from attaching reflectTime twice.
    If Not _monitoredGame Is Nothing Then
      RemoveHandler _monitoredGame.TimeAdvanced, AddressOf reflectTime
    End If
    _gameReporter.Monitor(Nothing)
    emptyReports()
    _monitoredGame = game
    If game Is Nothing Then Return
    _gameReporter.Monitor(game)
    AddHandler game.TimeAdvanced, AddressOf reflectTime

    _completedCasesReporter = New PNMLNrCompletedCasesReporter(game, _
          AddressOf updateCaseCounters)
    _generatedCasesReporter = New PNMLNrGeneratedCasesReporter(game, _
          AddressOf updateCaseCounters)
  End Sub

  ''' <summary>
  ''' Handler for the game's TimeAdvanced event; shows the current simulation time in the counts
  ''' panel.
  ''' </summary>
  Private Sub reflectTime(ByVal now As Double)
    ucCurrentSimulationCounts.CurrentTime.Value = now
  End Sub

  ''' <summary>
  ''' Runs after InitializeComponent; a MissingMethodException from any step is swallowed, leaving
  ''' the control as the earlier steps left it.
  ''' </summary>
  Private Sub myInitialize()
    Try
      refreshViewConfigurationControls()
      adjustVisibilityToWarning()
      emptyReports()
      reproportionReport()
    Catch ex As MissingMethodException

    End Try
  End Sub
  ''' <summary>
  ''' Setting Checked here raises CheckedChanged, but the handlers return at once because the fields
  ''' already hold the same values.
  ''' </summary>
  Private Sub refreshViewConfigurationControls()

    If Features.ExperimentalMode Then
      Me.cbAverageTotals.Visible = True
      Me.cbOnlyEmitterToCollector.Visible = True
      Me.cbOnlyComplete.Visible = True
    Else
      _onlyEmitterToCollector = True
      _onlyComplete = True
      _averageTotals = True
      Me.cbAverageTotals.Visible = False
      Me.cbOnlyEmitterToCollector.Visible = False
      Me.cbOnlyComplete.Visible = False
    End If
    Me.gbReportByCase.Visible = _showCaseList
    Me.cbShowCaseList.Checked = _showCaseList
    Me.cbOnlyEmitterToCollector.Checked = _onlyEmitterToCollector
    Me.cbOnlyComplete.Checked = _onlyComplete
    Me.cbAverageTotals.Checked = _averageTotals
  End Sub


  Private _completedCasesReporter As PNMLNrCompletedCasesReporter
  Private _generatedCasesReporter As PNMLNrGeneratedCasesReporter

  ''' <summary>
  ''' Present reports from the net of the associated game.
  ''' </summary>
  Public Sub Report()
    If Not generateGameReports() Then Return
    fillDataGrids()
  End Sub

  ''' <summary>
  ''' Also False when the emitter-to-collector filter is on and the monitored state reports it may
  ''' not complete cases; with that filter off, such a model can still be reported.
  ''' </summary>
  Public ReadOnly Property CanReport() As Boolean
    Get
      If gameReporter Is Nothing OrElse _
         gameReporter.GameStateBeingMonitored Is Nothing OrElse _
         (_onlyEmitterToCollector AndAlso _
         Not gameReporter.GameStateBeingMonitored.MayBeAbleToCompleteCases) _
         Then Return False
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Returns CanReport after clearing all tables and grids; the label text it sets also updates the
  ''' warning box through lbWarningNoReportTextChanged.
  ''' </summary>
  Private Function emptyReports() As Boolean
    _latestReportByCase = Nothing
    _latestReportAggregated = Nothing
    _latestReportOnResources = Nothing
    Me.dgReportAggregated.DataSource = Nothing
    Me.dgReportByCase.DataSource = Nothing
    Me.dgReportOnResources.DataSource = Nothing
    If gameReporter Is Nothing OrElse _
       gameReporter.GameStateBeingMonitored Is Nothing Then
      Me.gbReportResources.Visible = False
    Else
      Me.gbReportResources.Visible = gameReporter.GameStateBeingMonitored.EmploysRoles
    End If
    If Not CanReport Then
      Me.lbWarningNoReport.Text = "No simulation report can be shown for the present model."
      adjustVisibilityToWarning()
      Return False
    End If
    Me.lbWarningNoReport.Text = "Run a simulation to obtain a report."
    Return True
  End Function

  ''' <summary>
  ''' The per-case table comes from the unfiltered report; only the copy used for the aggregated and
  ''' role tables is filtered, aggregated and optionally averaged. On any exception the label shows
  ''' the message and False stops Report before fillDataGrids.
  ''' </summary>
  Private Function generateGameReports() As Boolean
    If Not emptyReports() Then Return False
    Try
      Dim theAggregatedReport As PNMLGameReport
      Dim theFullReport As PNMLGameReport = gameReporter
      _latestReportByCase = theFullReport.ToTable(Features.ExperimentalMode)
      _latestReportByCase.DefaultView.Sort = "case"
      Dim theReportToPresent As PNMLGameReport = theFullReport
      ' Filters run in this order on the copy held in theReportToPresent, so theFullReport and the
      ' case table stay unfiltered.
      If _onlyComplete Then theReportToPresent = theReportToPresent.OnlyComplete()
      If _onlyEmitterToCollector Then theReportToPresent = theReportToPresent.OnlyFromEmitterToCollector()
      theAggregatedReport = theReportToPresent.AggregatedBySourceAndSink()
      If _averageTotals Then theAggregatedReport = theAggregatedReport.WithTotalsAveraged()
      _latestReportAggregated = theAggregatedReport.ToTable(Features.ExperimentalMode)
      _latestReportOnResources = theAggregatedReport.RolesToTable()
      _latestReportAggregated.DefaultView.Sort = "from, to"
      ' These sort strings must match column names produced by ToTable and RolesToTable.
      _latestReportOnResources.DefaultView.Sort = "% busy DESC"
      Return True
    Catch ex As Exception
      Me.lbWarningNoReport.Text = "The report could not be generated: " & ex.Message
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Returns False and disables the grid when the table is Nothing or binding left DataSource
  ''' empty.
  ''' </summary>
  Private Shared Function displayTablifiedGameReport(ByVal dt As DataTable, ByVal dg As DataGrid) As Boolean
    If dt Is Nothing Then
      dg.DataSource = Nothing
      dg.Enabled = False
      Return False
    Else
      dg.Enabled = True
      dg.SuspendLayout()
      dg.DataSource = dt
      dg.ResumeLayout()
      If dg.DataSource Is Nothing Then
        dg.Enabled = False
        Return False
      End If
      Return True
    End If
  End Function
  ''' <summary>
  ''' Later warning assignments overwrite earlier ones, so aggregated-report messages take priority;
  ''' for example an empty case list with a non-empty aggregated table keeps "The case list is
  ''' empty."
  ''' </summary>
  Private Sub fillDataGrids()
    Try
      If gameReporter Is Nothing OrElse _
       gameReporter.GameStateBeingMonitored Is Nothing Then
        Me.gbReportResources.Visible = False
      Else
        Me.gbReportResources.Visible = gameReporter.GameStateBeingMonitored.EmploysRoles
      End If
      lbWarningNoReport.SuspendLayout()
      lbWarningNoReport.Text = ""
      If Not displayTablifiedGameReport(_latestReportByCase, Me.dgReportByCase) Then
        lbWarningNoReport.Text = "The case list could not be generated."
      ElseIf _latestReportByCase.Rows.Count = 0 Then
        lbWarningNoReport.Text = "The case list is empty."
      End If
      ' The resource grid's result is ignored; a failure there only disables that grid.
      If Not displayTablifiedGameReport(_latestReportOnResources, Me.dgReportOnResources) Then
      End If
      If Not displayTablifiedGameReport(_latestReportAggregated, Me.dgReportAggregated) OrElse _
      _latestReportAggregated Is Nothing Then
        lbWarningNoReport.Text = "Run a simulation to obtain a report."
        Exit Try
      End If
      If _latestReportAggregated.Rows.Count = 0 Then
        ' No generated cases means no run has happened yet, so the warning is cleared instead of
        ' explained.
        If ucCurrentSimulationCounts.CurrentNrCasesGenerated.Value = 0 Then
          lbWarningNoReport.Text = ""
        ElseIf _onlyComplete Then
          lbWarningNoReport.Text = "The emitter->collector report is empty.  No complete case went from emitter to collector."
        Else
          lbWarningNoReport.Text = "The emitter->collector report is empty.  No case was completed."
        End If
      End If
    Catch ex As Exception
      lbWarningNoReport.Text = "The report could not be shown: " & ex.Message
    End Try
    ' Placed after the Try so the layout is resumed even when an exception was caught.
    lbWarningNoReport.ResumeLayout()

  End Sub

  ''' <summary>
  ''' Empty label text hides the warning box, any other text shows it.
  ''' </summary>
  Private Sub adjustVisibilityToWarning()
    Me.gbWarningNoReport.Visible = (Not Me.lbWarningNoReport.Text = "")
  End Sub

  ''' <summary>
  ''' With the case list and resources both visible the aggregated and resource boxes each take a
  ''' third, with one of them visible the aggregated box takes half, otherwise all. For example, a
  ''' 600-pixel panel gives 200 each; Convert.ToInt32 rounds 300.5 to 300.
  ''' </summary>
  Private Sub reproportionReport()
    If Me.gbReportByCase.Visible Then
      If Me.gbReportResources.Visible Then
        Me.gbReportAggregated.Height = _
        Convert.ToInt32(Me.pnReports.Height / 3)
        Me.gbReportResources.Height = _
        Convert.ToInt32(Me.pnReports.Height / 3)
      Else
        Me.gbReportAggregated.Height = _
        Convert.ToInt32(Me.pnReports.Height / 2)
      End If
    ElseIf Me.gbReportResources.Visible Then
      Me.gbReportAggregated.Height = _
      Convert.ToInt32(Me.pnReports.Height / 2)
    Else
      Me.gbReportAggregated.Height = Me.pnReports.Height
    End If
  End Sub
  ''' <summary>
  ''' Rebinding the case grid reapplies the view controls from the stored flags.
  ''' </summary>
  Private Sub dgReportByCase_DataSourceChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgReportByCase.DataSourceChanged
    refreshViewConfigurationControls()
  End Sub

  Private Sub cbShowCaseList_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbShowCaseList.CheckedChanged
    If _showCaseList = Me.cbShowCaseList.Checked Then Return
    _showCaseList = Me.cbShowCaseList.Checked
    Me.gbReportByCase.Visible = _showCaseList
  End Sub


  ''' <summary>
  ''' Rebuilds and redisplays the reports so the grids reflect the new filter.
  ''' </summary>
  Private Sub cbOnlyEmitterToCollector_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbOnlyEmitterToCollector.CheckedChanged
    If _onlyEmitterToCollector = Me.cbOnlyEmitterToCollector.Checked Then Return
    _onlyEmitterToCollector = Me.cbOnlyEmitterToCollector.Checked
    Report()
  End Sub

  Private Sub cbOnlyComplete_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbOnlyComplete.CheckedChanged
    If _onlyComplete = Me.cbOnlyComplete.Checked Then Return
    _onlyComplete = Me.cbOnlyComplete.Checked
    Report()
  End Sub

  Private Sub cbAverageTotals_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbAverageTotals.CheckedChanged
    If _averageTotals = Me.cbAverageTotals.Checked Then Return
    _averageTotals = Me.cbAverageTotals.Checked
    Report()
  End Sub
  ''' <summary>
  ''' The resource box docks Top beside a visible case list and Fill otherwise, so it takes the
  ''' space the case list leaves.
  ''' </summary>
  Private Sub gbReportByCaseVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gbReportByCase.VisibleChanged
    If gbReportByCase.Visible Then
      Me.gbReportResources.Dock = DockStyle.Top
    Else
      Me.gbReportResources.Dock = DockStyle.Fill
    End If
    reproportionReport()
  End Sub

  Private Sub gbReportResourcesVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gbReportResources.VisibleChanged
    reproportionReport()
  End Sub

  Private Sub pnReports_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnReports.SizeChanged
    reproportionReport()
  End Sub

  Private Sub lbWarningNoReportTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbWarningNoReport.TextChanged
    adjustVisibilityToWarning()
  End Sub


  ''' <summary>
  ''' Hides the warning only until the label text next changes, which shows it again through
  ''' adjustVisibilityToWarning.
  ''' </summary>
  Private Sub gbWarningNoReportClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles gbWarningNoReport.Click, lbWarningNoReport.Click
    Me.gbWarningNoReport.Visible = False
  End Sub
  ''' <summary>
  ''' InitializeComponent must run first because myInitialize reads and sets the designer's
  ''' controls.
  ''' </summary>
  Public Sub New()
    InitializeComponent()
    myInitialize()
  End Sub
End Class
End Namespace
