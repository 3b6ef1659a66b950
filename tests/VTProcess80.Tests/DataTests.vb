Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A symbol's data (CRTData) from the data server: loaded from its files, moved by the real-time
''' feed's trades and saved back; the data packs the charts share (CDPMgr).
''' </summary>
Public Class DataTests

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

    <Fact>
    Public Sub RealTimeTradeMovesTheLastBarAndIsSavedBack()
        ProcessEnv.WriteBars("AAPL", enuPeriodicity.Daily, 1, 5)
        Dim oData As CRTData = Data("AAPL")
        Try
            oData.AddPCToLoad(CProfile.GetPeriod(enuPeriodicity.Daily, 1))
            oData.LoadData("", 0)

            ' A trade as the real-time manager passes it on through the data server.
            Dim anFields() As enuField = {enuField.enuFieldLast, enuField.enuFieldTradeSize, enuField.enuFieldTradeTime}
            Dim aoValues() As Object = {150.0, 10.0, Now}
            oData.OnFieldChange(3, anFields, aoValues, False)

            Dim oDaily As VTVotingEngine80.CDP = oData.DPObject(enuPeriodicity.Daily, 1)
            Assert.Equal(5, oDaily.NumRec)
            Assert.Equal(150.0!, oDaily.Close(4))
            Assert.Equal(150.0!, oDaily.High(4))
            Assert.Equal(150.0, oData.GetRTFieldDouble(enuField.enuFieldLast))

            oData.SaveData()
            Dim adDate() As Date = Nothing, afO(), afH(), afL(), afC(), afV(), afOI() As Single, dSaved As Date
            Assert.Equal(5, goGlobals.goLoadSave.LoadData("AAPL", "US", ProcessEnv.EXCHANGE, enuSymbolType.Stock, "", enuProfileMode.enuRT, 0, Now.AddDays(1), enuPeriodicity.Daily, 1, adDate, afO, afH, afL, afC, afV, afOI, dSaved))
            Assert.Equal(150.0!, afC(4))
        Finally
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

End Class
