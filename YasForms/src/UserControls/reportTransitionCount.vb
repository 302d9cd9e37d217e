' Reporter tab that shows, in a grid, the table built by a TransitionsFiredReporter while it
' monitors a PNMLGame. StartMonitoring passes the game on, StopMonitoring stops the reporter and
' binds its final table, and Reset clears and disables the grid.
Imports PNMLUtilities
Imports PNMLTokenGame

Namespace UserControls
Public Class reportTransitionCount
  Implements IReporter

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

  Dim _latestTable As DataTable

  Private _game As PNMLTokenGame.PNMLGame
  Public ReadOnly Property ReportName() As String Implements IReporter.ReportName
    Get
      Return Text
    End Get
  End Property

  ''' <summary>
  ''' One reporter is created with the tab and reused on every StartMonitoring call.
  ''' </summary>
  Dim _reporter As New PNMLTokenGame.TransitionsFiredReporter
  Public Sub UpdateReport() Implements PNMLTokenGame.IReporter.UpdateReport
    _latestTable = _reporter.ResultTable
    ' With no result table, the grid is left empty and disabled.
    If _latestTable Is Nothing Then
      Me.dg.DataSource = Nothing
      Me.dg.Enabled = False
      Exit Sub
    End If
    Me.dg.Enabled = True
    Me.dg.SuspendLayout()
    Me.dg.DataSource = _latestTable
    Me.dg.ResumeLayout()
    If Me.dg.DataSource Is Nothing Then
      Me.dg.Enabled = False
    End If
  End Sub

  Public Sub StartMonitoring(ByVal game As PNMLTokenGame.PNMLGame) Implements PNMLTokenGame.IReporter.StartMonitoring
    _game = game
    _reporter.StartMonitoring(_game)
  End Sub

  Public Sub StopMonitoring() Implements PNMLTokenGame.IReporter.StopMonitoring
    _reporter.StopMonitoring()
    Me.UpdateReport()
  End Sub

  Public Sub Reset() Implements IReporter.Reset
    Me.dg.DataSource = Nothing
    Me.dg.Enabled = False
  End Sub
End Class
End Namespace
