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
            P.UI(Sub() Watch.GetListSymbols("Low PE", True, atSymbols, nSymbols))
            Assert.Equal({"AAA"}, atSymbols.Take(nSymbols).Select(Function(t) t.sSymbol).ToArray())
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

End Class
