Imports System.IO
Imports VTBase80

''' <summary>
''' File > Print Reports through the running program: the reports are printed, which the Crystal
''' stand-in does to &lt;temp&gt;/Crystal Reports/&lt;title&gt;.txt on a machine without a printer. Part of
''' the program's tests, so that it runs before the Exit test.
''' </summary>
Partial Public Class ProgramTests

    Private Shared Function PrintedReport(ByVal sTitle As String) As String
        Return Path.Combine(Path.GetTempPath(), "Crystal Reports", sTitle & ".txt")
    End Function

    ''' <summary>
    ''' The account summary, the Schedule D of both terms, and the account's trades of today
    ''' (100 RPT bought and sold at market, at its last close 25) among its transactions.
    ''' </summary>
    <Fact>
    Public Sub PrintReportsPrintsTheAccountsOfTheDefaultBroker()
        Dim oPaper As IBrokerClient = VTUtility80.modUtilityMain.goBrokerManager.DefaultBroker
        Dim sFile As String = PrintedReport("Account Summary Report")
        Dim sScheduleD As String = PrintedReport("Schedule D Report")
        Dim sTrades As String = PrintedReport("Transaction Summary Report")
        For Each sReport As String In {sFile, sScheduleD, sTrades}
            File.Delete(sReport)
        Next
        NewProfileTrading("Reports", "RPT")
        Assert.True(P.UI(Function() oPaper.AddAccount("Reports", "R-1", 25000, Nothing, 1, False, "")))
        For Each nAction As IOrder.enuOrderAction In {IOrder.enuOrderAction.enuBuy, IOrder.enuOrderAction.enuSell}
            Dim tOrder As New IBrokerClient.TypePlaceOrderDetails With {.sAccountName = "Reports", .sSymbol = "RPT", .nSymbolType = enuSymbolType.enuSymbolTypeStock, .nPeriodicity = enuPeriodicity.enuPeriodDaily, .nCompression = 1, .nOrderAction = nAction, .nOrderType = IOrder.enuOrderType.enuMarket, .nOrderTIF = IOrder.enuTimeInForce.enuGTC, .fQuantity = 100}
            Dim sError As String = ""
            Assert.True(P.UI(Function() oPaper.PlaceOrder(tOrder, sError)), sError)
            WaitFor(Function() oPaper.OpenPositionCollection.SubPositionsByAccount("Reports").Any() = (nAction = IOrder.enuOrderAction.enuBuy))
        Next

        P.UI(Sub() P.Core.mnuPrintReportsClick())

        Dim asLines() As String = File.ReadAllLines(sFile)
        Assert.Equal("Account Summary Report", asLines(0))
        Assert.Contains("BROKER: " & oPaper.Name, asLines)
        Assert.Contains(asLines, Function(s) s.StartsWith("Reports ") AndAlso s.Contains(25000.0.ToString("N2")))
        Assert.Contains(asLines, Function(s) s.StartsWith("Sum of "))
        ' Each account's Schedule D is printed for the short and the long term.
        asLines = File.ReadAllLines(sScheduleD)
        Assert.Contains("SCHEDULED_TYPE: Short", asLines)
        Assert.Contains("SCHEDULED_TYPE: Long", asLines)
        asLines = File.ReadAllLines(sTrades)
        Assert.Equal(2, asLines.Count(Function(s) s.Contains(" RPT ") AndAlso s.Contains(25.0.ToString("N2"))))
        Assert.Contains("Sum of Amount: " & 0.0.ToString("N2"), asLines)
    End Sub

    ''' <summary>
    ''' A strategy of the program's folder: the MA crossover system's vote traded by the orders
    ''' block (as the voting engine keeps a strategy: its voting tree and block settings).
    ''' </summary>
    Private Sub NewStrategy(ByVal sName As String, ByVal ParamArray asStops() As String)
        Dim sPath As String = P.AppDir & "\Strategies\" & sName & ".ots"
        Directory.CreateDirectory(Path.Combine(P.AppDir, "Strategies"))
        VCheck.modGlobals.goDBEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0").Close()
        Dim oTree As New VTVotingEngine80.CVotingTree
        oTree.AddBlock(New VTVotingEngine80.CBlockClassicOTVoting With {.UniqueID = "Systems"}, Nothing)
        oTree.AddBlock(New VTVotingEngine80.CBlockStops With {.UniqueID = "Orders"}, New String() {"Systems"})
        oTree.Root = "Orders"
        oTree.Save(sPath, "_VotingTree", "")
        Dim oStrategy As New VTVotingEngine80.CStrategyMain With {.UniqueID = sName}
        oStrategy.LoadSettings(sPath, "", P.AppDir & "\Results\Maker.otr", "")
        oStrategy.GetClassicOTVotingBlock.AddSystem("MA Crossover", "MA Crossover", True)
        ' The stops named are switched on (the trades then end at a stop, at the close).
        Dim colStops As New SortedList
        For Each sStop As String In asStops
            colStops.Add(sStop, New SortedList From {{"Enabled", True}})
        Next
        If colStops.Count > 0 Then oStrategy.GetStopsBlock.SetParameters(colStops)
        oStrategy.SaveSettings(sPath, False)
        CType(oStrategy, IDisposable).Dispose()
        If colStops.Count > 0 Then
            Dim oIni As New VCheck.CIni(sPath, "Orders")
            oIni.SaveData("Execution", "ExitExecution", CInt(VTVotingEngine80.CBlockStops.enumExitExecution.enuMarketOnClose))
            oIni.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' The analysis of a profile whose data is kept for the reports stores each strategy's trades
    ''' (019 COrders, in the results database of the strategy's results manager) and, at chart speed
    ''' Live, the symbol's vote line (033 CResultsMgr of the voting engine); Print Reports asks
    ''' the reporting engine for the vote line report of the analysed time frame, which the program
    ''' makes from those trades.
    ''' </summary>
    <Fact>
    Public Sub PrintReportsPrintsTheVoteLineReportOfTheTradesTheAnalysisStored()
        Const NUM_BARS As Integer = 300
        Dim sProfile As String = P.ProfilePath("Votes")
        Dim sFile As String = PrintedReport("Performance Summary Report")
        P.UI(Sub() NewStrategy("Reported"))
        P.UI(Sub() P.Core.mnuFileNewClick(sProfile))
        P.UI(Sub()
                 VTUtility80.modUtilityMain.goVote.EnableStrategy("Reported")
                 SaveDailyTimeframe()
             End Sub)
        ' Opened by the path the File dialogs give (the program's folder joined with a backslash).
        Dim nLogStart As Integer = LogText().Length
        P.UI(Sub() P.Core.mnuFileOpenClick(P.AppDir & "\PROFILES/Votes.vtp"))
        Assert.Contains("Reported", P.UI(Function() Enumerable.Range(0, VTUtility80.modUtilityMain.goVote.NumStrategies).Select(Function(n) VTUtility80.modUtilityMain.goVote.Strategy(n)).ToList()))
        VTUtility80.modUtilityMain.goProfile.EnableDataForReports = True
        ' Options > Chart speed Live: the analysis keeps each symbol's vote line in the results.
        Dim nChartSpeed As enuChartSpeed = VTUtility80.modUtilityMain.goGlobals.ChartSpeed
        VTUtility80.modUtilityMain.goGlobals.ChartSpeed = enuChartSpeed.Live

        ' A wave of daily bars up to today.
        P.UI(Sub()
                 Dim oTP As INSTradePeriodPC = VTUtility80.modUtilityMain.goTradePeriodMgr.GetReference("WAVE", "US", "NYSE", enuPeriodicity.Daily, 1)
                 Dim adDate(NUM_BARS - 1) As Date, afOpen(NUM_BARS - 1), afHigh(NUM_BARS - 1), afLow(NUM_BARS - 1), afClose(NUM_BARS - 1), afVolume(NUM_BARS - 1), afOI(NUM_BARS - 1) As Single
                 For i As Integer = 0 To NUM_BARS - 1
                     adDate(i) = oTP.DateBarsAfter(Now, i - NUM_BARS + 1)
                     afClose(i) = CSng(100 + 10 * Math.Sin(i / 8.0))
                     afOpen(i) = If(i = 0, afClose(i), afClose(i - 1))
                     afHigh(i) = Math.Max(afOpen(i), afClose(i)) + 1
                     afLow(i) = Math.Min(afOpen(i), afClose(i)) - 1
                     afVolume(i) = 1000
                 Next
                 VTUtility80.modUtilityMain.goGlobals.goLoadSave.SaveData("WAVE", "US", "NYSE", enuSymbolType.Stock, "WAVE", "", enuProfileMode.enuRT, enuPeriodicity.Daily, 1, False, NUM_BARS, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOI, 0)
                 CType(P.Core, IOTSignalWatch).AddSymbol("WAVE", "US", "NYSE", enuSymbolType.Stock)
                 VTUtility80.modUtilityMain.goOTProcessCallback.CmdRequestAddSymbolToAnalyze("", "", "WAVE", "US", "NYSE", enuSymbolType.Stock, enuSymbolCommand.enuSymbolAnalyze, enuSymbolTestPriority.enuPriorityBulk, enuProcessRequire.enuTestCommandAnalyze, enuNeuralNetworkPass.enuAnalyze)
             End Sub)

        VTUtility80.modUtilityMain.goGlobals.ChartSpeed = nChartSpeed
        ' The voting engine's results manager stored the symbol's results (its vote line).
        Assert.True(P.UI(Function() CInt(VTDataStoreAPI80.modResultsDB.goDBResults().OpenRecordset("SELECT COUNT(*) FROM [Results_VotingEngine] WHERE [Symbol] = 'WAVE' AND [Item] = '_VoteLine'").Fields(0).Value)) > 0)

        File.Delete(sFile)
        P.UI(Sub() P.Core.mnuPrintReportsClick())

        Assert.True(File.Exists(sFile), LogText())
        Dim asLines() As String = File.ReadAllLines(sFile)
        Assert.Contains("PROFILE_NAME: Votes", asLines)
        ' The trades of the one strategy are all the profile's (backtest, then forward test).
        Dim asAll() As String = asLines.SkipWhile(Function(s) s <> "All Trades").First(Function(s) s.StartsWith("All Strategies ")).Substring(15).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim asTrend() As String = asLines.SkipWhile(Function(s) s <> "All Trades").First(Function(s) s.StartsWith("Reported ")).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Skip(1).ToArray()
        Assert.True(CInt(asTrend(0)) > 0, String.Join(vbLf, asLines))
        Assert.Equal(asAll, asTrend)
        Assert.Empty(LogText().Substring(nLogStart).Split(CChar(vbLf)).Where(Function(s) s.Contains(" ERROR ") AndAlso Not s.Contains("WebException")))
    End Sub

    ''' <summary>
    ''' The GA block's probe found a rule of the block's GA (trained here by its run window on
    ''' samples where only gene 1 on with gene 2 in its third state is profitable): Report shows the
    ''' rule's report, the samples the rule selects.
    ''' </summary>
    <Fact>
    Public Sub GAProbeReportShowsTheSamplesOfTheRule()
        Const NUM_SAMPLES As Integer = 600
        Dim sPath As String = Path.Combine(P.AppDir, "Learner.ots")
        VCheck.modGlobals.goDBEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0").Close()
        Dim oTree As New VTVotingEngine80.CVotingTree
        Dim oBlock As New VTVotingEngine80.CBlockGASignals With {.UniqueID = "GA"}
        oTree.AddBlock(oBlock, Nothing)
        oTree.Save(sPath, "_VotingTree", "")
        P.UI(Sub() oBlock.LoadSettings(sPath, "", "", ""))
        Dim oRandom As New Random(5)
        Dim afData(3, NUM_SAMPLES - 1) As Single, asInfo(1, NUM_SAMPLES - 1) As String
        Dim afLong(6, NUM_SAMPLES - 1) As Single, afShort(6, NUM_SAMPLES - 1) As Single
        For n As Integer = 0 To NUM_SAMPLES - 1
            afData(1, n) = oRandom.Next(2)
            afData(2, n) = oRandom.Next(3)
            afData(3, n) = CSng(oRandom.NextDouble * 100)
            asInfo(0, n) = "ABC" : asInfo(1, n) = "2023-01-02"
            afLong(1, n) = If(afData(1, n) = 1 And afData(2, n) = 2, 5, -1) : afLong(2, n) = afLong(1, n)
        Next
        Dim oGA As New VTGeneticAlgorithmSolver80.CGeneticAlgorithm("GA", 3, sPath)
        oGA.CreateDataTable(3)
        oGA.SaveDataToTable(afData, asInfo, afLong, afShort, New Integer(NUM_SAMPLES - 1) {})
        oGA.RunFor = VTGeneticAlgorithmSolver80.CGeneticAlgorithm.enuRunFor.rfLong
        oGA.PopulationSize = 40 : oGA.NoOfRules = 10 : oGA.Iterations = 5 : oGA.Discretization = 4
        For nGene As Integer = 0 To 2
            oGA.SetGeneType(nGene, nGene + 1, 3, True)
        Next
        Dim atRules(0) As CChromosome
        P.UI(Sub()
                 Using oRun As New VTVotingEngine80.frmGARun(oGA)
                     oRun.Show()
                     Assert.True(oRun.Run(oGA, {0, 0, 0, 0}, False))
                 End Using
                 ReDim atRules(oGA.CountRules(True) - 1)
                 For n As Integer = 0 To atRules.Length - 1
                     atRules(n) = New CChromosome With {.Genes = New Integer(2) {}}
                 Next
                 oGA.LoadRules(True, "GA", 3, New Boolean(3) {}, atRules)
             End Sub)
        Dim oProbe As New VTUtility80.CAIProbe With {.Rule = atRules(0).RuleNumber, .LongSig = True}

        Dim asLines() As String = P.UI(Function()
                                           Using oForm As New VTVotingEngine80.frmBlockGASignalsProbe(New Collection, oProbe, oGA.FitnessType, sPath, "GA", Nothing, Nothing, {0, 0, 0, 0})
                                               oForm.GeneticAlgorithm = oGA
                                               oForm.Show()
                                               Member(Of Windows.Forms.Button)(oForm, "cmdReport").PerformClick()
                                           End Using
                                           Dim oView As Windows.Forms.Form = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).Single(Function(f) f.Text = "GA Rule Report - GA Rule " & oProbe.Rule)
                                           Dim sText As String = oView.Controls(0).Controls(0).Text
                                           oView.Close()
                                           Return sText.Split(New String() {Environment.NewLine}, StringSplitOptions.None)
                                       End Function)
        Assert.True(asLines.Contains("RULE: " & oProbe.Rule), String.Join(vbLf, asLines))
        Assert.True(asLines.Count(Function(s) s.StartsWith("ABC ")) > 0, String.Join(vbLf, asLines))
        Assert.Contains("Average of Profit: " & 5.0.ToString("N2"), asLines)
    End Sub

End Class
