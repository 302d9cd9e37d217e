Imports PNMLTokenGame
Imports YasForms.UserControls

''' <summary>
''' The automatic run's side of the editor: the limits panel and the report that follows a run.
''' </summary>
Public Class RunTests

    ''' <summary>
    ''' Builds a game over the document whose timed task processor is fed from the document's
    ''' game-state transition marking.
    ''' </summary>
    Private Shared Function gameOf(ByVal doc As PNMLDocument) As PNMLGame
        Return New PNMLGame(doc, New PNMLTimedTaskProcessor(doc.GameState.TransitionMarking))
    End Function

    <Fact>
    Public Sub RunReporterWrapperShowsTheReportOfAMonitoredRun()
        Dim game As PNMLGame = gameOf(EmitterToCollector())
        Using reporter As New RunReporterWrapper()
            reporter.StartMonitoring(game)
            game.InitializeRun()
            ' The lambda becomes true once the next consumption time passes 10. The later assert
            ' expects the clock at 10 or more.
            Dim sim As New PNMLSimulator(game, Function() game.TaskProcessor.NextConsumptionTime() > 10, Nothing)
            sim.Run()
            ' The order used is StartMonitoring, InitializeRun, the run, then UpdateReport, so the
            ' labels and grid are read from the finished run.
            reporter.UpdateReport()

            Dim aggregated As DataTable = CType(Child(Of DataGrid)(reporter, "dgReportAggregated").DataSource, DataTable)
            Assert.Equal(1, aggregated.Rows.Count)
            Dim completed As Integer = Integer.Parse(Child(Of Label)(reporter, "lbNrCasesCompleted").Text)
            ' At least five cases must have completed, and no more than were generated.
            Assert.InRange(completed, 5, Integer.Parse(Child(Of Label)(reporter, "lbNrCasesGenerated").Text))
            ' The clock label is parsed with the current culture, since its decimal separator
            ' depends on it.
            Assert.True(Double.Parse(Child(Of Label)(reporter, "lbNow").Text, Globalization.CultureInfo.CurrentCulture) >= 10)
        End Using
    End Sub

    <Fact>
    Public Sub RunReporterWrapperWarnsWhenTheModelCannotCompleteCases()
        Using reporter As New RunReporterWrapper()
            ' No run is made, and SmallNet is expected to complete no cases. So the warning shows
            ' and the aggregated grid stays unbound.
            reporter.StartMonitoring(gameOf(SmallNet()))
            reporter.UpdateReport()

            Assert.Equal("No simulation report can be shown for the present model.", Child(Of Label)(reporter, "lbWarningNoReport").Text)
            Assert.Null(Child(Of DataGrid)(reporter, "dgReportAggregated").DataSource)
        End Using
    End Sub

    <Fact>
    Public Sub MaxSimulationCountsHoldsOnlyTheChosenLimit()
        Using counts As New MaxSimulationCounts()
            ' The value is set first; checking the radio button then makes that limit the defined
            ' one.
            Child(Of NumericUpDown)(counts, "nudMaxTime").Value = 12.5D
            Child(Of RadioButton)(counts, "rbMaxTime").Checked = True
            Assert.True(counts.MaxTime.IsDefined)
            Assert.Equal(12.5, counts.MaxTime.Value)

            Child(Of NumericUpDown)(counts, "nudMaxNrCasesCompleted").Value = 7
            Child(Of RadioButton)(counts, "rbMaxNrCasesCompleted").Checked = True
            ' Checking another radio button undefines the earlier limit, so only the newly chosen
            ' one stays defined.
            Assert.False(counts.MaxTime.IsDefined)
            Assert.True(counts.MaxNrCasesCompleted.IsDefined)
            Assert.Equal(7, counts.MaxNrCasesCompleted.Value)

            ' A limit set elsewhere shows in the panel and replaces the chosen one.
            counts.MaxNrCasesGenerated.Value = 3
            counts.MaxNrCasesGenerated.IsDefined = True
            Assert.True(Child(Of RadioButton)(counts, "rbMaxNrCasesGenerated").Checked)
            ' The panel shows the limit without decimals.
            Assert.Equal("3", Child(Of NumericUpDown)(counts, "nudMaxNrCasesGenerated").Text)
            Assert.False(counts.MaxNrCasesCompleted.IsDefined)
        End Using
    End Sub
End Class
