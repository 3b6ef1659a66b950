Imports System.IO
Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The analysis and the data jobs through the running program's signal watch (the core): the auto
''' mode collecting OmniData from the data service's stand-in and analysing the focus list, and the
''' symbol lists as the signal watch gives them. Part of the program's tests, so that they run
''' before the Exit test.
''' </summary>
Partial Public Class ProgramTests

    Private ReadOnly Property Watch() As IOTSignalWatch
        Get
            Return CType(P.Core, IOTSignalWatch)
        End Get
    End Property

    ''' <summary>
    ''' The data service's stand-in (an account and a day of stock quotes) and OmniData with its
    ''' stocks database in a folder of its own, which DALRIZA.INI names; the program logs on to it.
    ''' </summary>
    Private Function StartOmniData(ByVal sDir As String) As OmniDataServer.Server
        Dim sRoot As String = Path.Combine(sDir, "OmniData")
        Dim sServer As String = Path.Combine(sDir, "Server")
        Directory.CreateDirectory(Path.Combine(sRoot, "US"))
        Directory.CreateDirectory(Path.Combine(sServer, "US", "Stocks"))
        File.WriteAllText(Path.Combine(sServer, "accounts.txt"), "demo,secret" & vbCrLf)
        File.WriteAllText(Path.Combine(sServer, "US", "Stocks", "Q20240102.txt"), "AAA,NYSE,10,11,9,10.5,1000" & vbCrLf & "BBB,NYSE,5,6,4,5.5,300" & vbCrLf)
        ' The stocks database with its list of all stocks, AAA and BBB.
        CreateOmniDataStocks(Path.Combine(sRoot, "US", "Stocks.osd"),
            "INSERT INTO [Lists] ([ListID],[FolderID],[FolderLookupID],[ParentListID],[ListName],[Description],[IsEditable],[IsViewable],[IsDeletable],[IsAnalyzed],[IsAlwaysAnalyzed],[IsQueryBased],[BasedOn],[TotalCount],[Periodicity],[Compression],[SQLText],[Script]) VALUES (5, 1, 0, 5, 'All Stocks', 'All Stocks', False, True, False, True, True, True, 'F', 0, 2, 1, '[Type] = 1', '')",
            "INSERT INTO [Symbols] ([Symbol],[Name],[Country],[Exchange],[Type],[Status],[PE]) VALUES ('AAA', 'Aaa Corp', 'US', 'NYSE', 1, 'A', 10)",
            "INSERT INTO [Symbols] ([Symbol],[Name],[Country],[Exchange],[Type],[Status],[PE]) VALUES ('BBB', 'Bbb Inc', 'US', 'NYSE', 1, 'A', 40)")
        File.WriteAllText(Path.Combine(sDir, "DALRIZA.INI"), "[OmniData]" & vbCrLf & "Path=" & sRoot & vbCrLf)
        Dim oServer As New OmniDataServer.Server(sServer)
        oServer.Start(0, 0)
        Directory.CreateDirectory(Path.Combine(P.AppDir, "Database"))
        File.WriteAllText(Path.Combine(P.AppDir, "Database", "OmniData.ini"), "[OmniData]" & vbCrLf & "GatewaySrv=127.0.0.1:" & oServer.GatewayPort & vbCrLf)
        Environment.SetEnvironmentVariable("XDG_DATA_DIRS", sDir)
        P.UI(Sub() Watch.SetDataService("OmniData", "demo", "secret", True, False, False, 0))
        Return oServer
    End Function

    ''' <summary>
    ''' The stand-in stopped and the data settings back to the program folder's (no account).
    ''' </summary>
    Private Sub StopOmniData(ByVal oServer As OmniDataServer.Server, ByVal sOldDataDirs As String)
        Environment.SetEnvironmentVariable("XDG_DATA_DIRS", sOldDataDirs)
        P.UI(Sub() Watch.SetDataService("OmniData", "", "", True, False, False, 0))
        oServer.Stop()
    End Sub

    ''' <summary>
    ''' The auto mode; the web service's stand-in gives the OmniData settings, among them the
    ''' address of the stocks' install package (a file of 3 MB), which the install offer sizes.
    ''' </summary>
    <Fact>
    Public Sub RunAutoModeCollectsTheDataAndAnalysesTheFocusList()
        Dim sOldDataDirs As String = Environment.GetEnvironmentVariable("XDG_DATA_DIRS")
        Dim oServer As OmniDataServer.Server = StartOmniData(Path.Combine(P.AppDir, "AutoMode"))
        Dim sWebIni As String = Path.Combine(P.AppDir, "web.ini"), sOldUrl As String = VCheck.CIni.LoadStringFromIni(sWebIni, "WebService", "URL", "")
        Dim sPackage As String = Path.Combine(P.AppDir, "AutoMode", "OmniDataStocks.exe")
        File.WriteAllBytes(sPackage, New Byte(3 * 1048576 - 1) {})
        File.WriteAllText(Path.Combine(P.AppDir, "AutoMode", "settings.txt"), "StocksFull=" & New Uri(sPackage).AbsoluteUri & vbCrLf)
        Dim oWeb As New OTWebServiceServer.OTWebServiceStandIn(Path.Combine(P.AppDir, "AutoMode"))
        VCheck.CIni.SaveStringToIni(sWebIni, "WebService", "URL", oWeb.Url)
        Try
            ' A profile analysing daily bars, with AAA, and sixty days of AAA's quotes at the data service.
            Dim sProfile As String = P.ProfilePath("Auto")
            P.UI(Sub()
                     P.Core.mnuFileNewClick(sProfile)
                     Watch.AddSymbol("AAA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
                     For Each sItem As String In {"NumTimeframes=1", "Periodicity_0=" & CInt(enuPeriodicity.Daily), "Compression_0=1", "Voting_0=True"}
                         VTUtility80.goProfileIni.SaveData("Timeframes", sItem.Split("="c)(0), sItem.Split("="c)(1))
                     Next
                     Dim oTP As INSTradePeriodPC = VTUtility80.goTradePeriodMgr.GetReference("AAA", "US", "NYSE", enuPeriodicity.Daily, 1)
                     For i As Integer = 0 To 59
                         File.WriteAllText(Path.Combine(P.AppDir, "AutoMode", "Server", "US", "Stocks", oTP.DateBarsAfter(Now, i - 59).ToString("\QyyyyMMdd") & ".txt"),
                                           String.Format("AAA,NYSE,{0}.5,{1},{2},{1},1000", 99 + i, 101 + i, 99 + i) & vbCrLf)
                     Next
                 End Sub)

            ' Collect data, update the options data and analyse; the funds' history, not installed, is
            ' offered once: no, and not again.
            Dim sOffer As String = WithDialog(Sub() Watch.RunAutoMode(1, {sProfile}, IOTSignalWatch.enuCheckState.enuChecked, IOTSignalWatch.enuCheckState.enuUnchecked, IOTSignalWatch.enuCheckState.enuChecked, IOTSignalWatch.enuCheckState.enuGreyed),
                                              "frmDownloadInstallData", Function(f)
                                                                            Dim sShown As String = Member(Of Label)(f, "lblMessage").Text & "|" & Member(Of Label)(f, "lblDownloadSize").Text
                                                                            Member(Of CheckBox)(f, "chkDontAskAgain").Checked = True
                                                                            Member(Of RadioButton)(f, "optNo").Checked = True
                                                                            Member(Of Button)(f, "cmdOK").PerformClick()
                                                                            Return sShown
                                                                        End Function)
            Assert.Contains("don't have OmniData history installed", sOffer)
            Assert.EndsWith("|3 MB", sOffer)
            Assert.Equal(New Uri(sPackage).AbsoluteUri, VCheck.CIni.LoadStringFromIni(Path.Combine(P.AppDir, "Database", "VTWeb.INI"), "OmniData", "StocksFull", ""))
            Assert.DoesNotContain("Invalid URI", LogText())
            Dim dEnd As Date = Now.AddSeconds(60)
            Do Until LogText().Contains("[Process] Analysis of 1 symbols done.")
                If Now > dEnd Then Throw New TimeoutException("The auto mode did not end: " & LogText())
                Threading.Thread.Sleep(100)
            Loop
            Assert.Contains("[Process] Analyzing 1 of 1 symbols...", LogText())
            ' The options data needs the options module, whose licence stays refused.
            Assert.Contains("Auto mode: the options data was not updated", LogText())
            Dim anPeriodicity() As enuPeriodicity = Nothing, anCompression() As Integer = Nothing, abAnalysis() As Boolean = Nothing
            Assert.Equal(1, P.UI(Function() Watch.GetProfileTimeframes(sProfile, anPeriodicity, anCompression, abAnalysis)))
            Assert.Equal({enuPeriodicity.Daily}, anPeriodicity)
            Assert.True(abAnalysis(0))

            ' The days downloaded are in the OmniData files the process library reads.
            Dim adBars() As Date = Nothing, af1() As Single = Nothing, af2() As Single = Nothing, af3() As Single = Nothing, afLoaded() As Single = Nothing, af5() As Single = Nothing, af6() As Single = Nothing, dUpdated As Date
            Assert.Equal(61, P.UI(Function() VTUtility80.goOTProcessCallback.GetLoadSave("OmniData", "").LoadData("AAA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, "", enuProfileMode.enuEOD, 0, Now, enuPeriodicity.Daily, 1, adBars, af1, af2, af3, afLoaded, af5, af6, dUpdated)))
            Assert.Equal({10.5!, 160}, {afLoaded(0), afLoaded(60)})
            ' The vote of all strategies on AAA is stored in the profile's focus list of that strategy.
            Assert.True(P.UI(Function()
                                 Dim rs As DAO.Recordset = VTUtility80.goGlobals.gdbProfile.OpenRecordset("SELECT [Symbol] FROM [FocusList_All Strategies_2_1]")
                                 Dim bFound As Boolean = Not rs.EOF AndAlso CStr(rs.Fields(0).Value) = "AAA"
                                 rs.Close()
                                 Return bFound
                             End Function), LogText())
        Finally
            VCheck.CIni.SaveStringToIni(sWebIni, "WebService", "URL", sOldUrl)
            oWeb.Dispose()
            StopOmniData(oServer, sOldDataDirs)
        End Try
    End Sub

    ''' <summary>
    ''' Edit > Symbol List over the OmniData the data service gives: a scan of all stocks on a data
    ''' field keeps those that pass it; the signal watch gives the list, its symbols and membership.
    ''' </summary>
    <Fact>
    Public Sub SymbolListDataScanIsListedThroughTheSignalWatch()
        Dim sOldDataDirs As String = Environment.GetEnvironmentVariable("XDG_DATA_DIRS")
        Dim oServer As OmniDataServer.Server = StartOmniData(Path.Combine(P.AppDir, "Scans"))
        Try
            P.UI(Sub() P.Core.mnuEditSymbolListClick())
            Dim asPassed() As String = P.UI(Function()
                                                Dim oLists As GalteRix.ctlOmniScans = SymbolListsWindow()
                                                oLists.NewFolder("Scans")
                                                oLists.NewList("Low PE")
                                                oLists.AddStartList("All Stocks")
                                                oLists.AddRule("[PE] < 30")
                                                oLists.RunScan()
                                                Return oLists.ListedSymbols()
                                            End Function)
            Assert.Equal({"AAA"}, asPassed)

            Dim nLists As Integer, asLists() As String = Nothing, atSymbols() As tSymbol = Nothing, nSymbols As Integer
            P.UI(Sub() Watch.GetFLLists(False, nLists, asLists))
            Assert.Contains("Low PE", asLists)
            RemoteWatch().GetListSymbols("Low PE", True, atSymbols, nSymbols)
            Assert.Equal(asPassed, atSymbols.Take(nSymbols).Select(Function(t) t.sSymbol).ToArray())
            Assert.True(P.UI(Function() Watch.InList("Low PE", "AAA", "", "", CType(-1, enuSymbolType))))
            Assert.False(P.UI(Function() Watch.InList("Low PE", "BBB", "", "", CType(-1, enuSymbolType))))
            P.UI(Sub() SymbolListsWindow().FindForm().Close())
        Finally
            StopOmniData(oServer, sOldDataDirs)
        End Try
    End Sub

    ''' <summary>
    ''' File > Import Data from the data service's stand-in (two trade days' quotes of OMD, a
    ''' symbol only OmniData holds), then OMD and OWN charted: each from the store that holds its
    ''' bars, and nothing errs.
    ''' </summary>
    <Fact>
    Public Sub ChartsOfImportedAndOwnSymbolsShowTheBarsOfTheStoreThatHoldsThem()
        Dim sOldDataDirs As String = Environment.GetEnvironmentVariable("XDG_DATA_DIRS")
        Dim nLogStart As Integer = LogText().Length
        Dim sDir As String = Path.Combine(P.AppDir, "Import")
        Dim oServer As OmniDataServer.Server = StartOmniData(sDir)
        Try
            Dim oDB As DAO.Database = VCheck.modGlobals.goDBEngine.OpenDatabase(Path.Combine(sDir, "OmniData", "US", "Stocks.osd"))
            oDB.Execute("INSERT INTO [Symbols] ([Symbol],[Name],[Country],[Exchange],[Type],[Status]) VALUES ('OMD', 'Omd Corp', 'US', 'NYSE', 1, 'A')")
            oDB.Close()
            Dim oTP As INSTradePeriodPC = P.UI(Function() VTUtility80.goTradePeriodMgr.GetReference("OMD", "US", "NYSE", enuPeriodicity.Daily, 1))
            For Each sClose As String In {"10.5", "11.25"}
                Dim dDay As Date = P.UI(Function() oTP.DateBarsAfter(Now, If(sClose = "10.5", -2, -1)))
                File.WriteAllText(Path.Combine(sDir, "Server", "US", "Stocks", dDay.ToString("\QyyyyMMdd") & ".txt"), "OMD,NYSE,10,12,9," & sClose & ",1000" & vbCrLf)
            Next
            P.UI(Sub() P.Core.mnuFileImportDataClick())

            ' OMD's bars are OmniData's; those of OWN, which only the program's store holds, its own.
            Dim aoCharts As New List(Of Object())
            For Each oSymbol In {New With {.sSymbol = "OMD", .nBars = 0}, New With {.sSymbol = "OWN", .nBars = 3}}
                ChartSymbol("Import" & oSymbol.sSymbol, oSymbol.sSymbol, oSymbol.nBars)
                aoCharts.Add(P.UI(Function()
                                      Dim oData As VTProcess80.CRTData = Member(Of Dictionary(Of Short, VTProcess80.CRTData))(P.Core, "moChartData").Values.Single()
                                      Dim oDP As IOTDP = oData.DP(enuPeriodicity.Daily, 1)
                                      Return New Object() {oData.DataSource, Enumerable.Range(0, oDP.NumRec).Select(Function(i) oDP.Close(i)).ToArray()}
                                  End Function))
                CloseCharts()
            Next
            Assert.Equal(New Object() {"OmniData", New Single() {10.5, 11.25}}, aoCharts(0))
            Assert.Equal(New Object() {"Dalriza", New Single() {100, 101, 102}}, aoCharts(1))
            ' No error but the web service's, which the program tests don't start.
            Assert.Empty(LogText().Substring(nLogStart).Split(CChar(vbLf)).Where(Function(s) s.Contains(" ERROR ") AndAlso Not s.Contains("WebException")))
        Finally
            StopOmniData(oServer, sOldDataDirs)
        End Try
    End Sub

    ''' <summary>
    ''' The signal watch answers from what the program holds: the shipped stops; after an analysis
    ''' by an MA crossover strategy, the dates of a symbol's open trade and the symbols trading long
    ''' and short; the focus list's chosen list, kept in the profile; a shipped list imported into
    ''' a profile that is not open.
    ''' </summary>
    <Fact>
    Public Sub SignalWatchAnswersStopsOrdersSignalsAndListsTheProgramHolds()
        Dim sOldDataDirs As String = Environment.GetEnvironmentVariable("XDG_DATA_DIRS")
        Dim oServer As OmniDataServer.Server = StartOmniData(Path.Combine(P.AppDir, "Held"))
        Dim sProfile As String = P.ProfilePath("Held")
        Try
            WriteDailyBars("UPW", 300, Function(i) CSng(100 + 10 * Math.Sin(i / 8.0)))
            WriteDailyBars("DNW", 300, Function(i) CSng(100 - 10 * Math.Sin(i / 8.0)))
            P.UI(Sub()
                     NewStrategy("Held")
                     P.Core.mnuFileNewClick(sProfile)
                     VTUtility80.modUtilityMain.goVote.EnableStrategy("Held")
                     SaveDailyTimeframe()
                     Watch.AddSymbol("UPW", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
                     Watch.AddSymbol("DNW", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
                     Watch.RunAutoMode(1, {sProfile}, IOTSignalWatch.enuCheckState.enuUnchecked, IOTSignalWatch.enuCheckState.enuUnchecked, IOTSignalWatch.enuCheckState.enuChecked, IOTSignalWatch.enuCheckState.enuUnchecked)
                 End Sub)

            Dim asNames() As String = Nothing, asProgIDs() As String = Nothing
            Assert.Equal(4, P.UI(Function() Watch.GetAllStops(asNames, asProgIDs)))
            Assert.Equal("VTStops80.CStops_FixedLoss", asProgIDs(Array.IndexOf(asNames, "Fixed Loss")))

            ' UPW's last order, the analysis's, is open: its signal and entry dates.
            Dim adDates(1) As Date, nAdvisor As Integer, sStop As String = Nothing, fStop As Single, sTemplate As String = Nothing
            Dim oAnalyze As VTProcess80.CAnalyze = P.UI(Function() VTProcess80.modMain.goAnalyzeServer.GetReference("UPW", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, Nothing))
            Dim oData As VTProcess80.CRTData = P.UI(Function() VTProcess80.modMain.goDataServer.GetReference("UPW", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, Nothing))
            Try
                Assert.True(RemoteWatch().CurrentOrderDetails("UPW", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.Daily, 1, adDates(0), adDates(1), nAdvisor, sStop, fStop, sTemplate))
                Dim adOrder() As Date = P.UI(Function()
                                                 Dim aoOrders() As COrderStrategy = Nothing
                                                 oAnalyze.SignalsPC("", enuPeriodicity.Daily, 1).GetOrders(enuPeriodicity.Daily, 1, aoOrders)
                                                 Dim oDP As CNSDPBase = oData.DPObject(enuPeriodicity.Daily, 1)
                                                 Return If(aoOrders.Last().nExitRec = oDP.NumRec - 1, {oDP.Date(aoOrders.Last().nSigEntryRec), oDP.Date(aoOrders.Last().nEntryRec)}, New Date() {})
                                             End Function)
                Assert.Equal(adOrder, adDates)
            Finally
                P.UI(Sub()
                         VTProcess80.modMain.goDataServer.FreeReference(oData, Nothing)
                         VTProcess80.modMain.goAnalyzeServer.FreeReference(oAnalyze, Nothing)
                     End Sub)
            End Try

            Dim atLong() As tSymbol = Nothing, anLong() As enuSignals = Nothing, anPatternsLong() As enuPatternDirection = Nothing
            Dim atShort() As tSymbol = Nothing, anShort() As enuSignals = Nothing, anPatternsShort() As enuPatternDirection = Nothing, bSecond As Boolean
            RemoteWatch().GetCurrentSignalsAndPatterns(atLong, anLong, anPatternsLong, atShort, anShort, anPatternsShort, bSecond)
            Assert.Equal(New Object() {"UPW", enuSignals.enuSignalsTradingLong, enuPatternDirection.enuNone}, New Object() {atLong.Single().sSymbol, anLong.Single(), anPatternsLong.Single()})
            Assert.Equal(New Object() {"DNW", enuSignals.enuSignalsTradingShort, enuPatternDirection.enuNone}, New Object() {atShort.Single().sSymbol, anShort.Single(), anPatternsShort.Single()})

            P.UI(Sub() Watch.FLList = "All Stocks")
            Assert.Equal({"All Stocks", "5"}, P.UI(Function() {Watch.FLList, VTUtility80.goProfileIni.LoadData("OmniScans", "ActiveList", "")}))
            P.UI(Sub() Watch.CloseProfile())
            Assert.True(P.UI(Function() Watch.ImportList("Held", "Dow")))
            Assert.False(P.UI(Function() Watch.ImportList("Held", "NoList")))
            Assert.True(P.UI(Function() Watch.OpenProfile("Held", True) AndAlso Watch.SymbolExists("DD")))
        Finally
            StopOmniData(oServer, sOldDataDirs)
            P.UI(Sub() CType(VTUtility80.modUtilityMain.goVote, VTVotingEngine80.CStrategyManager).DeleteStrategy("Held"))
        End Try
    End Sub

    ''' <summary>
    ''' A profile whose daily time frame the strategy sStrategy (MA crossover) analyses, with 300
    ''' daily bars of sSymbol (closes by fnClose) analysed.
    ''' </summary>
    Private Sub AnalyseSymbol(ByVal sStrategy As String, ByVal sSymbol As String, ByVal fnClose As Func(Of Integer, Single))
        Dim sProfile As String = P.ProfilePath(sStrategy)
        WriteDailyBars(sSymbol, 300, fnClose)
        P.UI(Sub()
                 NewStrategy(sStrategy)
                 P.Core.mnuFileNewClick(sProfile)
                 VTUtility80.modUtilityMain.goVote.EnableStrategy(sStrategy)
                 SaveDailyTimeframe()
                 P.Core.mnuFileOpenClick(sProfile)
                 Watch.AddSymbol(sSymbol, "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
                 VTUtility80.modUtilityMain.goOTProcessCallback.CmdRequestAddSymbolToAnalyze("", "", sSymbol, "US", "NYSE", enuSymbolType.Stock, enuSymbolCommand.enuSymbolAnalyze, enuSymbolTestPriority.enuPriorityBulk, enuProcessRequire.enuTestCommandAnalyze, enuNeuralNetworkPass.enuAnalyze)
             End Sub)
    End Sub

    ''' <summary>
    ''' The closes fall from bar 280, so the vote goes short, and jump on the last bar, where the vote
    ''' reverses to long: View > List shows the new long (pending, the next bar's order) and the
    ''' strategy's name, as for a plain entry.
    ''' </summary>
    <Fact>
    Public Sub ViewListShowsTheLongOfAReversalOnTheLastBar()
        AnalyseSymbol("Reversed", "REV", Function(i) If(i = 299, 150, If(i >= 280, 370 - i, 100)))
        P.UI(Sub() P.Core.mnuViewListClick())
        Try
            P.UI(Sub() P.Core.mnuPopupColumnsSignalClick())
            P.UI(Sub() P.Core.mnuPopupColumnsStrategyNameClick())
            Assert.Equal({"REV|" & CInt(enuSignals.enuSignalsPendingLong) & "|Reversed"}, ListRows(ListGrid()))
        Finally
            P.UI(Sub() P.Core.mnuViewListClick())
        End Try
    End Sub

    ''' <summary>
    ''' An analysis whose back test is out of date, then Edit > Strategies OK: nothing errs (the
    ''' date the analysis keeps for its back test, the earliest, has no week before it).
    ''' </summary>
    <Fact>
    Public Sub EditStrategiesOKAfterAnAnalysisLogsNoError()
        Dim nLogStart As Integer = LogText().Length
        AnalyseSymbol("Again", "AGN", Function(i) CSng(100 + 10 * Math.Sin(i / 8.0)))
        ' The profile's market date fixed two weeks back: the back test of the analysis is out of
        ' date, and the analysis again tests the strategies over it.
        P.UI(Sub()
                 VTUtility80.modUtilityMain.goProfile.FixedMarketDate = True
                 VTUtility80.modUtilityMain.goProfile.MarketDate = Today.AddDays(-14)
                 VTUtility80.modUtilityMain.goOTProcessCallback.CmdRequestAddSymbolToAnalyze("", "", "AGN", "US", "NYSE", enuSymbolType.Stock, enuSymbolCommand.enuSymbolAnalyze, enuSymbolTestPriority.enuPriorityBulk, enuProcessRequire.enuTestCommandAnalyze, enuNeuralNetworkPass.enuAnalyze)
             End Sub)
        Dim oList As Form = WithDialog(Sub() P.Field(Of ToolStripMenuItem)("mnuEditToDoList").PerformClick(), "frmToDoList", Function(f) f)
        P.UI(Sub() Member(Of Button)(oList, "cmdOK").PerformClick())
        Dim dEnd As Date = Now.AddSeconds(10)
        Do Until LogText().Substring(nLogStart).Contains("Strategies edited") OrElse Now > dEnd
            Threading.Thread.Sleep(100)
        Loop
        Assert.Empty(LogText().Substring(nLogStart).Split(CChar(vbLf)).Where(Function(s) s.Contains(" ERROR ") AndAlso Not s.Contains("WebException")))
    End Sub

    ''' <summary>
    ''' A symbol typed into the symbol box of a new profile is charted before the profile has its
    ''' time frames: the chart's drawing asks the symbol's analysis (kept while the chart shows it)
    ''' for its daily signal, which adds the daily record. Edit > Timeframes, then Edit > Strategies
    ''' OK analyse the charted symbol on that record: nothing errs and its vote stands in the
    ''' strategy's focus list.
    ''' </summary>
    <Fact>
    Public Sub EditStrategiesOKAnalysesASymbolChartedBeforeTheTimeFramesWithoutError()
        Dim nLogStart As Integer = LogText().Length
        P.UI(Sub() NewStrategy("Charted"))
        ChartImage(ChartSymbol("Charted", "CHW", 300, Function(i) CSng(100 + 10 * Math.Sin(i / 8.0))))
        AddDailyTimeframeForStrategies()
        Dim sStored As String = EnableStrategyForTheSymbolsInUse("Charted")
        CloseCharts()
        Assert.True(sStored = "CHW", LogText().Substring(nLogStart))
        Assert.Empty(LogText().Substring(nLogStart).Split(CChar(vbLf)).Where(Function(s) s.Contains(" ERROR ") AndAlso Not s.Contains("WebException")))
    End Sub

End Class
