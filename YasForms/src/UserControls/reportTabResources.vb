' Reporter tab that hands a PNMLGame to a ResourceReporter and shows its result table in a grid,
' sorted by the "% busy" column, highest first. The grid is filled by UpdateReport, which
' StopMonitoring calls after stopping the reporter. Reset clears and disables the grid.
Imports PNMLUtilities
Imports PNMLTokenGame

Namespace UserControls
Public Class reportTabResources
  Implements IReporter

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

  Dim _latestReportOnResources As DataTable

  Private _game As PNMLTokenGame.PNMLGame
  Public ReadOnly Property ReportName() As String Implements IReporter.ReportName
    Get
      Return Text
    End Get
  End Property

  Dim _resourceReporter As New PNMLTokenGame.ResourceReporter
  Public Sub UpdateReport() Implements PNMLTokenGame.IReporter.UpdateReport
    _latestReportOnResources = _resourceReporter.ResultTable
    ' With no result table yet, the grid is left empty and disabled.
    If _latestReportOnResources Is Nothing Then
      Me.dgReportOnResources.DataSource = Nothing
      Me.dgReportOnResources.Enabled = False
      Exit Sub
    End If
    ' The sort is set on the table's default view before binding, and it needs the table to have a
    ' "% busy" column.
    _latestReportOnResources.DefaultView.Sort = "% busy DESC"
    Me.dgReportOnResources.Enabled = True
    Me.dgReportOnResources.SuspendLayout()
    Me.dgReportOnResources.DataSource = _latestReportOnResources
    Me.dgReportOnResources.ResumeLayout()
    ' The grid is disabled again if binding left it with no data source.
    If Me.dgReportOnResources.DataSource Is Nothing Then
      Me.dgReportOnResources.Enabled = False
    End If
  End Sub

  Public Sub StartMonitoring(ByVal game As PNMLTokenGame.PNMLGame) Implements PNMLTokenGame.IReporter.StartMonitoring
    _game = game
    _resourceReporter.StartMonitoring(_game)
  End Sub

  Public Sub StopMonitoring() Implements PNMLTokenGame.IReporter.StopMonitoring
    _resourceReporter.StopMonitoring()
    Me.UpdateReport()
  End Sub

  Public Sub Reset() Implements IReporter.Reset
    Me.dgReportOnResources.DataSource = Nothing
    Me.dgReportOnResources.Enabled = False
  End Sub


End Class
End Namespace
