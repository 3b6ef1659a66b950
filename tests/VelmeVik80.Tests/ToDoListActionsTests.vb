Imports System.IO
Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' Edit > Strategies of an end-of-day profile: its To-Do list's Actions run the program's data
''' download, analysis and portfolio update; a profile is real-time only with the real-time
''' licence, which the stand-in refuses. Part of the program's tests, so that they run before the
''' Exit test.
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>
    ''' The To-Do list (Edit > Strategies, or shown again after a task: oOpen) on its Actions: the
    ''' dates shown of the tasks given, then the task sTask started with its Now button (none for "").
    ''' </summary>
    Private Function ToDoActions(ByVal oOpen As Action, ByVal asTasks() As String, ByVal sTask As String) As String()
        Return WithDialog(oOpen, "frmToDoList",
                          Function(oList)
                              Member(Of TabControl)(oList, "tabMain").SelectedTab = Member(Of TabPage)(oList, "tabEODActions")
                              Dim colDates As Dictionary(Of String, Label) = Member(Of Dictionary(Of String, Label))(Member(Of Object)(oList, "ctlEODActions"), "mcolDates")
                              Dim asDates() As String = asTasks.Select(Function(s) colDates(s).Text).ToArray()
                              CType(If(sTask = "", Member(Of Button)(oList, "cmdOK"), oList.Controls.Find("cmd" & sTask, True).Single()), Button).PerformClick()
                              Return asDates
                          End Function)
    End Function

    ''' <summary>
    ''' A daily profile of EDA and EDB with the MA Crossover strategy "Actions" enabled. Its Actions:
    ''' Download data takes both symbols' days from the data service into OmniData, as File >
    ''' Import Data does, and the list comes back with the date; a paper buy of 100 EDA then fills
    ''' at its last close, 109. A day more downloaded (EDA 110), Analyze gives the signals: EDA's
    ''' close (100 for 50 days, then 101 to 110) crosses over its 20-day average (100.05) on day 51,
    ''' a long still open (16384), EDB's (then 99 to 90) under it, a short (32768), as View > List
    ''' shows them. Update portfolio values the position at the last close, 110. The profile opened
    ''' again shows the dates.
    ''' </summary>
    <Fact>
    Public Sub EditStrategiesOfADailyProfileDownloadsAnalysesAndUpdatesThePortfolio()
        Dim sOldDataDirs As String = Environment.GetEnvironmentVariable("XDG_DATA_DIRS")
        Dim sDir As String = Path.Combine(P.AppDir, "Actions")
        Dim sProfile As String = P.ProfilePath("Actions")
        Dim oServer As OmniDataServer.Server = StartOmniData(sDir)
        Dim oPaper As IBrokerClient = Broker("Paper")
        Dim fnDay As Action(Of Integer) = Sub(i) File.WriteAllText(Path.Combine(sDir, "Server", "US", "Stocks", P.UI(Function() VTUtility80.goTradePeriodMgr.GetReference("EDA", "US", "NYSE", enuPeriodicity.Daily, 1).DateBarsAfter(Now, i - 59)).ToString("\QyyyyMMdd") & ".txt"),
                                                           String.Format("EDA,NYSE,{0},{0},{0},{0},1000{2}EDB,NYSE,{1},{1},{1},{1},1000{2}", 100 + Math.Max(0, i - 49), 100 - Math.Max(0, i - 49), vbCrLf))
        Dim fnEditStrategies As Action = Sub() P.Field(Of ToolStripMenuItem)("mnuEditToDoList").PerformClick()
        Dim asTasks() As String = {"Download", "Analyze", "Portfolio"}
        Dim sNever As String = VCheck.modLocalize.TL("never")
        Try
            Dim oDB As DAO.Database = VCheck.modGlobals.goDBEngine.OpenDatabase(Path.Combine(sDir, "OmniData", "US", "Stocks.osd"))
            For Each sSymbol As String In {"EDA", "EDB"}
                oDB.Execute("INSERT INTO [Symbols] ([Symbol],[Name],[Country],[Exchange],[Type],[Status]) VALUES ('" & sSymbol & "', '" & sSymbol & "', 'US', 'NYSE', 1, 'A')")
            Next
            oDB.Close()
            For i As Integer = 0 To 58
                fnDay(i)
            Next
            P.UI(Sub()
                     NewStrategy("Actions")
                     P.Core.mnuFileNewClick(sProfile)
                     For Each sSymbol As String In {"EDA", "EDB"}
                         Watch.AddSymbol(sSymbol, "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
                     Next
                     SaveDailyTimeframe()
                     VTUtility80.goVote.EnableStrategy("Actions")
                     P.Core.mnuFileOpenClick(sProfile)
                     oPaper.AddAccount("Actions", "Actions", 100000, Nothing, 1, False, "")
                 End Sub)
            Assert.Equal({sNever, sNever, sNever}, ToDoActions(fnEditStrategies, asTasks, "Download"))
            Dim asDownloaded() As String = ToDoActions(Sub()
                                                       End Sub, asTasks, "")
            Assert.NotEqual(sNever, asDownloaded(0))
            Assert.Equal({sNever, sNever}, asDownloaded.Skip(1))
            Dim tOrder As New IBrokerClient.TypePlaceOrderDetails With {.sAccountName = "Actions", .sSymbol = "EDA", .nSymbolType = enuSymbolType.enuSymbolTypeStock, .nPeriodicity = enuPeriodicity.enuPeriodDaily, .nCompression = 1, .nOrderAction = IOrder.enuOrderAction.enuBuy, .nOrderType = IOrder.enuOrderType.enuMarket, .nOrderTIF = IOrder.enuTimeInForce.enuGTC, .fQuantity = 100}
            Dim sError As String = ""
            Assert.True(P.UI(Function() oPaper.PlaceOrder(tOrder, sError)), sError)
            Dim oPosition As IPosition = WaitFor(Function() oPaper.OpenPositionCollection.SubPositionsByAccount("Actions").FirstOrDefault())
            Assert.Equal(109.0, oPosition.EntryPrice)

            fnDay(59)
            ToDoActions(fnEditStrategies, asTasks, "Download")
            ToDoActions(Sub()
                        End Sub, asTasks, "Analyze")
            Assert.NotEqual(sNever, ToDoActions(Sub()
                                                End Sub, asTasks, "Portfolio")(1))
            Assert.Equal({110.0, 100.0}, WaitFor(Function() If(oPosition.LastPrice = 110, {oPosition.LastPrice, oPosition.CurrentPL}, Nothing)))
            Dim adBars() As Date = Nothing, af() As Single = Nothing, dUpdated As Date
            Assert.Equal(60, P.UI(Function() VTUtility80.goOTProcessCallback.GetLoadSave("OmniData", "").LoadData("EDA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, "", enuProfileMode.enuEOD, 0, Now, enuPeriodicity.Daily, 1, adBars, af, af, af, af, af, af, dUpdated)))

            P.UI(Sub()
                     P.Core.mnuViewListClick()
                     P.Core.mnuPopupColumnsSignalClick()
                     P.Core.mnuPopupColumnsStrategyNameClick()
                 End Sub)
            Dim asRows() As String = ListRows(ListGrid())
            P.UI(Sub() P.Core.mnuViewListClick())
            Assert.Equal({"EDA|16384|Actions", "EDB|32768|Actions"}, asRows.OrderBy(Function(s) s))

            P.UI(Sub() P.Core.mnuFileOpenClick(sProfile))
            Assert.DoesNotContain(sNever, ToDoActions(fnEditStrategies, asTasks, ""))
        Finally
            P.UI(Sub()
                     oPaper.CloseAllPositionsInAccount("Actions", "")
                     oPaper.DeleteAccount("Actions", "")
                     CType(VTUtility80.goVote, VTVotingEngine80.CStrategyManager).DeleteStrategy("Actions")
                 End Sub)
            StopOmniData(oServer, sOldDataDirs)
        End Try
    End Sub

    ''' <summary>
    ''' A profile that analyses one-minute bars opens end-of-day while the real-time licence is
    ''' refused: its list has the Actions. Past the check (the profile real-time, as the licence
    ''' would make it) Edit > Strategies shows the real-time list, without them.
    ''' </summary>
    <Fact>
    Public Sub IntradayProfileIsEndOfDayWithoutTheRealTimeLicence()
        Dim sProfile As String = P.ProfilePath("Intraday")
        P.UI(Sub()
                 P.Core.mnuFileNewClick(sProfile)
                 For Each sItem As String In {"NumTimeframes=1", "Periodicity_0=" & CInt(enuPeriodicity.OneMinute), "Compression_0=1", "Voting_0=True"}
                     VTUtility80.goProfileIni.SaveData("Timeframes", sItem.Split("="c)(0), sItem.Split("="c)(1))
                 Next
                 P.Core.mnuFileOpenClick(sProfile)
             End Sub)
        Dim fnActions As Func(Of Boolean) = Function() WithDialog(Sub() P.Field(Of ToolStripMenuItem)("mnuEditToDoList").PerformClick(), "frmToDoList",
                                                                    Function(oList)
                                                                        Member(Of Button)(oList, "cmdOK").PerformClick()
                                                                        Return Member(Of TabControl)(oList, "tabMain").TabPages.Contains(Member(Of TabPage)(oList, "tabEODActions"))
                                                                    End Function)
        Assert.Equal(enuProfileMode.enuEOD, P.UI(Function() VTUtility80.goProfile.ProfileMode))
        Assert.Contains("[Info] Profile Intraday analyses an intraday time frame; without the real-time licence it is end-of-day", LogText())
        Assert.True(fnActions())
        P.UI(Sub() VTUtility80.goProfile.ProfileMode = enuProfileMode.enuRT)
        Assert.False(fnActions())
    End Sub

End Class
