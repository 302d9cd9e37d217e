' Adapts the embedded run reporter control to the IReporter interface: monitoring calls and report
' updates go to runrep, and the report name is this control's own Text.
Imports PNMLTokenGame
Namespace UserControls
Public Class RunReporterWrapper
    Implements IReporter

    Public Sub New()
        MyBase.New()


        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen

    End Sub

    Public Sub StartMonitoring(ByVal game As PNMLTokenGame.PNMLGame) Implements PNMLTokenGame.IReporter.StartMonitoring
        Me.runrep.StartMonitoring(game)
    End Sub

    Public ReadOnly Property ReportName() As String Implements PNMLTokenGame.IReporter.ReportName
        Get
            Return Me.Text
        End Get
    End Property

    Public Sub Reset() Implements PNMLTokenGame.IReporter.Reset

    End Sub

    Public Sub StopMonitoring() Implements PNMLTokenGame.IReporter.StopMonitoring
        ' Stopping is done by restarting monitoring with Nothing as the game.
        Me.runrep.StartMonitoring(Nothing)
    End Sub

    Public Sub UpdateReport() Implements PNMLTokenGame.IReporter.UpdateReport
        Me.runrep.Report()
    End Sub
End Class
End Namespace
