Imports System.IO

' The engine's globals (goGlobals) and its forms are the program's, one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' Lab mode and game mode drive the paper client: a session is started, advanced bar by bar and ended.
Public Class LabGameTests

    Private Shared Function NewBrokerageDatabase() As dao.Database
        Dim sDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(sDir)
        Dim oDB As dao.Database = New dao.DBEngine().CreateDatabase(Path.Combine(sDir, "Brokerage.otd"), ";LANGID=0x0409;CP=1252;COUNTRY=0")
        UpdateDB(oDB, Nothing)
        Return oDB
    End Function

    ''' A paper client whose trade plans and fulcrums are empty, holding the given collections.
    Private Shared Function NewPaperClient(ByVal oTradePlans As CFake(Of ITradePlanManager), ByVal oFulcrums As CFake(Of IFulcrumManager)) As CFake(Of IBrokerClient)
        Dim oClient As New CFake(Of IBrokerClient)
        oFulcrums.Answers("Fulcrums") = New SortedList
        oTradePlans.Answers("get_FulcrumManager") = oFulcrums.Instance
        oClient.Answers("get_TradePlanManager") = oTradePlans.Instance
        oClient.Answers("get_Connected") = True
        oClient.Answers("get_AccountCollection") = New CAccountCollection
        oClient.Answers("get_OpenOrderCollection") = New COrderCollection
        oClient.Answers("get_OpenPositionCollection") = New CPositionCollection
        oClient.Answers("get_HistPositionCollection") = New CPositionHistCollection
        Return oClient
    End Function

    Private Shared Function NewPosition(ByVal sAccount As String, ByVal sSymbol As String, ByVal nType As enuSymbolType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dRealized As Double, ByVal dMargin As Double) As IPositionManager
        Dim oManager As IPositionManager = New CPositionManager
        Dim oPosition As IPosition = New CPosition
        oManager.AccountName = sAccount
        oManager.Symbol = sSymbol
        oManager.SymbolType = nType
        oPosition.Symbol = sSymbol
        oPosition.SymbolType = nType
        oPosition.CloseableQuantity = fQuantity
        oPosition.EntryPrice = dPrice
        oPosition.RealizedPL = dRealized
        oPosition.Margin = dMargin
        oManager.AddPosition(oPosition)
        Return oManager
    End Function

    ''' Lab mode: the lab account is made anew; each new lab date every symbol with an order or position is evaluated once, the same date again is skipped.
    <Fact>
    Public Sub LabSessionEvaluatesEachSymbolOncePerBar()
        Dim oTradePlans As New CFake(Of ITradePlanManager)
        Dim oFulcrums As New CFake(Of IFulcrumManager)
        Dim oClient As CFake(Of IBrokerClient) = NewPaperClient(oTradePlans, oFulcrums)
        Dim oOTUtility As New CFake(Of IOTUtility)
        Dim oOrder As IOrder = New COrder
        Dim colOrders As IOrderCollection = CType(oClient.Answers("get_OpenOrderCollection"), IOrderCollection)

        VTUtility80.modUtilityMain.goGlobals = New VTUtility80.CGlobals
        oOrder.OrderNumber = "1"
        oOrder.AccountName = CAccountDatabase.LabModeAccountName
        oOrder.UnderlyerSymbol = "MSFT"
        oOrder.UnderlyerSymbolType = enuSymbolType.enuSymbolTypeStock
        colOrders.AddOrder("1", oOrder)
        CType(oClient.Answers("get_OpenPositionCollection"), IPositionCollection).AddPosition(NewPosition(CAccountDatabase.LabModeAccountName, "MSFT", enuSymbolType.enuSymbolTypeStock, 100, 20, 0, 0))
        CType(oClient.Answers("get_OpenPositionCollection"), IPositionCollection).AddPosition(NewPosition(CAccountDatabase.LabModeAccountName, "IBM", enuSymbolType.enuSymbolTypeStock, 50, 90, 0, 0))

        Dim oAlerts As New CVTAlertManager(New CFake(Of IDataManager)().Instance, New CFake(Of IAnalyzeManager)().Instance, oOTUtility.Instance)
        Dim oLab As ILabControl = New CLabControl(New CFake(Of IDataManager)().Instance, Nothing, oClient.Instance, oOTUtility.Instance, Nothing, oAlerts, Nothing)

        oLab.StartLabSession(#1/2/2020#, 25000)
        Assert.Contains("DeleteAllAccounts()", oClient.Calls)
        Assert.Contains(oClient.Calls, Function(s) s.StartsWith("AddAccount(Lab Mode,Lab Mode,25000,"))
        Assert.Contains("ClearFulcrums()", oFulcrums.Calls)

        VTUtility80.modUtilityMain.goGlobals.LabMarketDate = #1/2/2020#
        oLab.AdvanceBar(enuPeriodicity.enuPeriodDaily, 1)
        oLab.AdvanceBar(enuPeriodicity.enuPeriodDaily, 1)
        ' Two symbols, in key order, once each to the client, its trade plans and its fulcrums.
        Assert.Equal(New String() {"IBM", "MSFT"}, oClient.Calls.Where(Function(s) s.StartsWith("NotifyVote(")).Select(Function(s) s.Split("("c, ","c)(1)).ToArray())
        Assert.Equal(2, oTradePlans.Calls.Where(Function(s) s.StartsWith("NotifyVote(")).Count())
        Assert.Equal(2, oFulcrums.Calls.Where(Function(s) s.StartsWith("NotifyVote(")).Count())
        Assert.Equal(2, oOTUtility.Calls.Where(Function(s) s.StartsWith("RefreshChart(")).Count())

        VTUtility80.modUtilityMain.goGlobals.LabMarketDate = #1/3/2020#
        oLab.AdvanceBar(enuPeriodicity.enuPeriodDaily, 1)
        Assert.Equal(4, oClient.Calls.Where(Function(s) s.StartsWith("NotifyVote(")).Count())

        oLab.EndLabSession()
        Assert.Contains("Disconnect()", oClient.Calls)
    End Sub

    ''' Game mode: the game account restarts with the capital and no commissions and its old trades go; deposits, open positions and closed trades give the values and results shown.
    <Fact>
    Public Sub GameSessionStartsPlaysAndShowsResults()
        Dim oDB As dao.Database = NewBrokerageDatabase()
        Dim oTradePlans As New CFake(Of ITradePlanManager)
        Dim oClient As CFake(Of IBrokerClient) = NewPaperClient(oTradePlans, New CFake(Of IFulcrumManager))
        Dim oOTUtility As New CFake(Of IOTUtility)
        Dim oSymbol As New CFake(Of INSSymbol)
        Dim oAccount As IAccount = New CAccount
        Dim colAccounts As IAccountCollection = New CAccountCollection
        Dim oRS As dao.Recordset
        Dim dCash, dLongs, dShorts, dMargin, dEquity As Double

        oClient.Answers("get_Name") = "Paper-GameMode"
        oAccount.AccountName = CAccountDatabase.GameModeAccountName
        oAccount.CurrentCash = 1
        oAccount.Commissions.CommissionStocks = 9.95
        Using oAccountDB As New CAccountDatabase("Paper-GameMode", oDB)
            oAccountDB.Update(oAccount)
        End Using
        oRS = oDB.OpenRecordset("Orders")
        For Each sAccount As String In {CAccountDatabase.GameModeAccountName, "Other"}
            oRS.AddNew()
            oRS.Fields("Broker").Value = "Paper-GameMode"
            oRS.Fields("AccountName").Value = sAccount
            oRS.Fields("OrderNumber").Value = sAccount
            oRS.Fields("History").Value = False
            oRS.Update()
        Next
        oRS.Close()

        Dim oGame As IGameControl = New CGameControl(Nothing, Nothing, oClient.Instance, oOTUtility.Instance, Nothing, oDB)
        oGame.StartGameSession(#1/2/2020#, 10000, 100, True)

        oRS = oDB.OpenRecordset("SELECT AccountName FROM Orders")
        Assert.Equal("Other", CStr(oRS.Fields("AccountName").Value))
        Assert.Equal(1, oRS.RecordCount)
        oRS.Close()
        Using oAccountDB As New CAccountDatabase("Paper-GameMode", oDB)
            oAccountDB.Load(colAccounts)
        End Using
        oAccount = colAccounts.Account(CAccountDatabase.GameModeAccountName)
        Assert.Equal(10000.0, oAccount.CurrentCash)
        Assert.Equal(0.0, oAccount.Commissions.CommissionStocks)
        Assert.Equal(1, oAccount.NumTransactions)
        Assert.Equal(IAccount.enuTransactionType.acCapital, oAccount.Transaction(0).nTransType)
        Assert.Contains("RemovePlansByAccount(Game Mode)", oTradePlans.Calls)
        Assert.Equal(New String() {"Disconnect()", "Connect(,,,,0,0,0,0,,,)"}, oClient.Calls.Where(Function(s) s.Contains("onnect(")).ToArray())

        ' The paper client holds the stored account once connected.
        oClient.Answers("get_AccountCollection") = colAccounts
        oGame.MakeDeposit(2000)
        With CType(oClient.Answers("get_OpenPositionCollection"), IPositionCollection)
            .AddPosition(NewPosition(CAccountDatabase.GameModeAccountName, "IBM", enuSymbolType.enuSymbolTypeStock, 100, 20, 50, 0))
            .AddPosition(NewPosition(CAccountDatabase.GameModeAccountName, "ES", enuSymbolType.enFutures, -2, 3000, 30, 1500))
        End With
        oGame.GetAccountValues(dCash, dLongs, dShorts, dMargin, dEquity)
        Assert.Equal(New Double() {12000, 2050, 30, 1500, 10000}, New Double() {dCash, dLongs, dShorts, dMargin, dEquity})

        ' Three of four closed trades won (breaking even counts); the deposit is no gain.
        With CType(oClient.Answers("get_HistPositionCollection"), IPositionHistCollection)
            For Each dRealized As Double In {120, 0, -40, 75}
                .AddPosition(NewPosition(CAccountDatabase.GameModeAccountName, "IBM", enuSymbolType.enuSymbolTypeStock, CSng(dRealized), 20, dRealized, 0))
            Next
        End With
        oSymbol.Answers("get_Symbol") = "IBM"
        oOTUtility.Handlers("GetSymbolInfo") = Function(aoArgs)
                                                   aoArgs(2) = oSymbol.Instance
                                                   Return True
                                               End Function
        oGame.ShowEndResults("IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
        Assert.Contains(oClient.Calls, Function(s) s.StartsWith("CloseEntirePosition(Game Mode,IBM,"))
        Dim oResults As Form = Application.OpenForms.OfType(Of VTBrokerageUI80.frmGameEnd)().Single()
        Dim asShown As String() = oResults.Controls.OfType(Of Label)().Select(Function(o) o.Text).ToArray()
        Assert.Equal({"IBM", (10000).ToString("N2"), (12000).ToString("N2"), (0).ToString("N2"), "75%"}, asShown.Where(Function(s, i) i Mod 2 = 1).ToArray())

        oGame.Dispose()
        Assert.Empty(Application.OpenForms.OfType(Of VTBrokerageUI80.frmGameEnd)())
        oDB.Close()
    End Sub

End Class
