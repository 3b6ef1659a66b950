''' <summary>
''' The strategy block that trades by a plan (018 CBlockTradePlans) with the templates of the trade
''' plan manager (047).
''' </summary>
Public Class TradePlanBlockTests

    ''' <summary>
    ''' A strategy whose MA crossover votes go to a trade plans block with the manager's default
    ''' template "Stop", analysed on two symbols: each trade enters at the open after its vote, on
    ''' the vote's side, and ends where the price first reaches 2 % against the entry (filled at
    ''' that level, or at the open when the bar opens past it), else at the data's end; the next
    ''' trade comes from a later vote. The block keeps its template in the strategy: once the
    ''' manager no longer has it, the profile loaded again gives the same trades.
    ''' </summary>
    <Fact>
    Public Sub TradePlanBlockEntersAndExitsByItsTemplatesStop()
        Using oFolder As New CEngineFolder(False)
            Dim oManager As CTradePlanManager = Nothing
            Dim sProfile As String = PlansProfile(oFolder, oManager)
            Dim aoDP() As CDP = {CEngineFolder.NewDP("ABC", 300, Function(n) CSng(100 + 10 * Math.Sin(n / 8.0))),
                                 CEngineFolder.NewDP("XYZ", 300, Function(n) CSng(50 + 6 * Math.Sin(n / 5.0) + 2 * (n Mod 3)))}

            Dim colTrades As List(Of String) = Trades(sProfile, aoDP)
            Assert.True(colTrades.Count >= 10, oFolder.LogText())
            Assert.Equal(2, colTrades.Select(Function(sTrade) sTrade.Split(" "c)(1)).Distinct.Count)
            CType(oManager, ITradePlanManager).CacheTemplates()
            IO.File.Delete(oFolder.AppPath & "\Brokerage\Templates\Stop.tpl")
            CType(oManager, ITradePlanManager).CacheTemplates()
            Assert.Empty(CType(oManager, ITradePlanManager).TemplateNames)
            Assert.Equal(colTrades, Trades(sProfile, aoDP))
            Assert.DoesNotContain("ERROR", oFolder.LogText())
        End Using
    End Sub

    ''' <summary>
    ''' A profile with the strategy "Plans": MA crossover votes to a trade plans block that enters
    ''' both sides by the trade plan manager's template "Stop".
    ''' </summary>
    Private Shared Function PlansProfile(ByVal oFolder As CEngineFolder, ByRef oManager As CTradePlanManager, Optional ByVal fFirstLoss As Single = 0) As String
        CVotingEngineLib.Initialize(oFolder.AppPath, "VotingEngine.Log", New SortedList)
        oManager = New CTradePlanManager(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        VTVotingEngine80.modMain.goTradePlanManager = oManager
        Dim sError As String = ""
        Assert.True(CType(oManager, ITradePlanManager).SaveTemplate(TradePlanTemplates.StopTemplate(oManager, "Stop", fFirstLoss:=fFirstLoss), sError), sError)
        Dim sProfile As String = oFolder.NewProfile("Test")
        Dim sPlans As String = oFolder.NewStrategy("Plans", "MA Crossover", New CBlockTradePlans)
        CEngineFolder.SetBlockSetting(sPlans, "Orders", "TradePlanExecution", "EnterTrades", ITradePlan.enuEntryType.clEnterBoth)
        Return sProfile
    End Function

    ''' <summary>The trades of the strategy "Plans" on each symbol, each checked by hand.</summary>
    Private Shared Function Trades(ByVal sProfile As String, ByVal aoDP() As CDP) As List(Of String)
        Dim colTrades As New List(Of String)
        Dim oManager As New CStrategyManager
        oManager.AddPeriod(New CPeriod(enuPeriodicity.enuPeriodDaily, 1))
        oManager.EnableStrategy("Plans")
        oManager.LoadStrategies(sProfile, enuProfileMode.enuEOD, Nothing, False)
        For Each oDP As CDP In aoDP
            Dim tSettings As New TypeAnalyzeSettings With {.nAnalyzedStrategies = 1, .bFloatingBacktest = True, .nLenBT = oDP.NumRec, .bStatsAtLastBar = True}
            Dim oSignals As CVotingSignalsBase = Nothing
            oManager.Analyze(oDP, enuPeriodicity.enuPeriodDaily, 1, 0, oDP.NumRec, False, tSettings, Nothing, Nothing, oSignals)
            Dim aoOrders() As COrderStrategy = Nothing
            Dim nOrders As Integer = oSignals.GetSignals("Plans").GetOrders(enuPeriodicity.enuPeriodDaily, 1, aoOrders)
            Dim nLastExit As Integer = 0
            For n As Integer = 0 To nOrders - 1
                Dim oOrder As COrderStrategy = aoOrders(n)
                Assert.True(oOrder.nSigEntryRec >= nLastExit)
                Assert.Equal(oOrder.nSigEntryRec + 1, oOrder.nEntryRec)
                ' The plan's orders: the entry (1 long, -1 short) at the open, the exit back to flat.
                Dim oEntry As COrderTradePlan = oOrder.aoOrderTradePlan.First, oExit As COrderTradePlan = oOrder.aoOrderTradePlan.Last
                Assert.Equal({oDP.Open(oOrder.nEntryRec), If(oOrder.bLong, 1, -1)}, {oEntry.fPrice, oEntry.fQuantity})
                Assert.Equal(-oEntry.fQuantity, oExit.fQuantity)
                ' The stop: 2 % of the entry against the trade; its first bar after the entry.
                Dim fLevel As Single = oEntry.fPrice * If(oOrder.bLong, 0.98!, 1.02!)
                Dim nExit As Integer = oOrder.nEntryRec + 1
                Do While nExit < oDP.NumRec - 1 AndAlso If(oOrder.bLong, oDP.Low(nExit) > fLevel, oDP.High(nExit) < fLevel)
                    nExit += 1
                Loop
                Assert.Equal(nExit, oOrder.nExitRec)
                If If(oOrder.bLong, oDP.Low(nExit) <= fLevel, oDP.High(nExit) >= fLevel) Then
                    Dim fFill As Single = If(oOrder.bLong, Math.Min(fLevel, oDP.Open(nExit)), Math.Max(fLevel, oDP.Open(nExit)))
                    Assert.Equal(fFill, oExit.fPrice, 3)
                End If
                nLastExit = oOrder.nExitRec
                colTrades.Add(String.Join(" ", oDP.Symbol, oOrder.bLong, oOrder.nEntryRec, oOrder.nExitRec, oExit.fPrice))
            Next
        Next
        Return colTrades
    End Function

    ''' <summary>
    ''' The part of the position an order trades, set through the block's parameters as the
    ''' parameter editor sets it ("QuantityPercent" of Step 2's stop order): at 50 %, each stop
    ''' exit before the data's end sells half of what the trade's entry bought.
    ''' </summary>
    <Fact>
    Public Sub OrderQuantityPercentSetAsAParameterIsTraded()
        Using oFolder As New CEngineFolder(False)
            Dim sProfile As String = PlansProfile(oFolder, Nothing)
            Dim oStrategies As New CStrategyManager
            oStrategies.AddPeriod(New CPeriod(enuPeriodicity.enuPeriodDaily, 1))
            oStrategies.EnableStrategy("Plans")
            oStrategies.LoadStrategies(sProfile, enuProfileMode.enuEOD, Nothing, False)
            Dim colStep As New SortedList From {{"Condition 1", New SortedList From {{"Order 1", New SortedList From {{"QuantityPercent", 50.0!}}}}}}
            oStrategies.SetParameters(New SortedList From {{"Plans", New SortedList From {{"Orders", New SortedList From {{"Both", New SortedList From {{"Step 2", colStep}}}}}}}})

            Dim oDP As CDP = CEngineFolder.NewDP("ABC", 300, Function(n) CSng(100 + 10 * Math.Sin(n / 8.0)))
            Dim tSettings As New TypeAnalyzeSettings With {.nAnalyzedStrategies = 1, .bFloatingBacktest = True, .nLenBT = oDP.NumRec, .bStatsAtLastBar = True}
            Dim oSignals As CVotingSignalsBase = Nothing
            oStrategies.Analyze(oDP, enuPeriodicity.enuPeriodDaily, 1, 0, oDP.NumRec, False, tSettings, Nothing, Nothing, oSignals)
            Dim aoOrders() As COrderStrategy = Nothing
            Dim nOrders As Integer = oSignals.GetSignals("Plans").GetOrders(enuPeriodicity.enuPeriodDaily, 1, aoOrders)
            Dim nStopExits As Integer
            For n As Integer = 0 To nOrders - 1
                Dim oEntry As COrderTradePlan = aoOrders(n).aoOrderTradePlan(0), oExit As COrderTradePlan = aoOrders(n).aoOrderTradePlan(1)
                If oExit.dDate < oDP.Date(oDP.NumRec - 1) Then
                    nStopExits += 1
                    Assert.Equal(-0.5! * oEntry.fQuantity, oExit.fQuantity)
                End If
            Next
            Assert.True(nStopExits >= 2)
            Assert.DoesNotContain("ERROR", oFolder.LogText())
        End Using
    End Sub

    ''' <summary>
    ''' A plan with a step between the entry and the stop (a 0.2 % loss that places no order), whose
    ''' last trade is still open at the data's end after that step: the trade's result is its move
    ''' from the entry (bar 247) to the last close, though the middle step triggered only at bar 282.
    ''' </summary>
    <Fact>
    Public Sub TradeOpenAtTheEndAfterALaterStepIsMeasuredFromItsEntry()
        Using oFolder As New CEngineFolder(False)
            Dim sProfile As String = PlansProfile(oFolder, Nothing, 0.2!)
            Dim oStrategies As New CStrategyManager
            oStrategies.AddPeriod(New CPeriod(enuPeriodicity.enuPeriodDaily, 1))
            oStrategies.EnableStrategy("Plans")
            oStrategies.LoadStrategies(sProfile, enuProfileMode.enuEOD, Nothing, False)
            Dim oDP As CDP = CEngineFolder.NewDP("ABC", 284, Function(n) CSng(1000 + 100 * Math.Sin(n / 8.0)))
            oDP.ProfitData.PriceFactor = 1
            Dim tSettings As New TypeAnalyzeSettings With {.nAnalyzedStrategies = 1, .bFloatingBacktest = True, .nLenBT = oDP.NumRec, .bStatsAtLastBar = True}
            Dim oSignals As CVotingSignalsBase = Nothing
            oStrategies.Analyze(oDP, enuPeriodicity.enuPeriodDaily, 1, 0, oDP.NumRec, False, tSettings, Nothing, Nothing, oSignals)
            Dim aoOrders() As COrderStrategy = Nothing
            Dim nOrders As Integer = oSignals.GetSignals("Plans").GetOrders(enuPeriodicity.enuPeriodDaily, 1, aoOrders)
            Dim oOrder As COrderStrategy = aoOrders(nOrders - 1)
            Dim oEntry As COrderTradePlan = oOrder.aoOrderTradePlan.First, oExit As COrderTradePlan = oOrder.aoOrderTradePlan.Last
            Assert.Equal({247, oDP.NumRec - 1, 2}, {oOrder.nEntryRec, oOrder.nExitRec, CInt(oExit.nStep)})
            Assert.Equal(100 * (oDP.Close(oDP.NumRec - 1) / oEntry.fPrice - 1), oOrder.fProfitPctNet, 3)
            Assert.DoesNotContain("ERROR", oFolder.LogText())
        End Using
    End Sub

End Class
