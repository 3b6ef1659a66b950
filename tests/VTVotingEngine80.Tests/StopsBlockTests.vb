''' <summary>
''' The stops block (Orders) turning a system's votes into trades: entry, exit and re-entry rules.
''' </summary>
Public Class StopsBlockTests

    ''' With Fixed Loss on and re-entry allowed (once, within 50 bars), each trade enters on the
    ''' bar after its vote at the vote bar's close; a trade the stop closes is entered again on the
    ''' side it had, from its exit bar, but a re-entry is not re-entered; every exit before the
    ''' data's end is the stop's, where the low reached its level.
    <Fact>
    Public Sub StopsBlockEntersExitsAndReEnters()
        Using oFolder As New CEngineFolder(False)
            CVotingEngineLib.Initialize(oFolder.AppPath, "VotingEngine.Log", New SortedList)
            Dim sProfile As String = oFolder.NewProfile("Test")
            Dim sTrend As String = oFolder.NewStrategy("Trend", "MA Crossover", "Fixed Loss")
            CEngineFolder.SetBlockSetting(sTrend, "Orders", "Execution", "EnterTrades", 2) ' both sides
            CEngineFolder.SetBlockSetting(sTrend, "Orders", "Execution", "EntryExecution", 1) ' at the close of the signal bar
            CEngineFolder.SetBlockSetting(sTrend, "Orders", "Execution", "ReEntryExecution", 1) ' re-enter after a stop
            CEngineFolder.SetBlockParameter(sTrend, "Orders_ReEntryParameters", "Time Limit", 50)
            Dim oManager As New CStrategyManager
            oManager.AddPeriod(New CPeriod(enuPeriodicity.enuPeriodDaily, 1))
            oManager.EnableStrategy("Trend")
            oManager.LoadStrategies(sProfile, enuProfileMode.enuEOD, Nothing, False)
            Dim oDP As CDP = CEngineFolder.NewDP("ABC", 300, AddressOf AnalysisTests.Wave)
            Dim tSettings As TypeAnalyzeSettings = AnalysisTests.Settings(oDP)
            Dim oSignals As CVotingSignalsBase = Nothing
            oManager.Analyze(oDP, enuPeriodicity.enuPeriodDaily, 1, 0, oDP.NumRec, False, tSettings, Nothing, Nothing, oSignals)

            Dim aoOrders() As COrderStrategy = Nothing
            Dim nOrders As Integer = oSignals.GetSignals("Trend").GetOrders(enuPeriodicity.enuPeriodDaily, 1, aoOrders)
            Dim anSig() As Integer = Nothing, anRec() As Integer = Nothing, anL() As Short = Nothing, anS() As Short = Nothing
            Dim nNum As Integer = oSignals.GetSignals("Trend").VotedSignals(enuPeriodicity.enuPeriodDaily, 1, anSig, anRec, anL, anS)
            Dim colSig As New Dictionary(Of Integer, Integer)
            For n As Integer = 0 To nNum - 1
                colSig(anRec(n)) = anSig(n)
            Next
            Dim colCross As SortedList(Of Integer, Boolean) = AnalysisTests.Crossings(oDP, 20)

            Dim nReEntries As Integer
            For n As Integer = 0 To nOrders - 1
                Dim oOrder As COrderStrategy = aoOrders(n)
                Assert.Equal(oOrder.nSigEntryRec + 1, oOrder.nEntryRec)
                Assert.Equal(oDP.Close(oOrder.nSigEntryRec), oOrder.fEntryValue)
                Dim bReEntry As Boolean = (colSig(oOrder.nSigEntryRec) And enumSignalMasks.enuReEntryMask) <> 0
                If bReEntry Then
                    ' Re-entered on the bar the stop closed the trade before, same side, once.
                    nReEntries += 1
                    Assert.Equal(aoOrders(n - 1).nExitRec, oOrder.nSigEntryRec)
                    Assert.Equal(aoOrders(n - 1).bLong, oOrder.bLong)
                    Assert.True(n < 2 OrElse (colSig(aoOrders(n - 1).nSigEntryRec) And enumSignalMasks.enuReEntryMask) = 0)
                Else
                    Assert.Equal(colCross(oOrder.nSigEntryRec), oOrder.bLong)
                End If
                If oOrder.nExitRec < oDP.NumRec - 1 Then
                    ' Closed by the Fixed Loss stop, where the low reached 2 % under the entry.
                    Assert.Equal(CInt(enuStops.enuStopFixedLoss), colSig(oOrder.nExitRec) And enuSignal.PLSig)
                    Assert.True(oDP.Low(oOrder.nExitRec) <= oOrder.fEntryValue * 0.98!)
                End If
            Next
            Assert.True(nReEntries >= 2)
            Assert.DoesNotContain("ERROR", oFolder.LogText())
        End Using
    End Sub

    ''' A Market Range entry (a stop at the 50-bar highest high for a long, lowest low for a short)
    ''' that the price does not reach within its time limit (5 bars) expires on the 5th bar: it is
    ''' reported as not executed, priced at that bar's close.
    <Fact>
    Public Sub RangeEntryNotReachedInItsTimeLimitExpiresAtThatBarsClose()
        Using oFolder As New CEngineFolder(False)
            CVotingEngineLib.Initialize(oFolder.AppPath, "VotingEngine.Log", New SortedList)
            Dim sProfile As String = oFolder.NewProfile("Test")
            Dim sTrend As String = oFolder.NewStrategy("Trend", "MA Crossover", "Fixed Loss")
            CEngineFolder.SetBlockSetting(sTrend, "Orders", "Execution", "EnterTrades", 2) ' both sides
            CEngineFolder.SetBlockSetting(sTrend, "Orders", "Execution", "EntryExecution", 3) ' market range
            CEngineFolder.SetBlockParameter(sTrend, "Orders_EntryParameters", "Periods", 50)
            Dim oManager As New CStrategyManager
            oManager.AddPeriod(New CPeriod(enuPeriodicity.enuPeriodDaily, 1))
            oManager.EnableStrategy("Trend")
            oManager.LoadStrategies(sProfile, enuProfileMode.enuEOD, Nothing, False)
            Dim oDP As CDP = CEngineFolder.NewDP("ABC", 300, AddressOf AnalysisTests.Wave)
            Dim oSignals As CVotingSignalsBase = Nothing
            oManager.Analyze(oDP, enuPeriodicity.enuPeriodDaily, 1, 0, oDP.NumRec, False, AnalysisTests.Settings(oDP), Nothing, Nothing, oSignals)

            Dim aoOrders() As COrderStrategy = Nothing
            Dim nOrders As Integer = oSignals.GetSignals("Trend").GetOrders(enuPeriodicity.enuPeriodDaily, 1, aoOrders)
            Dim nExpired As Integer
            For n As Integer = 0 To nOrders - 1
                Dim oOrder As COrderStrategy = aoOrders(n)
                ' Not filled: closed on the bar it was entered, before the data's end.
                If oOrder.nExitRec = oOrder.nEntryRec AndAlso oOrder.nEntryRec < oDP.NumRec - 1 Then
                    nExpired += 1
                    Assert.Equal({&HF000000, oOrder.nSigEntryRec + 5}, {oOrder.nEntryExecution, oOrder.nEntryRec})
                    Assert.Equal(oDP.Close(oOrder.nEntryRec), oOrder.fEntryValue)
                End If
            Next
            Assert.True(nExpired >= 2)
            Assert.DoesNotContain("ERROR", oFolder.LogText())
        End Using
    End Sub

End Class
