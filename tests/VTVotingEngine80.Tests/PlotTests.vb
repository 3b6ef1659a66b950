''' <summary>
''' The strategies' trades drawn on a chart, as the chart asks the strategy manager.
''' </summary>
Public Class PlotTests

    ''' Plotting the whole system draws, for each voted order, the strategy that made it: its stops
    ''' block draws the Fixed Loss level (by default 2 % under a long entry) from the entry to the
    ''' exit, and a trade that exits before the data ends does so where the low reaches that level.
    <Fact>
    Public Sub TradesAndTheirStopsAreDrawnOnTheChart()
        Using oFolder As New CEngineFolder(False)
            CVotingEngineLib.Initialize(oFolder.AppPath, "VotingEngine.Log", New SortedList)
            Dim sProfile As String = oFolder.NewProfile("Test")
            oFolder.NewStrategy("Trend", "MA Crossover", "Fixed Loss")
            Dim oManager As New CStrategyManager
            oManager.AddPeriod(New CPeriod(enuPeriodicity.enuPeriodDaily, 1))
            oManager.EnableStrategy("Trend")
            oManager.LoadStrategies(sProfile, enuProfileMode.enuEOD, Nothing, False)
            Dim oDP As CDP = CEngineFolder.NewDP("ABC", 300, AddressOf AnalysisTests.Wave)
            Dim tSettings As TypeAnalyzeSettings = AnalysisTests.Settings(oDP)
            modUtilityMain.goWorld = New CTestWorld(tSettings)
            Dim oSignals As CVotingSignalsBase = Nothing
            oManager.Analyze(oDP, enuPeriodicity.enuPeriodDaily, 1, 0, oDP.NumRec, False, tSettings, Nothing, Nothing, oSignals)

            Dim oChart As New CChartRecorder
            oManager.Plot("", "ABC", oDP, enuPeriodicity.enuPeriodDaily, 1, 0, oDP.NumRec, Nothing, Nothing, oSignals, oChart, New CDefaultDisplaySettings, tSettings)

            Dim aoOrders() As COrderStrategy = Nothing
            Dim nOrders As Integer = oSignals.GetOrders(enuPeriodicity.enuPeriodDaily, 1, aoOrders)
            Assert.True(nOrders > 2)
            Assert.Equal(nOrders, oChart.Lines.Count)
            For i As Integer = 0 To nOrders - 1
                Dim oOrder As COrderStrategy = aoOrders(i)
                Dim tLine As Tuple(Of String, Integer, Single, Integer, Single) = oChart.Lines(i)
                Assert.True(oOrder.bLong)
                Assert.Equal("Fixed Loss(2)", tLine.Item1)
                Assert.Equal(oOrder.nEntryRec, tLine.Item2)
                Assert.Equal(oOrder.nExitRec, tLine.Item4)
                Assert.Equal(oOrder.fEntryValue * 0.98!, tLine.Item3, 3)
                If oOrder.nExitRec < oDP.NumRec - 1 Then Assert.True(oDP.Low(oOrder.nExitRec) <= tLine.Item3)
            Next
            Assert.DoesNotContain("ERROR", oFolder.LogText())
        End Using
    End Sub

End Class
