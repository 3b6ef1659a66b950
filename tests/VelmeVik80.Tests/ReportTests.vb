Imports System.IO
Imports System.Windows.Forms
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
    ''' A new profile with strategies (by name) made in the To-Do list from the shipped Classic
    ''' template with Dual MA alone, entering the trades chosen in their stops dialogs (Nothing
    ''' leaves the template's), on the profile's daily time frame and the symbols (their daily bars
    ''' written before); the profile opened again.
    ''' </summary>
    Private Sub NewDualMAProfile(ByVal sProfile As String, ByVal colEnterTrades As Dictionary(Of String, String), ByVal ParamArray asSymbols() As String)
        P.UI(Sub() P.Core.mnuFileNewClick(sProfile))
        Dim oList As Form = WithDialog(Sub() P.Field(Of ToolStripMenuItem)("mnuEditToDoList").PerformClick(), "frmToDoList", Function(f) f)
        For Each oStrategy As KeyValuePair(Of String, String) In colEnterTrades
            Dim oNew As Form = WithDialog(Sub() Member(Of Button)(Member(Of Object)(oList, "ctlStrategySelector"), "cmdNew").PerformClick(), "frmStrategyNew", Function(f) f)
            P.UI(Sub() Member(Of TextBox)(oNew, "txtStrategyName").Text = oStrategy.Key)
            EditSystems(Sub() Member(Of Button)(oNew, "cmdOK").PerformClick(),
                        Sub(f)
                            Member(Of ComboBox)(f, "cboSystem").SelectedItem = "Dual MA"
                            Member(Of Button)(f, "cmdAdd").PerformClick()
                            Member(Of DataGridView)(f, "grdSystems").Rows(0).Selected = True
                            Member(Of Button)(f, "cmdRemove").PerformClick()
                        End Sub, If(oStrategy.Value Is Nothing, Nothing, Sub(f) Member(Of ComboBox)(f, "cboEnterTrades").SelectedItem = oStrategy.Value))
        Next
        P.UI(Sub() Member(Of Button)(oList, "cmdOK").PerformClick())
        P.UI(Sub()
                 SaveDailyTimeframe()
                 For Each sSymbol As String In asSymbols
                     CType(P.Core, IOTSignalWatch).AddSymbol(sSymbol, "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
                 Next
             End Sub)
        P.UI(Sub() P.Core.mnuFileOpenClick(sProfile))
    End Sub

    ''' <summary>
    ''' File > Print Reports: the performance summary's row of the strategy in a section (All
    ''' Trades, Long Trades ...), backtest then forward test.
    ''' </summary>
    Private Function PrintPerformanceSummary(ByVal sStrategy As String) As Func(Of String, String())
        Dim sFile As String = PrintedReport("Performance Summary Report")
        File.Delete(sFile)
        P.UI(Sub() P.Core.mnuPrintReportsClick())
        Assert.True(File.Exists(sFile), LogText())
        Dim asLines() As String = File.ReadAllLines(sFile)
        Return Function(sSection) asLines.SkipWhile(Function(s) s <> sSection).First(Function(s) s.StartsWith(sStrategy & " ")).Substring(sStrategy.Length + 1).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>
    ''' A strategy made in the To-Do list from the shipped Classic template with Dual MA alone, on
    ''' the profile's daily time frame and two symbols: Print Reports has their analysis store the
    ''' trades, which no analysis kept before, and prints their performance summary, under the
    ''' test settings the tab shows for a profile that never saved them.
    ''' </summary>
    <Fact>
    Public Sub PrintReportsPrintsTheTradesOfTheStrategyItAnalysesForTheReport()
        ' RPA's closes: 100, up 2 a bar from bar 200 (102, the 5-bar average over the 20-bar one:
        ' long) to 120 on bar 209, then flat; RPB's 50, down 1 a bar from bar 100 (49: short) to 40
        ' on bar 109, then flat. Each bar opens 0.5 under its close, its high and low 1 off it.
        WriteDailyBars("RPA", 300, Function(i) If(i < 200, 100, 100 + 2 * Math.Min(i - 199, 10)))
        WriteDailyBars("RPB", 300, Function(i) If(i < 100, 50, 50 - Math.Min(i - 99, 10)))
        NewDualMAProfile(P.ProfilePath("DualReport"), New Dictionary(Of String, String) From {{"Dual Report", Nothing}}, "RPA", "RPB")

        Dim fnRow As Func(Of String, String()) = PrintPerformanceSummary("Dual Report")
        ' Entered at the signal bar's close, in the market from the next bar, and left at the close
        ' two bars after the next pivot (the Classic template's exit): RPA long at 102, the highs'
        ' pivot on bar 209, out at 120 on bar 211; RPB short at 49, the lows' pivot on bar 109, out
        ' at 40 on bar 111. Both won, in the backtest (the 250 bars up to this month's start, from
        ' bar 50 or earlier), in 10 bars. Profit per share (net) of a slippage of 0.02 and
        ' commissions of 0.01 on entry and on exit: 0.04 a trade.
        Dim fLong As Double = (120 - 102 - 0.04) / 102 * 100, fShort As Double = (49 - 40 - 0.04) / 49 * 100
        Dim asFT() As String = {"0", "0", 0.0.ToString("N2"), 0.0.ToString("N2"), 0.0.ToString("N2"), 0.0.ToString("N2")}
        Assert.Equal({"2", "2", 100.0.ToString("N2"), ((fLong + fShort) / 2).ToString("N2"), ((fLong + fShort) / 2).ToString("N2"), 10.0.ToString("N2")}.Concat(asFT), fnRow("All Trades"))
        Assert.Equal({"1", "1", 100.0.ToString("N2"), fLong.ToString("N2"), fLong.ToString("N2"), 10.0.ToString("N2")}.Concat(asFT), fnRow("Long Trades"))
        Assert.Equal({"1", "1", 100.0.ToString("N2"), fShort.ToString("N2"), fShort.ToString("N2"), 10.0.ToString("N2")}.Concat(asFT), fnRow("Short Trades"))
    End Sub

    ''' <summary>
    ''' Edit > Strategies' Test Settings tab opened, changed by oEdit, then OK; the profit method it
    ''' showed when it opened.
    ''' </summary>
    Private Function EditTestSettings(ByVal oEdit As Action(Of Object)) As String
        Dim oList As Form = WithDialog(Sub() P.Field(Of ToolStripMenuItem)("mnuEditToDoList").PerformClick(), "frmToDoList", Function(f) f)
        P.UI(Sub() Member(Of TabControl)(oList, "tabMain").SelectedTab = Member(Of TabPage)(oList, "tabTestSettings"))
        Return P.UI(Function()
                        Dim oTab As Object = Member(Of Object)(oList, "ctlTestSettings")
                        Dim sProfit As String = Member(Of ComboBox)(oTab, "cmbProfit").Text
                        oEdit(oTab)
                        Member(Of Button)(oList, "cmdOK").PerformClick()
                        Return sProfit
                    End Function)
    End Function

    ''' <summary>
    ''' Edit > Strategies > Test Settings as a user saves them (a floating back test of 40 bars, a
    ''' forward test of 10, profit in percent, slippage 0.25, commissions of 1 on entry and exit)
    ''' make the trades Print Reports prints; the tab opened again shows Percent, which a later OK
    ''' keeps.
    ''' </summary>
    <Fact>
    Public Sub PrintReportsPrintsTheTradesUnderTheSavedTestSettings()
        ' TSA's closes: 100, up 2 a bar from bar 20 (102: long) to 120 on bar 29, then flat; TSB's
        ' 50, down 1 a bar from bar 55 (49: short) to 40 on bar 64, then flat.
        WriteDailyBars("TSA", 90, Function(i) If(i < 20, 100, 100 + 2 * Math.Min(i - 19, 10)))
        WriteDailyBars("TSB", 90, Function(i) If(i < 55, 50, 50 - Math.Min(i - 54, 10)))
        NewDualMAProfile(P.ProfilePath("TestSettings"), New Dictionary(Of String, String) From {{"Dual Costs", Nothing}}, "TSA", "TSB")
        ' First under the defaults (250 bars, per share net, 0.04 a trade): TSA's long from 102 to 120
        ' and TSB's short from 49 to 40 both in the back test.
        Dim fLong As Double = (120 - 102 - 0.04) / 102 * 100, fShort As Double = (49 - 40 - 0.04) / 49 * 100
        Dim asFT() As String = {"0", "0", 0.0.ToString("N2"), 0.0.ToString("N2"), 0.0.ToString("N2"), 0.0.ToString("N2")}
        Assert.Equal({"2", "2", 100.0.ToString("N2"), ((fLong + fShort) / 2).ToString("N2"), ((fLong + fShort) / 2).ToString("N2"), 10.0.ToString("N2")}.Concat(asFT), PrintPerformanceSummary("Dual Costs")("All Trades"))
        Assert.Equal("Per share (net)", EditTestSettings(Sub(o)
                                                             Member(Of TextBox)(o, "txtBackTest").Text = "40"
                                                             Member(Of TextBox)(o, "txtForwardTest").Text = "10"
                                                             Member(Of ComboBox)(o, "cmbProfit").SelectedIndex = 1
                                                             Member(Of TextBox)(o, "txtSlippage").Text = "0.25"
                                                             Member(Of TextBox)(o, "txtEntryCommission").Text = "1"
                                                             Member(Of TextBox)(o, "txtExitCommission").Text = "1"
                                                         End Sub))

        Dim fnRow As Func(Of String, String()) = PrintPerformanceSummary("Dual Costs")
        ' The back test is the 40 bars up to this month's start (the update period the tab keeps:
        ' its last bar 67 to 89, its first 28 to 50): TSA's long, entered on bar 21, is not in it,
        ' nor in the forward test after it. TSB's short, entered on bar 56 at 49 and out at 40 on bar 66, pays 1 % and 0.25 % of
        ' 49 on entry and 1 % of 40 on exit.
        fShort = (49 - 40 - 0.0125 * 49 - 0.01 * 40) / 49 * 100
        Assert.Equal({"1", "1", 100.0.ToString("N2"), fShort.ToString("N2"), fShort.ToString("N2"), 10.0.ToString("N2")}.Concat(asFT), fnRow("All Trades"))
        Assert.Equal("Percent", EditTestSettings(Sub(o) Member(Of TextBox)(o, "txtForwardTest").Text = "11"))
        Assert.Equal(1, P.UI(Function() CInt(VTUtility80.modUtilityMain.goProfileIni.LoadData("Profit Calculation", "CalculationMethod", 0))))
    End Sub

    ''' <summary>
    ''' Edit > Strategies on a profile whose daily time frame loads 90 bars, fewer than the 250 of
    ''' the back test the Test Settings tab shows: selecting the tab and the Strategies tab again
    ''' changes nothing, so OK closes the list and saves no test settings; a back test of 300 bars
    ''' typed in the tab is refused, and one of 40 is saved.
    ''' </summary>
    <Fact>
    Public Sub EditStrategiesTestSettingsTabSavesOnlyWhatTheUserChanged()
        P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath("ShortBackTest")))
        AddDailyTimeframeForStrategies("90")
        Dim oList As Form = WithDialog(Sub() P.Field(Of ToolStripMenuItem)("mnuEditToDoList").PerformClick(), "frmToDoList", Function(f) f)
        Dim oTabs As TabControl = Member(Of TabControl)(oList, "tabMain")
        P.Main.BeginInvoke(New Action(Sub() oTabs.SelectedTab = Member(Of TabPage)(oList, "tabTestSettings")))
        P.Main.BeginInvoke(New Action(Sub() oTabs.SelectedTab = Member(Of TabPage)(oList, "tabStrategies")))
        Assert.False(P.UI(Function() Application.OpenForms.Cast(Of Form).Any(Function(f) f.GetType().Name = "MessageBoxForm")))
        P.UI(Sub() Member(Of Button)(oList, "cmdOK").PerformClick())
        Assert.False(P.UI(Function() oList.Visible))
        Dim fnSaved As Func(Of String, String, Integer) = Function(sSection, sItem) P.UI(Function() VTUtility80.modUtilityMain.goProfileIni.LoadData(sSection, sItem, -1))
        Assert.Equal({-1, -1}, {fnSaved("Time Periods", "LenBT"), fnSaved("Profit Calculation", "CalculationMethod")})

        oList = WithDialog(Sub() P.Field(Of ToolStripMenuItem)("mnuEditToDoList").PerformClick(), "frmToDoList", Function(f) f)
        Dim oBackTest As TextBox = Member(Of TextBox)(Member(Of Object)(oList, "ctlTestSettings"), "txtBackTest")
        P.UI(Sub()
                 Member(Of TabControl)(oList, "tabMain").SelectedTab = Member(Of TabPage)(oList, "tabTestSettings")
                 oBackTest.Text = "300"
             End Sub)
        Assert.Equal("The back test cannot be longer than the 90 bars loaded.", WithMessage(Sub() Member(Of Button)(oList, "cmdOK").PerformClick()))
        P.UI(Sub()
                 oBackTest.Text = "40"
                 Member(Of Button)(oList, "cmdOK").PerformClick()
             End Sub)
        Assert.False(P.UI(Function() oList.Visible))
        Assert.Equal(40, fnSaved("Time Periods", "LenBT"))
    End Sub

    ''' <summary>
    ''' Two strategies from the Classic template whose stops dialogs are set to enter longs and
    ''' shorts only, on RPA and RPB as above with no costs: each trades its side alone, RPA's long
    ''' from 102 to 120 (17.65 %), RPB's short from 49 to 40 (18.37 %).
    ''' </summary>
    <Fact>
    Public Sub PrintReportsPrintsTheTradesOfTheSideTheStopsDialogEnters()
        WriteDailyBars("RPA", 300, Function(i) If(i < 200, 100, 100 + 2 * Math.Min(i - 199, 10)))
        WriteDailyBars("RPB", 300, Function(i) If(i < 100, 50, 50 - Math.Min(i - 99, 10)))
        NewDualMAProfile(P.ProfilePath("EnterTrades"), New Dictionary(Of String, String) From {{"Dual Longs", "enuLongs"}, {"Dual Shorts", "enuShorts"}}, "RPA", "RPB")
        EditTestSettings(Sub(o)
                             Member(Of TextBox)(o, "txtSlippage").Text = "0"
                             Member(Of TextBox)(o, "txtEntryCommission").Text = "0"
                             Member(Of TextBox)(o, "txtExitCommission").Text = "0"
                         End Sub)
        ' Backtest trades, won, hit rate, % a symbol, % a trade, bars; then the forward test's.
        Dim asNone() As String = {"0", "0", 0.0.ToString("N2"), 0.0.ToString("N2"), 0.0.ToString("N2"), 0.0.ToString("N2")}
        Dim asLong() As String = {"1", "1", 100.0.ToString("N2"), 17.65.ToString("N2"), 17.65.ToString("N2"), 10.0.ToString("N2")}
        Dim asShort() As String = {"1", "1", 100.0.ToString("N2"), 18.37.ToString("N2"), 18.37.ToString("N2"), 10.0.ToString("N2")}
        Dim fnLongs As Func(Of String, String()) = PrintPerformanceSummary("Dual Longs"), fnShorts As Func(Of String, String()) = PrintPerformanceSummary("Dual Shorts")
        Assert.Equal(asLong.Concat(asNone), fnLongs("All Trades"))
        Assert.Equal(asLong.Concat(asNone), fnLongs("Long Trades"))
        Assert.Equal(asNone.Concat(asNone), fnLongs("Short Trades"))
        Assert.Equal(asShort.Concat(asNone), fnShorts("All Trades"))
        Assert.Equal(asNone.Concat(asNone), fnShorts("Long Trades"))
        Assert.Equal(asShort.Concat(asNone), fnShorts("Short Trades"))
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
