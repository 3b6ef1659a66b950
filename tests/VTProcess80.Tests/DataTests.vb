Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A symbol's data (CRTData) from the data server: loaded from its files, moved by the real-time
''' feed's trades and saved back; the data packs the charts share (CDPMgr).
''' </summary>
Public Class DataTests

    ' The last bar of tests whose trades run up to ten minutes after it, and the game's market date
    ' that they take for now, so that they hold at any hour.
    Private Shared ReadOnly LAST_BAR As New Date(2026, 1, 14, 12, 0, 0)

    Public Sub New()
        ProcessEnv.Start()
    End Sub

    Private Shared Function Data(ByVal sSymbol As String) As CRTData
        Return goDataServer.GetReference(sSymbol, "US", ProcessEnv.EXCHANGE, enuSymbolType.Stock)
    End Function

    <Fact>
    Public Sub DailyAndIntradayBarsLoadFromTheSymbolsFiles()
        ProcessEnv.WriteBars("IBM", enuPeriodicity.Daily, 1, 20)
        ProcessEnv.WriteBars("IBM", enuPeriodicity.Minute, 5, 30)
        Dim oData As CRTData = Data("IBM")
        Try
            oData.AddPCToLoad(CProfile.GetPeriod(enuPeriodicity.Daily, 1))
            oData.AddPCToLoad(CProfile.GetPeriod(enuPeriodicity.Minute, 5))
            oData.LoadData("", 0)

            Dim oDaily As VTVotingEngine80.CDP = oData.DPObject(enuPeriodicity.Daily, 1)
            Assert.Equal(20, oDaily.NumRec)
            Assert.Equal(119.0!, oDaily.Close(19))
            Assert.Equal(118.0!, oDaily.Low(19))
            Dim oMinutes As VTVotingEngine80.CDP = oData.DPObject(enuPeriodicity.Minute, 5)
            Assert.Equal(30, oMinutes.NumRec)
            Assert.Equal(5.0, (oMinutes.Date(29) - oMinutes.Date(28)).TotalMinutes)
            Assert.True(oData.DataLoadDonePC(enuPeriodicity.Daily, 1))
        Finally
            goDataServer.FreeReference(oData, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub SymbolWithoutFilesHasNoBarsAndWaitsForTheFeed()
        Dim oData As CRTData = Data("NOFILE")
        Try
            oData.AddPCToLoad(CProfile.GetPeriod(enuPeriodicity.Daily, 1))
            oData.LoadData("", 0)

            Assert.Equal(0, oData.DPObject(enuPeriodicity.Daily, 1).NumRec)
            Assert.True(oData.InitialDataLoaded)
            Assert.False(oData.DataLoadDonePC(enuPeriodicity.Daily, 1))
        Finally
            goDataServer.FreeReference(oData, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Trades from the feed (its stand-in servers, which DALRIZA.INI in the shared data folder
    ''' names) reach the symbol's data through the real-time manager and the data server, as Tools >
    ''' Connect joins them: the last daily bar moves, and the data saved holds it.
    ''' </summary>
    <Fact>
    Public Sub FeedTradesMoveTheLastBarAndAreSavedBack()
        ProcessEnv.WriteBars("AAPL", enuPeriodicity.Daily, 1, 5)
        Dim sDir As String = Path.Combine(ProcessEnv.Dir, "Feed")
        Dim sOldDataDirs As String = Environment.GetEnvironmentVariable("XDG_DATA_DIRS")
        Directory.CreateDirectory(sDir)
        Dim dStart As Date = Now
        ' Yesterday's close (the feed's history), then two trades after the start.
        File.WriteAllText(Path.Combine(sDir, "quotes.csv"), String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd} 10:00:00,AAPL,T,103,100{3}{1:yyyy-MM-dd HH:mm:ss},AAPL,T,104.5,10{3}{2:yyyy-MM-dd HH:mm:ss},AAPL,T,106,20{3}", dStart.AddDays(-1), dStart.AddSeconds(1), dStart.AddSeconds(2), vbLf))
        Dim tFeed As Type = GetType(VTNaneXX80.RTNanexx)
        Dim oData As CRTData = Nothing
        Dim oManager As VTRTManager80.RTManager = Nothing
        Using oServer As New NanexxServers.FeedServer(Path.Combine(sDir, "quotes.csv"), dStart, 25), oUI As New UIThread
            oServer.Start(0)
            Environment.SetEnvironmentVariable("XDG_DATA_DIRS", sDir)
            File.WriteAllText(Path.Combine(sDir, "DALRIZA.INI"), String.Format("[DalrizaRT]{0}SS1=127.0.0.1:{1}{0}HS1=127.0.0.1:{1}{0}", vbCrLf, oServer.Port))
            Try
                oUI.Run(Sub()
                            oManager = New VTRTManager80.RTManager
                            oManager.CreateObject("", tFeed.FullName)
                            oManager.EventsSubscribe(goDataServer)
                            goDataServer.RTManager = oManager
                            oManager.Initialize("", "trader", "secret", 5)
                            oData = Data("AAPL")
                            oData.AddPCToLoad(CProfile.GetPeriod(enuPeriodicity.Daily, 1))
                            oData.LoadData("", 0)
                            goOTProcessCallback.CmdRequestAddDataItem(enuCommandId.AddRTData, oData, enuPeriodicity.Daily, 1, Date.MinValue, Date.MinValue, 0, enuSymbolTestPriority.enuPriorityBulk, 0, False, False)
                        End Sub)
                Dim oDaily As VTVotingEngine80.CDP = oData.DPObject(enuPeriodicity.Daily, 1)
                Dim dEnd As Date = Now.AddSeconds(15)
                Do Until oDaily.Close(4) = 106.0!
                    If Now > dEnd Then Throw New TimeoutException("The feed's trades did not come; the last bar closes at " & oDaily.Close(4) & ", handle " & oData.Handle & ", connected " & goDataServer.RTConnected(enuService.enuServiceAll) & ", last " & oData.GetRTFieldDouble(enuField.enuFieldLast))
                    Threading.Thread.Sleep(20)
                Loop
                Assert.Equal(5, oDaily.NumRec)
                Assert.Equal(106.0!, oDaily.High(4))
                Assert.Equal(103.5!, oDaily.Open(4))
                Assert.Equal(106.0, oData.GetRTFieldDouble(enuField.enuFieldLast))

                oData.SaveData()
                Dim adDate() As Date = Nothing, afO(), afH(), afL(), afC(), afV(), afOI() As Single, dSaved As Date
                Assert.Equal(5, goGlobals.goLoadSave.LoadData("AAPL", "US", ProcessEnv.EXCHANGE, enuSymbolType.Stock, "", enuProfileMode.enuRT, 0, Now.AddDays(1), enuPeriodicity.Daily, 1, adDate, afO, afH, afL, afC, afV, afOI, dSaved))
                Assert.Equal(106.0!, afC(4))
            Finally
                oUI.Run(Sub()
                            goDataServer.RTManager = Nothing
                            If oManager IsNot Nothing Then oManager.DestroyObject()
                        End Sub)
                If oData IsNot Nothing Then goDataServer.FreeReference(oData, Nothing)
                Environment.SetEnvironmentVariable("XDG_DATA_DIRS", sOldDataDirs)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' A quote of the day's volume alone, with no open, high, low and close yet, changes no bar, so
    ''' the net change is taken from the daily bars that the trade before it moved.
    ''' </summary>
    <Fact>
    Public Sub AQuoteThatChangesNoBarTakesTheNetChangeFromTheDailyBars()
        ProcessEnv.WriteBars("CSCO", enuPeriodicity.Minute, 5, 10, LAST_BAR)
        ProcessEnv.WriteBars("CSCO", enuPeriodicity.Daily, 1, 5, LAST_BAR)
        Dim oData As CRTData = Data("CSCO")
        Dim nMode As enuMode = goGlobals.Mode
        goGlobals.GameMarketDate = LAST_BAR
        goGlobals.Mode = enuMode.ModeGame
        Try
            oData.AddPCToLoad(CProfile.GetPeriod(enuPeriodicity.Minute, 5))
            oData.AddPCToLoad(CProfile.GetPeriod(enuPeriodicity.Daily, 1))
            oData.LoadData("", 0)
            oData.OnFieldChange(3, {enuField.otdfldLast, enuField.otdfldTradeTime, enuField.otdfldTradeSize}, New Object() {104.5, LAST_BAR, 10.0}, False)
            oData.OnFieldChange(1, {enuField.otdfldVolume}, New Object() {5000.0}, False)
            Assert.Equal(104.5!, oData.DPObject(enuPeriodicity.Daily, 1).Close(4))
            Assert.Equal(1.5, oData.GetRTFieldDouble(enuField.enuFieldNet))
        Finally
            goGlobals.Mode = nMode
            goDataServer.FreeReference(oData, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub ChartsShareTheDataPackOfASymbolAndPeriod()
        ProcessEnv.WriteBars("MSFT", enuPeriodicity.Daily, 1, 10)
        Dim oMgr As IOTDPMgr = New CDPMgr
        Dim tDPSymbol As tSymbol
        tDPSymbol.sExchange = ProcessEnv.EXCHANGE

        Dim oChart1 As IOTDP = oMgr.GetDPExEx("MSFT", "US", ProcessEnv.EXCHANGE, enuSymbolType.Stock, tDPSymbol, enuPeriodicity.Daily, 1, False, True)
        Dim oChart2 As IOTDP = oMgr.GetDPExEx("MSFT", "US", ProcessEnv.EXCHANGE, enuSymbolType.Stock, tDPSymbol, enuPeriodicity.Daily, 1, False, True)
        Assert.Same(oChart1, oChart2)
        Assert.Equal(10, oChart1.NumRec)

        ' Without a kept reference the caller gets its own copy.
        Dim oCopy As IOTDP = oMgr.GetDPEx("MSFT", "US", ProcessEnv.EXCHANGE, enuSymbolType.Stock, tDPSymbol, enuPeriodicity.Daily, 1, False)
        Assert.NotSame(oChart1, oCopy)
        Assert.Equal(oChart1.NumRec, oCopy.NumRec)
        Assert.Equal(109.0!, CType(oCopy, CNSDPBase).Close(9))

        Dim oData As IOTRTData = Nothing
        oMgr.GetDataReference("MSFT", "US", ProcessEnv.EXCHANGE, enuSymbolType.Stock, tDPSymbol, enuPeriodicity.Daily, 1, False, oData)
        Assert.Same(oChart1, oData.DP(enuPeriodicity.Daily, 1))
    End Sub

    ''' <summary>
    ''' With notices of a bar about to complete turned on, the daily bar's notice on a trade that
    ''' starts a 5-minute bar is the daily bar's alone: the 5-minute bar's own notice still comes
    ''' when a trade falls within SecondsPriorBarCompletion of its end.
    ''' </summary>
    <Fact>
    Public Sub EachTimeFrameGetsItsOwnNoticeOfABarAboutToComplete()
        ProcessEnv.WriteBars("INTC", enuPeriodicity.Daily, 1, 5, LAST_BAR)
        ProcessEnv.WriteBars("INTC", enuPeriodicity.Minute, 5, 10, LAST_BAR)
        Dim oNotices As New BarNotices
        Dim oData As CRTData = goDataServer.GetReference("INTC", "US", ProcessEnv.EXCHANGE, enuSymbolType.Stock, oNotices)
        goProfile.AnalyzePriorBarCompletion = True
        Dim nMode As enuMode = goGlobals.Mode
        goGlobals.GameMarketDate = LAST_BAR
        goGlobals.Mode = enuMode.ModeGame
        Try
            oData.AddPCToLoad(CProfile.GetPeriod(enuPeriodicity.Daily, 1))
            oData.AddPCToLoad(CProfile.GetPeriod(enuPeriodicity.Minute, 5))
            oData.LoadData("", 0)
            Dim dBar As Date = oData.DPObject(enuPeriodicity.Minute, 5).Date(9)
            For Each dTrade As Date In {dBar.AddSeconds(1), dBar.AddMinutes(5), dBar.AddMinutes(10).AddSeconds(-5)}
                oData.OnFieldChange(3, {enuField.otdfldLast, enuField.otdfldTradeTime, enuField.otdfldTradeSize}, New Object() {104.5, dTrade, 10.0}, False)
            Next
            Assert.Equal({enuPeriodicity.Daily, enuPeriodicity.Minute, enuPeriodicity.Minute}, oNotices.Periods.ToArray())
        Finally
            goGlobals.Mode = nMode
            goProfile.AnalyzePriorBarCompletion = False
            goDataServer.FreeReference(oData, oNotices)
        End Try
    End Sub

    ''' <summary>
    ''' A reference taken through GetDataReference is released once, by FreeDataReference, as the
    ''' brokerage's data manager does; the chart that holds the same symbol keeps its bars.
    ''' </summary>
    <Fact>
    Public Sub DataTakenAndFreedThroughTheManagerLeavesTheChartsBars()
        ProcessEnv.WriteBars("ORCL", enuPeriodicity.Daily, 1, 10)
        Dim oMgr As IOTDPMgr = New CDPMgr
        Dim tDPSymbol As tSymbol
        tDPSymbol.sExchange = ProcessEnv.EXCHANGE
        Dim oChart As IOTDP = oMgr.GetDPExEx("ORCL", "US", ProcessEnv.EXCHANGE, enuSymbolType.Stock, tDPSymbol, enuPeriodicity.Daily, 1, False, True)
        Dim oData As IOTRTData = Nothing
        Try
            oMgr.GetDataReference("ORCL", "US", ProcessEnv.EXCHANGE, enuSymbolType.Stock, tDPSymbol, enuPeriodicity.Daily, 1, False, oData)
            oMgr.FreeDataReference(oData)
            Assert.Equal(10, oChart.NumRec)
        Finally
            goDataServer.FreeReference(oData, Nothing)
        End Try
    End Sub

End Class

''' <summary>
''' A window thread of its own, as the program's: the real-time manager is made and called there and
''' its events come there.
''' </summary>
Friend NotInheritable Class UIThread
    Implements IDisposable

    Private ReadOnly moThread As Threading.Thread
    Private moControl As Control

    Public Sub New()
        Dim oReady As New Threading.ManualResetEvent(False)
        moThread = New Threading.Thread(Sub()
                                            moControl = New Control
                                            moControl.CreateControl()
                                            oReady.Set()
                                            Application.Run()
                                        End Sub)
        moThread.SetApartmentState(Threading.ApartmentState.STA)
        moThread.IsBackground = True
        moThread.Start()
        oReady.WaitOne()
    End Sub

    Public Sub Run(ByVal delWork As Action)
        moControl.Invoke(delWork)
    End Sub

    ''' <summary>
    ''' Mono's message loop does not end on ExitThread without a form: the thread is a background one.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        moControl.Invoke(New MethodInvoker(AddressOf Application.ExitThread))
    End Sub
End Class

''' <summary>
''' The time frames of the bar notices a symbol's data sends, in their order.
''' </summary>
Friend NotInheritable Class BarNotices
    Implements IOTDataNotify

    Public ReadOnly Periods As New List(Of enuPeriodicity)

    Public ReadOnly Property Name() As String Implements IOTDataNotify.Name
        Get
            Return "BarNotices"
        End Get
    End Property

    Public ReadOnly Property IsChart() As Boolean Implements IOTDataNotify.IsChart
        Get
            Return False
        End Get
    End Property

    Public Sub NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer) Implements IOTDataNotify.NotifyBars
        Periods.Add(nPeriodicity)
    End Sub

    Public Sub NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean) Implements IOTDataNotify.NotifyTick
    End Sub

    Public Sub NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTDataNotify.NotifyChange
    End Sub
End Class
