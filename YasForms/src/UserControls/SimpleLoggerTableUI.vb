' Shows a SimpleTableLogger's results in a grid. Start and stop calls go straight to a private
' logger owned by this control. UpdateReport rebinds the grid to the logger's current ResultTable,
' so the grid changes only when UpdateReport is called.
Imports PNMLTokenGame

Namespace UserControls
Public Class SimpleLoggerTableUI
    Inherits System.Windows.Forms.UserControl
    Implements IReporter

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen

    End Sub

    Private reporter As New PNMLTokenGame.SimpleTableLogger
    Public ReadOnly Property ReportName() As String Implements PNMLTokenGame.IReporter.ReportName
        Get
            Return Me.Text
        End Get
    End Property

    Public Sub Reset() Implements PNMLTokenGame.IReporter.Reset

    End Sub

    Public Sub StartMonitoring(ByVal game As PNMLTokenGame.PNMLGame) Implements IReporter.StartMonitoring
        reporter.StartMonitoring(game)
    End Sub

    Public Sub StopMonitoring() Implements PNMLTokenGame.IReporter.StopMonitoring
        reporter.StopMonitoring()
    End Sub

    Public Sub UpdateReport() Implements IReporter.UpdateReport
        ' The data source is reassigned on each call, so the grid shows whatever table the logger
        ' holds at that moment.
        Me.dgLog.DataSource = reporter.ResultTable
    End Sub
End Class
End Namespace
