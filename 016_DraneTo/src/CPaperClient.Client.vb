''' <summary>
''' The paper broker: accounts, orders and positions the program keeps itself, in the brokerage
''' database under the client's name (Paper, Simulation, SimulationMode or Paper-GameMode). An
''' order is accepted at once and filled against the prices the program has: the last bar of the
''' symbol's data when it is placed, each newer bar when the portfolio is processed (a vote on the
''' symbol), and each trade tick the data manager passes on. A fill moves the position, the
''' account's cash and, at the last price, its equity and buying power.
''' </summary>
Partial Public Class CPaperClient

    ' SetOrder's result when the order is valid but its symbol has no data yet: it stays open and
    ' is filled once prices come.
    Private Const ERR_NONE As Integer = 0
    ''' <summary>
    ''' ProcessOrder compares against ERR_NONE; any other value makes it return without trying a
    ''' fill, so the order stays open.
    ''' </summary>
    Private Const ERR_NO_DATA As Integer = 1

    ''' <summary>
    ''' When the constructor gets an empty name, this becomes the client's name and, through Broker,
    ''' its broker name. The account, order and position tables are keyed by that name.
    ''' </summary>
    Private Const PAPER_BROKER As String = "Paper"
    ''' <summary>
    ''' Returned by the Country property, whatever the country of the symbols the client trades.
    ''' </summary>
    Private Const PAPER_COUNTRY As String = "US"

    Private moAnalyzeManager As VTBase80.IAnalyzeManager
    Private moSWLiveTradeServer As VTBrokerageUtility80.CSWLiveTradeServerAPI
    ''' <summary>
    ''' Holds the client's own tables. ImportPortfolio copies records into it from another database
    ''' file.
    ''' </summary>
    Private moBrokerageDB As dao.Database
    Private moThreadSynch As VTUtility80.frmThreadSynch
    ''' <summary>
    ''' These store the client's accounts and positions under msName. Changes below are written
    ''' through them as they happen, so the database follows the in-memory collections.
    ''' </summary>
    Private moAccountData As VTBrokerageUtility80.CAccountDatabase
    Private moPositionData As VTBrokerageUtility80.CPositionDatabase
    ''' <summary>
    ''' Exposed through the confirmation properties. AddOpenConfirmation is what adds to the open
    ''' one here.
    ''' </summary>
    Private mcolOpenConfirmations As VTBase80.IOrderCollection
    Private mcolHistConfirmations As VTBase80.IOrderCollection
    ''' <summary>
    ''' Notifications handed in through AddOpenNotification. ClearOpenNotifications drops them by
    ''' account and instrument, and ShowNotifications puts their count in its title.
    ''' </summary>
    Private mcolOpenNotifications As New List(Of VTBase80.IOrderNotification)
    ''' <summary>
    ''' Built in Connect from COrderUtils' base support plus each account's figures. OrderSupport
    ''' builds it lazily while it is still Nothing, and UpdateAccount replaces an account's entry
    ''' after each valuation.
    ''' </summary>
    Private moOrderSupport As VTBase80.IOrderSupport

    ''' <summary>
    ''' Never empty after the constructor. It serves as both Name and Broker.
    ''' </summary>
    Private msName As String
    ''' <summary>
    ''' Read by SupportedMode and by the constructor's game account check.
    ''' </summary>
    Private mnMode As VTBase80.enuMode
    Private mbSimulation As Boolean
    ''' <summary>
    ''' Set only at the end of a successful Connect. PlaceOrder refuses orders, and NotifyTrades and
    ''' NotifyVote do nothing, while it is False.
    ''' </summary>
    Private mbConnected As Boolean
    ''' <summary>
    ''' The highest numeric order number found in the loaded orders. NextOrderNumber increments it,
    ''' so new numbers continue after the stored ones.
    ''' </summary>
    Private mnLastOrderNumber As Integer
    ''' <summary>
    ''' Handle of the analyze subscription taken in Connect; Disconnect uses it to unsubscribe.
    ''' </summary>
    Private msAnalyzeHandle As String
    ''' <summary>
    ''' Four slots. ManagerWindow fills 0, 1 and 2 with the broker window's account, order and
    ''' position event handles, and CloseManagers hands those back.
    ''' </summary>
    Private masManagerHandles(3) As String

    ''' <summary>
    ''' Connection settings given to Connect. A paper client does not log on with them; it only
    ''' reports them back through the matching properties.
    ''' </summary>
    Private msUserID As String = ""
    Private msPassword As String = ""
    Private msHost As String = ""
    Private mnPort As Integer
    Private mnClientID As Integer
    Private mnTimeout As Integer
    ''' <summary>
    ''' Passed to the order support and reported by MaxLeverage.
    ''' </summary>
    Private mfMaxLeverage As Single
    Private msForexSpotCode As String = ""
    Private msForexContributor As String = ""

    ''' <summary>
    ''' sName is the client's name in the broker list ("" for Paper); nMode the program mode it
    ''' trades in (normal, lab or game); bSimulation marks the client that also trades in the
    ''' program's simulation mode. The game client always has its Game Mode account.
    ''' </summary>
    Public Sub New(ByVal oDataManager As VTBase80.IDataManager, ByVal oAnalyzeManager As VTBase80.IAnalyzeManager, ByVal oOTUtility As VTBase80.IOTUtility, ByVal oSWLiveTradeServer As VTBrokerageUtility80.CSWLiveTradeServerAPI, ByVal oNotifyManager As VTBrokerageUtility80.CNotificationManager, ByVal oBrokerageDB As dao.Database, ByVal oThreadSynch As VTUtility80.frmThreadSynch, ByVal sName As String, ByVal nMode As VTBase80.enuMode, ByVal bSimulation As Boolean)
        ' Used only in game mode, to inspect the stored accounts before the client connects.
        Dim colAccounts As VTBase80.IAccountCollection
        Dim sError As String = ""

        ' The dependencies must be set before the database objects and the game account step
        ' below. That step calls AddAccount, which notifies through moNotifyManager and stores
        ' through moAccountData.
        moDataManager = oDataManager
        moAnalyzeManager = oAnalyzeManager
        moOTUtility = oOTUtility
        moSWLiveTradeServer = oSWLiveTradeServer
        moNotifyManager = oNotifyManager
        moBrokerageDB = oBrokerageDB
        moThreadSynch = oThreadSynch
        ' Example: an empty sName gives "Paper", and that name then keys the database tables and
        ' the broker events.
        msName = If(String.IsNullOrEmpty(sName), PAPER_BROKER, sName)
        mnMode = nMode
        mbSimulation = bSimulation

        ' Gives every collection an empty instance, so AddAccount and the properties do not meet
        ' Nothing before Connect loads the portfolio.
        ClearCollections()
        moOrderData = New VTBrokerageUtility80.COrderDatabase(msName, moBrokerageDB)
        moAccountData = New VTBrokerageUtility80.CAccountDatabase(msName, moBrokerageDB)
        moPositionData = New VTBrokerageUtility80.CPositionDatabase(msName, moBrokerageDB)
        ' The trade plan manager receives this client as its broker.
        moTradePlanManager = New VTTradePlanEngine80.CTradePlanManager(Me, oDataManager, oAnalyzeManager, oOTUtility, oSWLiveTradeServer, oThreadSynch, oBrokerageDB)

        ' The game account is created only when the stored accounts lack it. AddAccount then runs
        ' against that loaded collection, so its duplicate and first-account checks see the real
        ' accounts. The account is stored with zero cash and a margin of 0.01, and marked as
        ' default.
        If mnMode = VTBase80.enuMode.GAME_MODE Then
            colAccounts = New VTBrokerageUtility80.CAccountCollection
            moAccountData.Load(colAccounts)
            If Not colAccounts.ContainsAccount(VTBrokerageUtility80.CAccountDatabase.GameModeAccountName) Then
                mcolAccounts = colAccounts
                AddAccount(VTBrokerageUtility80.CAccountDatabase.GameModeAccountName, VTBrokerageUtility80.CAccountDatabase.GameModeAccountName, 0, Nothing, 0.01, True, sError)
                ' Emptied again, so nothing stays in memory until Connect loads the whole
                ' portfolio from the database.
                ClearCollections()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Assigns new empty collections rather than clearing the old ones, so anyone still holding an
    ''' old collection object keeps its old contents.
    ''' </summary>
    Private Sub ClearCollections()
        mcolAccounts = New VTBrokerageUtility80.CAccountCollection
        mcolOpenOrders = New VTBrokerageUtility80.COrderCollection
        mcolHistOrders = New VTBrokerageUtility80.COrderCollection
        mcolOpenConfirmations = New VTBrokerageUtility80.COrderCollection
        mcolHistConfirmations = New VTBrokerageUtility80.COrderCollection
        mcolOpenPositions = New VTBrokerageUtility80.CPositionCollection
        mcolHistPositions = New VTBrokerageUtility80.CPositionHistCollection
    End Sub

#Region " Connection "

    ''' <summary>
    ''' A paper account needs no log on: connecting loads the client's accounts, orders and
    ''' positions from the brokerage database and follows the prices of what they trade.
    ''' </summary>
    Private Function Connect(ByVal sUserID As String, ByVal sPassword As String, ByVal sBrokerName As String, ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer, ByVal nTimeout As Integer, ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.Connect
        ' Filled by the exception filter with native details for the log.
        Dim sNativeInfo As String = String.Empty

        Try
            ' A second Connect keeps the loaded state and the earlier settings, and reports
            ' success.
            If mbConnected Then Return True

            msUserID = sUserID
            msPassword = sPassword
            msHost = sHost
            mnPort = nPort
            mnClientID = nClientID
            mnTimeout = nTimeout
            mfMaxLeverage = fMaxLeverage
            msForexSpotCode = sForexSpotCode
            msForexContributor = sForexContributor

            ' Reloads everything from the client's database, replacing any state held in memory.
            LoadPortfolio(moAccountData, moOrderData, moPositionData)
            ' When the account the collection gives as default does not carry the default flag,
            ' SetDefaultAccount marks it.
            If mcolAccounts.NumAccounts > 0 AndAlso Not mcolAccounts.DefaultAccount.DefaultAccount Then
                mcolAccounts.SetDefaultAccount(mcolAccounts.DefaultAccount.AccountName)
            End If
            ' Rebuilt after loading, so the support carries the loaded accounts' equity and buying
            ' power.
            moOrderSupport = BuildOrderSupport()

            ' Registers for trade ticks and asks for the ticks of each open order's instrument, so
            ' NotifyTrades can fill orders loaded from the database.
            If moDataManager IsNot Nothing Then
                moDataManager.AddNotifyTicks(Me)
                For Each oOrder As VTBase80.IOrder In mcolOpenOrders.Orders
                    moDataManager.NotifyTicks(oOrder.Symbol, oOrder.Country, oOrder.Exchange, oOrder.SymbolType, Me)
                Next
            End If
            ' The handle comes back in msAnalyzeHandle, and votes then arrive through NotifyVote.
            If moOTUtility IsNot Nothing Then moOTUtility.SubscribeAnalyzeNotification(Me, msAnalyzeHandle)

            ' Set only after loading and subscribing. If a step above throws, the client stays
            ' disconnected and Connect can be called again.
            mbConnected = True
            ' Both the connected and the logon events are raised, because the paper client has no
            ' separate logon step.
            moNotifyManager.NotifyBrokerEvent(Broker, Name, VTBrokerageUtility80.CNotificationManager.enuBrokerEvent.enuConnected, True)
            moNotifyManager.NotifyBrokerEvent(Broker, Name, VTBrokerageUtility80.CNotificationManager.enuBrokerEvent.enuLogon, True)
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            sError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills the collections from one database's tables of this client.
    ''' </summary>
    Private Sub LoadPortfolio(ByVal oAccountData As VTBrokerageUtility80.CAccountDatabase, ByVal oOrderData As VTBrokerageUtility80.COrderDatabase, ByVal oPositionData As VTBrokerageUtility80.CPositionDatabase)
        ' Shared by Connect, which reads the own database, and ImportPortfolio, which reads a
        ' foreign file and then the own database again.
        Dim nNumber As Integer

        ' Starts from empty collections, so loading never merges with what was in memory.
        ClearCollections()
        oAccountData.Load(mcolAccounts)
        oOrderData.Load(mcolOpenOrders, False)
        oOrderData.Load(mcolHistOrders, True)
        oPositionData.Load(mcolOpenPositions, mcolHistPositions)

        ' Recomputed over the open and the historic orders, skipping order numbers that are not
        ' numeric. Example: stored numbers "3", "12" and "A7" give 12, so the next order is "13".
        mnLastOrderNumber = 0
        For Each oOrder As VTBase80.IOrder In mcolOpenOrders.Orders.Concat(mcolHistOrders.Orders)
            If Integer.TryParse(oOrder.OrderNumber, nNumber) AndAlso nNumber > mnLastOrderNumber Then mnLastOrderNumber = nNumber
        Next
    End Sub

    ''' <summary>
    ''' Undoes Connect: the tick and analyze subscriptions end and the broker windows close. The
    ''' collections stay in memory, and a later Connect reloads them from the database.
    ''' </summary>
    Private Function Disconnect() As Boolean Implements VTBase80.IBrokerClient.Disconnect
        If Not mbConnected Then Return True

        ' Cleared first, so NotifyTrades and NotifyVote ignore any event that still arrives while
        ' unsubscribing.
        mbConnected = False
        If moDataManager IsNot Nothing Then moDataManager.RemoveNotifyTicks(Me)
        If moOTUtility IsNot Nothing AndAlso Not String.IsNullOrEmpty(msAnalyzeHandle) Then moOTUtility.UnSubscribeAnalyzeNotification(msAnalyzeHandle)
        msAnalyzeHandle = Nothing
        CloseManagers()
        moNotifyManager.NotifyBrokerEvent(Broker, Name, VTBrokerageUtility80.CNotificationManager.enuBrokerEvent.enuDisconnected, True)
        Return True
    End Function

    ''' <summary>
    ''' The paper order support (COrderUtils' base) with the client's accounts.
    ''' </summary>
    Private Function BuildOrderSupport() As VTBase80.IOrderSupport
        ' Each call starts from a new base support, so after a load or import it holds only the
        ' accounts now in mcolAccounts.
        Dim oSupport As VTBase80.IOrderSupport = COrderUtils.GetBaseOrderSupport()

        oSupport.Broker = Broker
        oSupport.MaxLeverage = mfMaxLeverage
        ' One entry per account, with its margin, equity, buying power and opening balance as they
        ' are at build time.
        For Each oAccount As VTBase80.IAccount In mcolAccounts.Accounts
            oSupport.AddAccountSupport(oAccount.AccountName, oAccount.Margin, oAccount.CurrentEquity, oAccount.CurrentBP, oAccount.OpeningBalance, 0)
        Next
        Return oSupport
    End Function

    ''' <summary>
    ''' Builds the support on first use, so SetOrder can check order types even before Connect has
    ''' run.
    ''' </summary>
    Private Function OrderSupport() As VTBase80.IOrderSupport Implements VTBase80.IBrokerClient.OrderSupport
        If moOrderSupport Is Nothing Then moOrderSupport = BuildOrderSupport()
        Return moOrderSupport
    End Function

    ''' <summary>
    ''' Reads the accounts, orders and positions this client stored in another brokerage database
    ''' (an older portfolio) and keeps them in the brokerage database. A missing file adds
    ''' nothing.
    ''' </summary>
    Private Sub ImportPortfolio(ByVal sDBPath As String) Implements VTBase80.IBrokerClient.ImportPortfolio
        Dim oDB As dao.Database
        Dim sNativeInfo As String = String.Empty

        Try
            ' A missing file is not an error: nothing is read and the client keeps its state.
            If Not IO.File.Exists(sDBPath) Then Exit Sub

            ' The foreign file is opened through the program's DAO engine.
            oDB = VCheck.modGlobals.goDBEngine.OpenDatabase(sDBPath)
            Try
                ' The file's tables are brought up to date first, so the database classes can read
                ' them.
                VTBrokerageUtility80.modCommGlobal.UpdateDB(oDB, moOTUtility)
                ' Loads that file's records under this client's name into the collections. For the
                ' moment this replaces the portfolio held in memory.
                LoadPortfolio(New VTBrokerageUtility80.CAccountDatabase(Name, oDB), New VTBrokerageUtility80.COrderDatabase(Name, oDB), New VTBrokerageUtility80.CPositionDatabase(Name, oDB))
            Finally
                ' Closed whether or not loading succeeded; the collections already hold what was
                ' read.
                oDB.Close()
            End Try

            ' Each loaded record is written into the client's own database. The Boolean flag keeps
            ' open and historic orders and positions apart.
            For Each oAccount As VTBase80.IAccount In mcolAccounts.Accounts
                moAccountData.Update(oAccount)
            Next
            For Each oOrder As VTBase80.IOrder In mcolOpenOrders.Orders
                moOrderData.Update(oOrder, False)
            Next
            For Each oOrder As VTBase80.IOrder In mcolHistOrders.Orders
                moOrderData.Update(oOrder, True)
            Next
            For Each oManager As VTBase80.IPositionManager In mcolOpenPositions.Positions
                moPositionData.Update(oManager, False)
            Next
            For Each oManager As VTBase80.IPositionManager In mcolHistPositions.Positions
                moPositionData.Update(oManager, True)
            Next
            ' Reloading from the own database brings the collections to what it now holds, stored
            ' and imported records together. It also recomputes mnLastOrderNumber over both.
            LoadPortfolio(moAccountData, moOrderData, moPositionData)
            ' Rebuilt, because the import may have brought new accounts.
            moOrderSupport = BuildOrderSupport()

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#End Region

#Region " Orders "

    ''' <summary>
    ''' Returns the running counter as text. Example: after a load whose highest number is 12, calls
    ''' return "13", "14" and so on.
    ''' </summary>
    Private Function NextOrderNumber() As String
        mnLastOrderNumber += 1
        Return mnLastOrderNumber.ToString()
    End Function

    ''' <summary>
    ''' Places the order with the paper broker. It is filled at once when the prices the program
    ''' has allow it, and otherwise stays open. False, with the reason in sOrderToken, when it is
    ''' refused.
    ''' </summary>
    Private Function PlaceOrder(ByVal tOrderDetails As VTBase80.IBrokerClient.TypePlaceOrderDetails, ByRef sOrderToken As String) As Boolean Implements VTBase80.IBrokerClient.PlaceOrder
        Dim oOrder As VTBase80.IOrder
        Dim oDP As VTBase80.CNSDPBase = Nothing
        Dim nBar As Integer
        Dim dBarDate As Date
        Dim dPrice As Double
        Dim nErrorNumber As Integer
        ' One timestamp serves as the order date and as the date of a fill at the last price.
        Dim dNow As Date = Now

        ' A refusal writes its reason into sOrderToken; on success the same parameter returns the
        ' order's token.
        If Not mbConnected Then
            sOrderToken = TL("'%1' is not connected.", Name)
            Return False
        End If
        If Not mcolAccounts.ContainsAccount(tOrderDetails.sAccountName) Then
            sOrderToken = TL("Account '%1' does not exist.", tOrderDetails.sAccountName)
            Return False
        End If
        ' No bar is passed here, so CreateOrder leaves the submitted bar unset; it is set below
        ' from the last bar.
        oOrder = CreateOrder(tOrderDetails, Nothing, 0, Date.MinValue, dNow)
        If oOrder Is Nothing Then
            sOrderToken = TL("The entered symbol '%1' could not be found.", tOrderDetails.sSymbol)
            Return False
        End If

        ' A new order passes bNew True, so a refusal is not sent to the order sinks. SetOrder also
        ' loads oDP, which ProcessOrder reuses.
        If Not SetOrder(oOrder, oDP, nErrorNumber, True) Then
            sOrderToken = oOrder.Message
            Return False
        End If
        ' With data, the order is stamped with the last bar's date and price. ProcessOrder only
        ' fills on bars dated after that, so a new order is not filled on the bar it was placed on
        ' or on earlier ones.
        If nErrorNumber = ERR_NONE Then
            moDataManager.GetLastBarInfo(oDP, True, nBar, dBarDate, dPrice)
            oOrder.BarSubmittedDate = dBarDate
            oOrder.LastPrice = dPrice
        End If

        ' The order is stored and announced before any fill attempt, so the sinks see Submitted
        ' and Acknowledged before a possible Executed.
        AddOpenOrder(oOrder)
        sOrderToken = oOrder.Token
        ' This may fill the order at once, which moves it to the history. Without data the order
        ' stays open until a vote or a tick reaches it.
        ProcessOrder(oOrder, oDP, nErrorNumber, dNow)
        ' Revalues every open position on the underlyer, whether or not the order filled.
        UpdatePositionsPL(oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType)
        Return True
    End Function

    ''' <summary>
    ''' A new paper order from the details: the instrument as the program knows it, the bar it
    ''' was placed on (nBar of oDP, when given) and a new order number, which is also its token.
    ''' Nothing when the symbol is unknown. The symbol is the profile's, of any country.
    ''' </summary>
    Private Function CreateOrder(ByVal tOrderDetails As VTBase80.IBrokerClient.TypePlaceOrderDetails, ByVal oDP As VTBase80.CNSDPBase, ByVal nBar As Integer, ByVal dBarDate As Date, ByVal dNow As Date) As VTBase80.IOrder
        Dim oOrder As VTBase80.IOrder = New VTBrokerageUtility80.COrder
        Dim oSymbol As VTBase80.INSSymbol = Nothing

        ' Looked up by symbol with an empty country, so the order takes whatever instrument the
        ' program returns for that symbol.
        If moOTUtility IsNot Nothing Then moOTUtility.GetSymbolInfo(tOrderDetails.sSymbol, "", oSymbol)
        ' Returning Nothing tells PlaceOrder the symbol is unknown.
        If oSymbol Is Nothing Then Return Nothing

        With tOrderDetails
            oOrder.AccountName = .sAccountName
            oOrder.UnderlyerSymbol = oSymbol.Symbol
            oOrder.UnderlyerCountry = oSymbol.Country
            oOrder.UnderlyerExchange = oSymbol.Exchange
            oOrder.UnderlyerSymbolType = oSymbol.SymbolType
            ' For an option, the order's symbol is the contract's. Its country, its exchange and
            ' the underlyer fields come from the underlying's profile.
            oOrder.OptionContract = .OptionContract
            If .OptionContract Is Nothing Then
                oOrder.Symbol = oSymbol.Symbol
                oOrder.Country = oSymbol.Country
                oOrder.Exchange = oSymbol.Exchange
                oOrder.SymbolType = oSymbol.SymbolType
                oOrder.OrderClass = VTBase80.IOrder.enuOrderClass.Equity
            Else
                oOrder.Symbol = .OptionContract.Symbol
                oOrder.Country = oSymbol.Country
                oOrder.Exchange = oSymbol.Exchange
                oOrder.SymbolType = VTBase80.enuSymbolType.enuSymbolTypeOption
                oOrder.OrderClass = If(.OptionContract.Call, VTBase80.IOrder.enuOrderClass.CallOption, VTBase80.IOrder.enuOrderClass.PutOption)
            End If
            ' A price factor of 0 counts as 1; Factor applies the same rule to positions.
            oOrder.PriceFactor = If(oSymbol.PriceFactor = 0, 1, oSymbol.PriceFactor)
            oOrder.Margin = oSymbol.Margin
            oOrder.Periodicity = .nPeriodicity
            oOrder.Compression = .nCompression
            oOrder.OrderAction = .nOrderAction
            oOrder.OrderType = .nOrderType
            oOrder.TimeInForce = .nOrderTIF
            ' An empty route falls back to COrderUtils.DefaultRoute.
            oOrder.Route = If(String.IsNullOrEmpty(.sOrderRoute), COrderUtils.DefaultRoute, .sOrderRoute)
            oOrder.Quantity = .fQuantity
            ' QuantityRemaining starts at the full quantity, and the fill methods recompute it.
            oOrder.QuantityRemaining = .fQuantity
            oOrder.LimitPrice = .dLimitPrice
            oOrder.StopPrice = .dStopPrice
            oOrder.TrailOffset = .dTrailOffset
            oOrder.LastPrice = .dLastPrice
            oOrder.StopLossType = .bStopLoss
            ' The trigger time is copied only when the time trigger flag is set; otherwise
            ' OrderAtTime keeps its default.
            If .bTimeTrigger Then oOrder.OrderAtTime = .dTriggerTime
        End With

        ' The order number and the token are the same text, which PlaceOrder returns in
        ' sOrderToken.
        oOrder.OrderNumber = NextOrderNumber()
        oOrder.Token = oOrder.OrderNumber
        oOrder.OrderDate = dNow
        ' A paper order is submitted and acknowledged when it is created, because there is no
        ' broker reply to wait for.
        oOrder.Submitted = True
        oOrder.Acknowledged = True
        oOrder.Replaceable = True
        oOrder.OrderEvent = VTBase80.IOrder.enuOrderEvent.enuOrderSubmitted
        ' Only a bar index inside the data sets the submitted bar and replaces LastPrice with that
        ' bar's close. With oDP Nothing, as PlaceOrder passes it, the last price from the details
        ' stays.
        If oDP IsNot Nothing AndAlso nBar >= 0 AndAlso nBar < oDP.NumRec Then
            oOrder.BarSubmittedDate = dBarDate
            oOrder.LastPrice = oDP.Close(nBar)
        End If
        Return oOrder
    End Function

    ''' <summary>
    ''' Checks the order as the paper broker takes it: an account, a quantity, an order type the
    ''' broker supports with the prices it needs, a position to sell or cover, and buying power
    ''' for what it buys or shorts. oDPBase is the symbol's data (loaded when not given); without
    ''' data nErrorNumber is ERR_NO_DATA. False, with the reason in the order's Message, when the
    ''' order is refused; an edited order's refusal is also told to the order sinks.
    ''' </summary>
    Private Function SetOrder(ByVal oOrder As VTBase80.IOrder, ByRef oDPBase As VTBase80.CNSDPBase, ByRef nErrorNumber As Integer, ByVal bNew As Boolean) As Boolean
        Dim oAccount As VTBase80.IAccount
        Dim oPosition As VTBase80.IPosition
        Dim fHeld As Single
        Dim dPrice As Double
        Dim nBar As Integer
        Dim dBarDate As Date
        Dim sError As String = Nothing

        ' Data is loaded for the underlyer at the order's periodicity and compression, so an
        ' option order is checked against its underlying's bars.
        If oDPBase Is Nothing AndAlso moDataManager IsNot Nothing Then
            oDPBase = moDataManager.GetDP(oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType, oOrder.Periodicity, oOrder.Compression)
        End If
        ' No data provider and no records both give ERR_NO_DATA. The order can still pass the
        ' checks and then stays open.
        nErrorNumber = If(oDPBase Is Nothing OrElse oDPBase.NumRec <= 0, ERR_NO_DATA, ERR_NONE)

        oAccount = mcolAccounts.Account(oOrder.AccountName)
        oPosition = FindOpenPosition(oOrder.AccountName, oOrder.Symbol, oOrder.SymbolType, oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType)
        ' fHeld is signed: positive for a long, negative for a short, and 0 without a position.
        If oPosition IsNot Nothing Then fHeld = oPosition.CloseableQuantity

        ' This is the price for the buying power check. It is the last bar's price when there is
        ' data, otherwise the order's LastPrice. A limit price overrides both, and a stop price
        ' does when there is no limit. Example: a limit of 20 and a stop of 21 give 20.
        dPrice = oOrder.LastPrice
        If nErrorNumber = ERR_NONE Then moDataManager.GetLastBarInfo(oDPBase, True, nBar, dBarDate, dPrice)
        If oOrder.LimitPrice > 0 Then dPrice = oOrder.LimitPrice Else If oOrder.StopPrice > 0 Then dPrice = oOrder.StopPrice

        ' The checks run in this order and the first one that fails wins, so the message gives a
        ' single reason.
        If oAccount Is Nothing Then
            sError = TL("Account '%1' does not exist.", oOrder.AccountName)
        ElseIf Not bNew AndAlso Not mcolOpenOrders.ContainsOrder(oOrder.OrderNumber) Then
            sError = TL("Order '%1' is not open.", oOrder.OrderNumber)
        ElseIf oOrder.Quantity <= 0 Then
            sError = TL("The order quantity must be greater than zero.")
        ElseIf Not OrderSupport.IsOrderTypeSupported(oOrder.SymbolType, oOrder.OrderType) Then
            sError = TL("The order type '%1' is not supported for '%2'.", COrderUtils.OrderTypeToString(oOrder.OrderType), oOrder.Symbol)
        ElseIf COrderUtils.IsLimitOrder(oOrder.OrderType) AndAlso oOrder.LimitPrice <= 0 Then
            sError = TL("A limit order needs a limit price.")
        ElseIf COrderUtils.IsStopOrder(oOrder.OrderType) AndAlso oOrder.StopPrice <= 0 Then
            sError = TL("A stop order needs a stop price.")
        Else
            ' A closing action needs enough on the matching side. An opening action may not run
            ' against an opposite position and must fit within the buying power.
            Select Case oOrder.OrderAction
                Case VTBase80.IOrder.enuOrderAction.enuSell
                    ' Example: a long of 100 lets a sell of 100 or less pass, while a sell of 150
                    ' is refused. A short has a negative fHeld, so any sell is refused.
                    If fHeld < oOrder.Quantity Then sError = TL("There is no long position of %1 in '%2' to sell.", oOrder.Quantity, oOrder.Symbol)
                Case VTBase80.IOrder.enuOrderAction.enuCover
                    ' Negating fHeld turns a short of -100 into 100 for the comparison. A long or
                    ' no position gives 0 or less, so any cover is refused.
                    If -fHeld < oOrder.Quantity Then sError = TL("There is no short position of %1 in '%2' to cover.", oOrder.Quantity, oOrder.Symbol)
                Case VTBase80.IOrder.enuOrderAction.enuBuy, VTBase80.IOrder.enuOrderAction.enuSellShort
                    ' Adding in the same direction is allowed. Buying against a short or shorting
                    ' against a long is refused, because ProcessEntry only adds to a position.
                    If (oOrder.OrderAction = VTBase80.IOrder.enuOrderAction.enuBuy AndAlso fHeld < 0) OrElse (oOrder.OrderAction = VTBase80.IOrder.enuOrderAction.enuSellShort AndAlso fHeld > 0) Then
                        sError = TL("An open position for '%1' already exists, please close existing open position first.", oOrder.Symbol)
                    ElseIf oOrder.Quantity * dPrice * oOrder.PriceFactor > oAccount.CurrentBP Then
                        sError = TL("The buying power of account '%1' (%2) does not cover the order.", oAccount.AccountName, Format(oAccount.CurrentBP, "0.00"))
                    End If
                ' Any other action, including none, is refused.
                Case Else
                    sError = TL("The order has no action.")
            End Select
        End If

        ' The reason stays on the order for the caller. Only edits (bNew False) send a submission
        ' error to the sinks; a new order's refusal reaches its caller through PlaceOrder's
        ' result.
        If sError IsNot Nothing Then
            oOrder.Message = sError
            If Not bNew Then moNotifyManager.NotifyOrderEvent(Broker, VTBrokerageUtility80.CNotificationManager.enuOrderEvent.enuSubmissionError, oOrder, sError)
            Return False
        End If
        ' Clears any earlier message from an order that passes.
        oOrder.Message = ""
        Return True
    End Function

    ''' <summary>
    ''' An open order changed by the user: stored again and told to the order sinks.
    ''' </summary>
    Private Sub EditOrder(ByVal oOrder As VTBase80.IOrder)
        ' The replace event is set before storing, so the stored record and the sinks see the same
        ' event.
        oOrder.OrderEvent = VTBase80.IOrder.enuOrderEvent.enuOrderReplacePlaced
        moOrderData.Update(oOrder, False)
        moNotifyManager.NotifyOrderEvent(Broker, VTBrokerageUtility80.CNotificationManager.enuOrderEvent.enuReplacePlaced, oOrder)
    End Sub

    ''' <summary>
    ''' Tries to fill the open order against its symbol's data: each bar after the one it was
    ''' placed on, then the last price. Without data (nErrorNumber) it stays open.
    ''' </summary>
    Private Sub ProcessOrder(ByVal oOrder As VTBase80.IOrder, ByVal oDP As VTBase80.CNSDPBase, ByVal nErrorNumber As Integer, ByVal dNow As Date)
        Dim nLastBar As Integer
        Dim dLastDate As Date
        Dim dLastPrice As Double
        Dim dPrice As Double

        ' Without data no fill is tried and the order stays open.
        If nErrorNumber <> ERR_NONE OrElse oDP Is Nothing OrElse oDP.NumRec <= 0 Then Exit Sub
        ' An order that was filled or cancelled in the meantime is left alone.
        If Not mcolOpenOrders.ContainsOrder(oOrder.OrderNumber) Then Exit Sub

        ' nLastBar and dLastPrice come from the last bar; both the loop and the fallback below use
        ' them.
        moDataManager.GetLastBarInfo(oDP, True, nLastBar, dLastDate, dLastPrice)
        ' Bars are tried oldest first, and the first bar that reaches the order fills it. Example:
        ' a buy limit of 50 placed on bar D, where the later bars have lows of 52 and then 49,
        ' fills on the second of them.
        For nBar As Integer = 0 To nLastBar
            ' Bars dated on or before the submitted bar are skipped.
            If oDP.Date(nBar) > oOrder.BarSubmittedDate Then
                If FillPrice(oOrder, oDP.Open(nBar), oDP.High(nBar), oDP.Low(nBar), oDP.Close(nBar), dPrice) Then
                    ExecuteOrder(oOrder, dPrice, oDP.Date(nBar), oDP, nBar)
                    Exit Sub
                End If
            End If
        Next

        ' Orders at the open or close wait for the next bar; the others are filled at the price
        ' the symbol has now.
        Select Case oOrder.OrderType
            Case VTBase80.IOrder.enuOrderType.enuMarketOpen, VTBase80.IOrder.enuOrderType.enuMarketClose, VTBase80.IOrder.enuOrderType.enuBarOpen
            Case Else
                ' The last price stands in for all four bar prices, as for a trade tick, and the
                ' fill is dated dNow rather than with a bar date.
                If FillPrice(oOrder, dLastPrice, dLastPrice, dLastPrice, dLastPrice, dPrice) Then
                    ExecuteOrder(oOrder, dPrice, dNow, oDP, nLastBar)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Whether a bar (or, with the four prices equal, a trade) reaches the order, and its fill
    ''' price by COrderUtils' rules: market orders always; limits when the price comes to the
    ''' limit; stops when it comes to the stop; a stop-limit once its stop is reached, as a limit.
    ''' </summary>
    Private Function FillPrice(ByVal oOrder As VTBase80.IOrder, ByVal dOpen As Double, ByVal dHigh As Double, ByVal dLow As Double, ByVal dClose As Double, ByRef dPrice As Double) As Boolean
        ' Buy and cover both buy, while sell and sell short both sell; limits and stops are tested
        ' from that side.
        Dim bBuy As Boolean = (oOrder.OrderAction = VTBase80.IOrder.enuOrderAction.enuBuy OrElse oOrder.OrderAction = VTBase80.IOrder.enuOrderAction.enuCover)
        Dim nType As VTBase80.IOrder.enuOrderType = oOrder.OrderType
        Dim fCloseable As Single
        Dim oPosition As VTBase80.IPosition

        ' Market types pass without a price test, and the limit and stop tests can refuse the bar.
        ' Order types not listed here return False, so they never fill in this method.
        Select Case nType
            Case VTBase80.IOrder.enuOrderType.enuMarket, VTBase80.IOrder.enuOrderType.enuMarketOpen, VTBase80.IOrder.enuOrderType.enuMarketClose, VTBase80.IOrder.enuOrderType.enuBarOpen
            Case VTBase80.IOrder.enuOrderType.enuLimit, VTBase80.IOrder.enuOrderType.enuLimitOpen
                If Not LimitReached(bBuy, oOrder.LimitPrice, dHigh, dLow) Then Return False
            Case VTBase80.IOrder.enuOrderType.enuStopMarket
                If Not StopReached(bBuy, oOrder.StopPrice, dHigh, dLow) Then Return False
            Case VTBase80.IOrder.enuOrderType.enuStopLimit
                ' A stop-limit needs its stop and its limit both reached within the same bar. It
                ' is then priced as a plain limit, with no stop price passed to GetFillPrice.
                If Not StopReached(bBuy, oOrder.StopPrice, dHigh, dLow) OrElse Not LimitReached(bBuy, oOrder.LimitPrice, dHigh, dLow) Then Return False
                nType = VTBase80.IOrder.enuOrderType.enuLimit
            Case Else
                Return False
        End Select

        ' The matching position's closeable quantity is passed on to GetFillPrice, or 0 when there
        ' is no position.
        oPosition = FindOpenPosition(oOrder.AccountName, oOrder.Symbol, oOrder.SymbolType, oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType)
        If oPosition IsNot Nothing Then fCloseable = oPosition.CloseableQuantity
        dPrice = COrderUtils.GetFillPrice(nType, oOrder.OrderAction, False, If(nType = VTBase80.IOrder.enuOrderType.enuLimit, 0, oOrder.StopPrice), oOrder.LimitPrice, fCloseable, dOpen, dHigh, dLow, dClose, False)
        ' A fill price of 0 or less counts as no fill.
        Return dPrice > 0
    End Function

    ''' <summary>
    ''' A buy limit is reached when the bar's low is at or below it, and a sell limit when the bar's
    ''' high is at or above it. Example: a buy limit of 50 with a low of 49.5 is reached; a sell
    ''' limit of 50 with a high of 49.9 is not.
    ''' </summary>
    Private Shared Function LimitReached(ByVal bBuy As Boolean, ByVal dLimit As Double, ByVal dHigh As Double, ByVal dLow As Double) As Boolean
        Return If(bBuy, dLow <= dLimit, dHigh >= dLimit)
    End Function

    ''' <summary>
    ''' The mirror of LimitReached: a buy stop triggers when the high reaches the stop, and a sell
    ''' stop when the low falls to it. Example: a sell stop at 45 with a low of 44 triggers.
    ''' </summary>
    Private Shared Function StopReached(ByVal bBuy As Boolean, ByVal dStop As Double, ByVal dHigh As Double, ByVal dLow As Double) As Boolean
        Return If(bBuy, dHigh >= dStop, dLow <= dStop)
    End Function

    ''' <summary>
    ''' Fills the whole order at dPrice: the position and account move, and the order goes to the
    ''' history.
    ''' </summary>
    Private Sub ExecuteOrder(ByVal oOrder As VTBase80.IOrder, ByVal dPrice As Double, ByVal dDate As Date, ByVal oDP As VTBase80.CNSDPBase, ByVal nBar As Integer)
        Dim oProfitData As VTBase80.IProfitData = Nothing

        ' Profit data exists only with a data provider. Tick fills pass Nothing, and the
        ' commission is then calculated without profit data.
        If oDP IsNot Nothing Then oProfitData = oDP.ProfitData
        oOrder.ExecutionPrice = dPrice
        oOrder.ExecutionDate = dDate
        oOrder.LastPrice = dPrice
        ' Tick fills pass nBar -1, which leaves BarExecutedDate unset.
        If oDP IsNot Nothing AndAlso nBar >= 0 AndAlso nBar < oDP.NumRec Then oOrder.BarExecutedDate = oDP.Date(nBar)

        ' Buy and sell short open or add to a position; every other action reduces it.
        Select Case oOrder.OrderAction
            Case VTBase80.IOrder.enuOrderAction.enuBuy, VTBase80.IOrder.enuOrderAction.enuSellShort
                ProcessEntry(oOrder, oProfitData, oDP, nBar, dPrice)
            Case Else
                ProcessExit(oOrder, oProfitData, oDP, nBar, dPrice)
        End Select

        ' The fill updates the order before it leaves the open orders. The Removed, Executed and
        ' HistoryAdded notifications then all carry the filled state, in that order.
        oOrder.OrderEvent = VTBase80.IOrder.enuOrderEvent.enuOrderExecuted
        RemoveOpenOrder(oOrder)
        moNotifyManager.NotifyOrderEvent(Broker, VTBrokerageUtility80.CNotificationManager.enuOrderEvent.enuExecuted, oOrder)
        AddHistOrder(oOrder)
    End Sub

    ''' <summary>
    ''' Adds the order to the collection, stores it as open, and raises Submitted and then
    ''' Acknowledged; the event changes between the two. It also requests ticks for the instrument
    ''' so that NotifyTrades sees them.
    ''' </summary>
    Private Sub AddOpenOrder(ByVal oOrder As VTBase80.IOrder)
        mcolOpenOrders.AddOrder(oOrder.OrderNumber, oOrder)
        moOrderData.Update(oOrder, False)
        moNotifyManager.NotifyOrderEvent(Broker, VTBrokerageUtility80.CNotificationManager.enuOrderEvent.enuSubmitted, oOrder)
        oOrder.OrderEvent = VTBase80.IOrder.enuOrderEvent.enuOrderAcknowleged
        moNotifyManager.NotifyOrderEvent(Broker, VTBrokerageUtility80.CNotificationManager.enuOrderEvent.enuAcknowledged, oOrder)
        If moDataManager IsNot Nothing Then moDataManager.NotifyTicks(oOrder.Symbol, oOrder.Country, oOrder.Exchange, oOrder.SymbolType, Me)
    End Sub

    ''' <summary>
    ''' Removes the order from memory and from the open table. Callers set the order's event first
    ''' and add it to the history afterwards.
    ''' </summary>
    Private Sub RemoveOpenOrder(ByVal oOrder As VTBase80.IOrder)
        mcolOpenOrders.RemoveOrder(oOrder.OrderNumber)
        moOrderData.Remove(oOrder, False)
        moNotifyManager.NotifyOrderEvent(Broker, VTBrokerageUtility80.CNotificationManager.enuOrderEvent.enuRemoved, oOrder)
    End Sub

    ''' <summary>
    ''' A filled, cancelled or closing order joins the order history.
    ''' </summary>
    Private Sub AddHistOrder(ByVal oOrder As VTBase80.IOrder)
        ' Stored with the historic flag; RemoveOpenOrder has already deleted the order's open
        ' record.
        mcolHistOrders.AddOrder(oOrder.OrderNumber, oOrder)
        moOrderData.Update(oOrder, True)
        moNotifyManager.NotifyOrderEvent(Broker, VTBrokerageUtility80.CNotificationManager.enuOrderEvent.enuHistoryAdded, oOrder)
    End Sub

    Private Function ReplaceOrder(ByVal sOrderNumber As String, ByVal tOrderDetails As VTBase80.IBrokerClient.TypePlaceOrderDetails, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.ReplaceOrder
        ' The lookup returns Nothing unless the order is open.
        Dim oOrder As VTBase80.IOrder = mcolOpenOrders.Order(sOrderNumber)
        Dim oChanged As VTBase80.IOrder
        Dim oDP As VTBase80.CNSDPBase = Nothing
        Dim nErrorNumber As Integer

        If oOrder Is Nothing Then
            sError = TL("Order '%1' is not open.", sOrderNumber)
            Return False
        End If

        ' Changes go onto a clone, so a refused change leaves the open order untouched. Only the
        ' type, time in force, quantities and prices change; the account, action and instrument
        ' stay.
        oChanged = oOrder.Clone()
        With tOrderDetails
            oChanged.OrderType = .nOrderType
            oChanged.TimeInForce = .nOrderTIF
            oChanged.Quantity = .fQuantity
            ' Setting QuantityRemaining to the new quantity treats the order as unfilled.
            oChanged.QuantityRemaining = .fQuantity
            oChanged.LimitPrice = .dLimitPrice
            oChanged.StopPrice = .dStopPrice
            oChanged.TrailOffset = .dTrailOffset
        End With
        ' bNew False makes SetOrder require an open order and send a refusal to the sinks.
        If Not SetOrder(oChanged, oDP, nErrorNumber, False) Then
            sError = oChanged.Message
            Return False
        End If

        ' The checked values are copied onto the original object, so references held elsewhere see
        ' the change.
        oOrder.CopyProperties(oChanged)
        EditOrder(oOrder)
        ' The replaced order may now fill at once. BarSubmittedDate is kept, so the bars after the
        ' original submission are tried again.
        ProcessOrder(oOrder, oDP, nErrorNumber, Now)
        UpdatePositionsPL(oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType)
        Return True
    End Function

    ''' <summary>
    ''' The open order is cancelled and kept in the order history.
    ''' </summary>
    Private Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CancelOrder
        Dim oOrder As VTBase80.IOrder = mcolOpenOrders.Order(sOrderNumber)

        If oOrder Is Nothing Then
            sError = TL("Order '%1' is not open.", sOrderNumber)
            Return False
        End If

        ' Set before the removal, so the Removed and HistoryAdded notifications carry the cancel
        ' event.
        oOrder.OrderEvent = VTBase80.IOrder.enuOrderEvent.enuOrderCanceled
        RemoveOpenOrder(oOrder)
        AddHistOrder(oOrder)
        Return True
    End Function

    ''' <summary>
    ''' Cancels the orders one by one and keeps going after a failure. The result is False if any
    ''' cancel failed, and sError holds the last reason.
    ''' </summary>
    Private Function CancelEach(ByVal colOrders As List(Of VTBase80.IOrder), ByRef sError As String) As Boolean
        Dim bAll As Boolean = True

        For Each oOrder As VTBase80.IOrder In colOrders
            If Not CancelOrder(oOrder.OrderNumber, sError) Then bAll = False
        Next
        Return bAll
    End Function

    ''' <summary>
    ''' Matches the account and the exact instrument.
    ''' </summary>
    Private Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CancelOrders
        Return CancelEach(mcolOpenOrders.OrdersBySymbol(sAccountName, sSymbol, sCountry, sExchange, nSymbolType), sError)
    End Function

    ''' <summary>
    ''' This overload matches by account, symbol and country only.
    ''' </summary>
    Private Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CancelOrders
        Return CancelEach(mcolOpenOrders.OrdersBySymbol(sAccountName, sSymbol, sCountry), sError)
    End Function

    ''' <summary>
    ''' Selects by underlyer rather than by the order's own symbol.
    ''' </summary>
    Private Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CancelOrdersByUnderlyer
        Return CancelEach(mcolOpenOrders.OrdersByUnderlyer(sAccountName, sSymbol, sCountry, sExchange, nSymbolType), sError)
    End Function

    Private Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CancelAllOrdersInAccount
        Return CancelEach(mcolOpenOrders.OrdersByAccount(sAccountName), sError)
    End Function

#End Region

#Region " Positions "

    ''' <summary>
    ''' Works in two steps: the position manager keyed by account and underlyer, then the
    ''' sub-position in it by symbol and type. Positions sharing an underlyer therefore share one
    ''' manager.
    ''' </summary>
    Private Function FindOpenPosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nUnderlyerType As VTBase80.enuSymbolType) As VTBase80.IPosition
        Dim oManager As VTBase80.IPositionManager = mcolOpenPositions.Position(sAccountName, sUnderlyer, sCountry, sExchange, nUnderlyerType)

        If oManager Is Nothing Then Return Nothing
        Return oManager.Position(sSymbol, nSymbolType)
    End Function

    ''' <summary>
    ''' A stored price factor of 0 counts as 1.
    ''' </summary>
    Private Shared Function Factor(ByVal oPosition As VTBase80.IPosition) As Double
        Return If(oPosition.PriceFactor = 0, 1, oPosition.PriceFactor)
    End Function

    ''' <summary>
    ''' The filled order opens or adds to the position in its direction; cash pays for it
    ''' (shorting credits it), with the account's commission.
    ''' </summary>
    Private Sub ProcessEntry(ByVal oOrder As VTBase80.IOrder, ByVal oProfitData As VTBase80.IProfitData, ByVal oDP As VTBase80.CNSDPBase, ByVal nBar As Integer, ByVal dPrice As Double)
        Dim oAccount As VTBase80.IAccount = mcolAccounts.Account(oOrder.AccountName)
        Dim oPosition As VTBase80.IPosition
        Dim fQuantity As Single = oOrder.QuantityRemaining
        Dim fSigned As Single
        Dim bNew As Boolean

        ' When nothing remains (QuantityRemaining is 0 or less), the full quantity is used.
        If fQuantity <= 0 Then fQuantity = oOrder.Quantity
        ' Entry commission (True) for the fill quantity and price.
        oOrder.Commission = oAccount.Commissions.CalculateCommissions(oProfitData, oOrder.SymbolType, fQuantity, dPrice, True)
        oOrder.QuantityFilledLast = fQuantity
        oOrder.QuantityFilled = oOrder.QuantityFilled + fQuantity
        ' After a full fill QuantityRemaining is 0.
        oOrder.QuantityRemaining = oOrder.Quantity - oOrder.QuantityFilled
        ' The signed change: a buy adds to the quantity, a short sale subtracts from it.
        fSigned = If(oOrder.OrderAction = VTBase80.IOrder.enuOrderAction.enuBuy, fQuantity, -fQuantity)

        oPosition = FindOpenPosition(oOrder.AccountName, oOrder.Symbol, oOrder.SymbolType, oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType)
        bNew = (oPosition Is Nothing)
        ' A first entry copies the instrument, price factor, margin and bar settings from the
        ' order and takes the fill price as its entry price.
        If bNew Then
            oPosition = New VTBrokerageUtility80.CPosition
            oPosition.AccountName = oOrder.AccountName
            oPosition.Symbol = oOrder.Symbol
            oPosition.Country = oOrder.Country
            oPosition.Exchange = oOrder.Exchange
            oPosition.SymbolType = oOrder.SymbolType
            oPosition.UnderlyerSymbol = oOrder.UnderlyerSymbol
            oPosition.UnderlyerCountry = oOrder.UnderlyerCountry
            oPosition.UnderlyerExchange = oOrder.UnderlyerExchange
            oPosition.UnderlyerSymbolType = oOrder.UnderlyerSymbolType
            oPosition.OptionContract = oOrder.OptionContract
            oPosition.PriceFactor = oOrder.PriceFactor
            oPosition.Margin = oOrder.Margin
            oPosition.Periodicity = oOrder.Periodicity
            oPosition.Compression = oOrder.Compression
            oPosition.EntryDate = oOrder.ExecutionDate
            oPosition.BarEntryDate = oOrder.BarExecutedDate
            oPosition.EntryPrice = dPrice
        Else
            ' The old value leaves the account before the quantity and price change and is added
            ' back below, so the account sums count the position once.
            RemovePositionValueFromAccount(oPosition, oAccount)
            ' The entry price becomes the weighted average of the old entry and the fill. Example:
            ' a long of 100 at 20 buying 50 at 26 gives (20 x 100 + 26 x 50) / 150 = 22.
            oPosition.EntryPrice = (oPosition.EntryPrice * Math.Abs(oPosition.AggregateQuantity) + dPrice * fQuantity) / (Math.Abs(oPosition.AggregateQuantity) + fQuantity)
        End If

        ' The transaction just added for this order is the last one, and its amount is what moves
        ' cash.
        VTBrokerageUtility80.CBrokerUtils.AddPositionTransaction(oPosition, oOrder)
        oAccount.CurrentCash = oAccount.CurrentCash + oPosition.Transaction(oPosition.NumTransactions - 1).dAmount
        oPosition.AggregateQuantity = oPosition.AggregateQuantity + fSigned
        ' Both fill methods keep CloseableQuantity equal to the aggregate quantity.
        oPosition.CloseableQuantity = oPosition.AggregateQuantity
        oPosition.LastPrice = dPrice
        ' Open profit at the fill price; with a negative quantity the same formula gives a short's
        ' profit. Example: a short of -100 entered at 30, priced at 28: (28 - 30) x -100 = 200.
        oPosition.CurrentPL = (dPrice - oPosition.EntryPrice) * oPosition.AggregateQuantity * Factor(oPosition)
        oOrder.QuantityInPosition = oPosition.AggregateQuantity

        ' AddPosition is called without account changes (False), because the cash and the value
        ' are handled here.
        If bNew Then
            AddPosition(oPosition, False, False)
        Else
            UpdateOpenPosition(oPosition)
        End If
        AddPositionValueToAccount(oPosition, oAccount)
        If moOTUtility IsNot Nothing Then moOTUtility.SetFLPositionValue(oPosition)
        UpdateAccount(oAccount, True)
    End Sub

    ''' <summary>
    ''' The filled order sells or covers (up to) what the position holds: cash takes the
    ''' proceeds (or pays the cover), less commission, and the profit is realized. A position
    ''' that comes to nothing moves to the closed positions.
    ''' </summary>
    Private Sub ProcessExit(ByVal oOrder As VTBase80.IOrder, ByVal oProfitData As VTBase80.IProfitData, ByVal oDP As VTBase80.CNSDPBase, ByVal nBar As Integer, ByVal dPrice As Double)
        Dim oAccount As VTBase80.IAccount = mcolAccounts.Account(oOrder.AccountName)
        Dim oPosition As VTBase80.IPosition
        Dim fQuantity As Single
        Dim dRealized As Double
        Dim dAmount As Double

        oPosition = FindOpenPosition(oOrder.AccountName, oOrder.Symbol, oOrder.SymbolType, oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType)
        ' Without a position or an account nothing moves, and the reason is left on the order.
        If oPosition Is Nothing OrElse oAccount Is Nothing Then
            oOrder.Message = TL("There is no open position in '%1'.", oOrder.Symbol)
            Exit Sub
        End If

        ' The fill is capped at what the position holds. Example: a sell of 150 against a long of
        ' 100 fills 100.
        fQuantity = Math.Min(If(oOrder.QuantityRemaining > 0, oOrder.QuantityRemaining, oOrder.Quantity), Math.Abs(oPosition.CloseableQuantity))
        oOrder.ExecutionPrice = dPrice
        oOrder.Commission = oAccount.Commissions.CalculateCommissions(oProfitData, oOrder.SymbolType, fQuantity, dPrice, False)
        oOrder.QuantityFilledLast = fQuantity
        oOrder.QuantityFilled = oOrder.QuantityFilled + fQuantity
        oOrder.QuantityRemaining = oOrder.Quantity - oOrder.QuantityFilled

        ' The value leaves the account before the quantity changes. It is added back below only if
        ' the position stays open.
        RemovePositionValueFromAccount(oPosition, oAccount)
        VTBrokerageUtility80.CBrokerUtils.AddPositionTransaction(oPosition, oOrder)
        dAmount = oPosition.Transaction(oPosition.NumTransactions - 1).dAmount
        oAccount.CurrentCash = oAccount.CurrentCash + dAmount
        ' This exit's profit is the price move times the quantity in the position's direction,
        ' less commission. Example: a short of -100 entered at 30, covering 40 at 25: (25 - 30) x
        ' 40 x -1 = 200, less commission.
        dRealized = (dPrice - oPosition.EntryPrice) * fQuantity * Math.Sign(oPosition.AggregateQuantity) * Factor(oPosition) - oOrder.Commission

        ' Moves the quantity toward zero from either side: a long of 100 selling 40 becomes 60,
        ' and a short of -100 covering 40 becomes -60.
        oPosition.AggregateQuantity = oPosition.AggregateQuantity - fQuantity * Math.Sign(oPosition.AggregateQuantity)
        oPosition.CloseableQuantity = oPosition.AggregateQuantity
        oPosition.LastPrice = dPrice
        oPosition.ExitPrice = dPrice
        oPosition.ExitDate = oOrder.ExecutionDate
        ' Tick fills have no bar date, so the exit bar date is set only for bar fills.
        If oOrder.BarExecutedDate <> Date.MinValue Then oPosition.BarExitDate = oOrder.BarExecutedDate
        oOrder.QuantityInPosition = oPosition.AggregateQuantity

        If oPosition.AggregateQuantity = 0 Then
            ' A closed position's profit is what all its transactions brought, entry commissions
            ' included; the account gets what its earlier exits did not realize yet.
            dRealized = -oPosition.RealizedPL
            ' Example: a long of 100 at 20 sold 40 and then 60 at 25, with transactions of -2000,
            ' +1000 and +1500 and no commission. After the first exit RealizedPL is 200. At the
            ' close the amounts sum to 500, so the account gets 500 - 200 = 300 more.
            oPosition.RealizedPL = 0
            For Each tTrans As VTBase80.IPosition.TypePositionTransaction In oPosition.Transactions
                oPosition.RealizedPL = oPosition.RealizedPL + tTrans.dAmount
            Next
            dRealized = dRealized + oPosition.RealizedPL
            oPosition.CurrentPL = 0
            ' The closed position joins the closed positions under its manager's ID.
            RemoveOpenPositionEx(oPosition, True)
        Else
            ' A partial exit adds its profit to the position and revalues what is left.
            oPosition.RealizedPL = oPosition.RealizedPL + dRealized
            oPosition.CurrentPL = (dPrice - oPosition.EntryPrice) * oPosition.AggregateQuantity * Factor(oPosition)
            UpdateOpenPosition(oPosition)
            AddPositionValueToAccount(oPosition, oAccount)
        End If
        ' The account's realized profit grows by this exit's share, whether or not the position
        ' closed.
        oAccount.RealizedPL = oAccount.RealizedPL + dRealized
        If moOTUtility IsNot Nothing Then moOTUtility.SetFLPositionValue(oPosition)
        UpdateAccount(oAccount, True)
    End Sub

    ''' <summary>
    ''' Adds a position to the open (or closed) positions under its account and underlying, and
    ''' stores it. With bUpdateAccount the account pays for it: an open position's entry (a
    ''' transaction is made for one entered without any) or a closed one's realized profit.
    ''' </summary>
    Private Sub AddPosition(ByVal oPosition As VTBase80.IPosition, ByVal bUpdateAccount As Boolean, ByVal bHistorical As Boolean)
        Dim oManager As VTBase80.IPositionManager = Nothing
        Dim oAccount As VTBase80.IAccount = mcolAccounts.Account(oPosition.AccountName)
        Dim oOld As VTBase80.IPosition

        ' A position without an underlyer becomes its own underlyer, so it can be found by the
        ' manager key.
        If String.IsNullOrEmpty(oPosition.UnderlyerSymbol) Then
            oPosition.UnderlyerSymbol = oPosition.Symbol
            oPosition.UnderlyerCountry = oPosition.Country
            oPosition.UnderlyerExchange = oPosition.Exchange
            oPosition.UnderlyerSymbolType = oPosition.SymbolType
        End If
        ' A position entered without transactions gets them first, so the cash movement below has
        ' amounts to add.
        If bUpdateAccount AndAlso oPosition.NumTransactions = 0 Then AddEntryTransactions(oPosition, bHistorical)

        ' A closed position joins the closed manager with its ID, or a new one.
        If bHistorical Then
            If Not String.IsNullOrEmpty(oPosition.ManagerID) Then oManager = mcolHistPositions.Position(oPosition.ManagerID)
            If oManager Is Nothing Then
                oManager = VTBrokerageUtility80.CBrokerUtils.CreatePosition(oPosition)
                mcolHistPositions.AddPosition(oManager)
            End If
        Else
            ' An open position looks for its manager by ID, then by account and underlyer, then
            ' among the closed managers.
            If Not String.IsNullOrEmpty(oPosition.ManagerID) Then oManager = mcolOpenPositions.Position(oPosition.ManagerID)
            If oManager Is Nothing Then oManager = mcolOpenPositions.Position(oPosition.AccountName, oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry, oPosition.UnderlyerExchange, oPosition.UnderlyerSymbolType)
            If oManager Is Nothing AndAlso Not String.IsNullOrEmpty(oPosition.ManagerID) Then
                ' A position that opens again takes its manager back from the closed positions.
                oManager = mcolHistPositions.Position(oPosition.ManagerID)
                If oManager IsNot Nothing Then
                    mcolHistPositions.RemovePosition(oManager)
                    moPositionData.Remove(oManager.ID, True)
                    mcolOpenPositions.AddPosition(oManager)
                End If
            End If
            If oManager Is Nothing Then
                oManager = VTBrokerageUtility80.CBrokerUtils.CreatePosition(oPosition)
                mcolOpenPositions.AddPosition(oManager)
            End If
        End If

        ' A different object with the same symbol and type is replaced, and the same object is not
        ' added twice.
        oOld = oManager.Position(oPosition.Symbol, oPosition.SymbolType)
        If oOld IsNot Nothing AndAlso oOld IsNot oPosition Then oManager.RemovePosition(oOld)
        If oOld IsNot oPosition Then oManager.AddPosition(oPosition)
        moPositionData.Update(oManager, bHistorical)

        ' A closed position adds its realized profit to cash. An open one adds its transaction
        ' amounts and its value; a long entry's amount is negative, so cash falls.
        If bUpdateAccount AndAlso oAccount IsNot Nothing Then
            If bHistorical Then
                oAccount.CurrentCash = oAccount.CurrentCash + oPosition.RealizedPL
                oAccount.RealizedPL = oAccount.RealizedPL + oPosition.RealizedPL
            Else
                For Each tTrans As VTBase80.IPosition.TypePositionTransaction In oPosition.Transactions
                    oAccount.CurrentCash = oAccount.CurrentCash + tTrans.dAmount
                Next
                AddPositionValueToAccount(oPosition, oAccount)
            End If
            UpdateAccount(oAccount, True)
        End If

        moNotifyManager.NotifyPositionEvent(Broker, If(bHistorical, VTBrokerageUtility80.CNotificationManager.enuPositionEvent.enuHistoryAdded, VTBrokerageUtility80.CNotificationManager.enuPositionEvent.enuAdded), oPosition)
        ' Open positions ask for ticks of their instrument.
        If Not bHistorical AndAlso moDataManager IsNot Nothing Then moDataManager.NotifyTicks(oPosition.Symbol, oPosition.Country, oPosition.Exchange, oPosition.SymbolType, Me)
    End Sub

    ''' <summary>
    ''' A position entered by hand gets the transactions of its entry (and, closed, its exit)
    ''' at its prices; a closed one's realized profit is what they bring.
    ''' </summary>
    Private Sub AddEntryTransactions(ByVal oPosition As VTBase80.IPosition, ByVal bHistorical As Boolean)
        Dim fQuantity As Single = Math.Abs(oPosition.AggregateQuantity)
        Dim bLong As Boolean = oPosition.AggregateQuantity >= 0
        Dim dFactor As Double = Factor(oPosition)

        ' A flat position gets no transactions.
        If fQuantity = 0 Then Exit Sub
        ' The entry is booked at the entry price with a sign for cash: a long pays and a short
        ' receives. Example: a long of 100 at 20 with factor 1 gives -2000.
        oPosition.AddTransaction("", oPosition.EntryDate, If(bLong, VTBase80.IOrder.enuOrderAction.enuBuy, VTBase80.IOrder.enuOrderAction.enuSellShort), VTBase80.IOrder.enuOrderType.enuMarket, fQuantity, oPosition.EntryPrice, 0, 0, If(bLong, -1, 1) * fQuantity * oPosition.EntryPrice * dFactor)
        If bHistorical Then
            ' A closed position also gets the opposite exit at its exit price, and RealizedPL is
            ' the sum of both. Example: sold at 25 gives +2500, so realized profit is 500.
            oPosition.AddTransaction("", oPosition.ExitDate, If(bLong, VTBase80.IOrder.enuOrderAction.enuSell, VTBase80.IOrder.enuOrderAction.enuCover), VTBase80.IOrder.enuOrderType.enuMarket, fQuantity, oPosition.ExitPrice, 0, 0, If(bLong, 1, -1) * fQuantity * oPosition.ExitPrice * dFactor)
            oPosition.RealizedPL = 0
            For Each tTrans As VTBase80.IPosition.TypePositionTransaction In oPosition.Transactions
                oPosition.RealizedPL = oPosition.RealizedPL + tTrans.dAmount
            Next
        End If
    End Sub

    ''' <summary>
    ''' Stores the whole manager again, because the table keeps positions per manager. A position
    ''' whose manager ID is not open is neither stored nor announced.
    ''' </summary>
    Private Sub UpdateOpenPosition(ByVal oPosition As VTBase80.IPosition)
        Dim oManager As VTBase80.IPositionManager = mcolOpenPositions.Position(oPosition.ManagerID)

        If oManager Is Nothing Then Exit Sub
        moPositionData.Update(oManager, False)
        moNotifyManager.NotifyPositionEvent(Broker, VTBrokerageUtility80.CNotificationManager.enuPositionEvent.enuUpdated, oPosition)
    End Sub

    ''' <summary>
    ''' The same as UpdateOpenPosition, for the closed positions.
    ''' </summary>
    Private Sub UpdateHistoricalPosition(ByVal oPosition As VTBase80.IPosition)
        Dim oManager As VTBase80.IPositionManager = mcolHistPositions.Position(oPosition.ManagerID)

        If oManager Is Nothing Then Exit Sub
        moPositionData.Update(oManager, True)
        moNotifyManager.NotifyPositionEvent(Broker, VTBrokerageUtility80.CNotificationManager.enuPositionEvent.enuHistoryUpdated, oPosition)
    End Sub

    ''' <summary>
    ''' Takes the sub-position out of the open positions (its manager too once empty). With
    ''' bUpdateAccount the account gets back what the position cost and loses its value.
    ''' </summary>
    Private Sub RemoveOpenPosition(ByVal oPosition As VTBase80.IPosition, ByVal bUpdateAccount As Boolean)
        Dim oAccount As VTBase80.IAccount = mcolAccounts.Account(oPosition.AccountName)

        ' With bUpdateAccount the account changes only when the position actually was open. Its
        ' value leaves and each transaction amount is reversed, so a long bought for -2000 gives
        ' the 2000 back.
        If bUpdateAccount AndAlso oAccount IsNot Nothing AndAlso TakeOutOfOpenPositions(oPosition) IsNot Nothing Then
            RemovePositionValueFromAccount(oPosition, oAccount)
            For Each tTrans As VTBase80.IPosition.TypePositionTransaction In oPosition.Transactions
                oAccount.CurrentCash = oAccount.CurrentCash - tTrans.dAmount
            Next
            UpdateAccount(oAccount, True)
        ElseIf Not bUpdateAccount Then
            TakeOutOfOpenPositions(oPosition)
        End If
        ' The Removed event is raised in every case, even when nothing was open.
        moNotifyManager.NotifyPositionEvent(Broker, VTBrokerageUtility80.CNotificationManager.enuPositionEvent.enuRemoved, oPosition)
    End Sub

    ''' <summary>
    ''' The sub-position leaves the open positions; with bHistory it is kept among the closed
    ''' positions, under its manager's ID.
    ''' </summary>
    Private Sub RemoveOpenPositionEx(ByVal oPosition As VTBase80.IPosition, ByVal bHistory As Boolean)
        Dim oManager As VTBase80.IPositionManager = TakeOutOfOpenPositions(oPosition)
        Dim oHist As VTBase80.IPositionManager

        ' Removed is raised before the history step.
        moNotifyManager.NotifyPositionEvent(Broker, VTBrokerageUtility80.CNotificationManager.enuPositionEvent.enuRemoved, oPosition)
        ' Without history, or without an open manager, nothing more happens.
        If Not bHistory OrElse oManager Is Nothing Then Exit Sub

        ' The closed manager keeps the open manager's ID, so a position that opens again can take
        ' it back in AddPosition.
        oHist = mcolHistPositions.Position(oManager.ID)
        If oHist Is Nothing Then
            oHist = VTBrokerageUtility80.CBrokerUtils.CreatePosition(oPosition, oManager.ID)
            mcolHistPositions.AddPosition(oHist)
        End If
        ' A closed record with the same symbol and type is replaced by this one.
        If oHist.Position(oPosition.Symbol, oPosition.SymbolType) IsNot Nothing Then oHist.RemovePosition(oHist.Position(oPosition.Symbol, oPosition.SymbolType))
        oHist.AddPosition(oPosition)
        moPositionData.Update(oHist, True)
        moNotifyManager.NotifyPositionEvent(Broker, VTBrokerageUtility80.CNotificationManager.enuPositionEvent.enuHistoryAdded, oPosition)
    End Sub

    ''' <summary>
    ''' Removes the sub-position from its open manager (dropping the manager once empty) and
    ''' from storage. Returns the manager, Nothing when the position was not open.
    ''' </summary>
    Private Function TakeOutOfOpenPositions(ByVal oPosition As VTBase80.IPosition) As VTBase80.IPositionManager
        Dim oManager As VTBase80.IPositionManager = mcolOpenPositions.Position(oPosition.ManagerID)
        Dim oHeld As VTBase80.IPosition

        If oManager Is Nothing Then Return Nothing
        oHeld = oManager.Position(oPosition.Symbol, oPosition.SymbolType)
        If oHeld IsNot Nothing Then oManager.RemovePosition(oHeld)
        ' An emptied manager leaves memory and the open table; otherwise the remaining manager is
        ' stored again.
        If oManager.NumPositions = 0 Then
            mcolOpenPositions.RemovePosition(oManager)
            moPositionData.Remove(oManager.ID, False)
        Else
            moPositionData.Update(oManager, False)
        End If
        Return oManager
    End Function

    ''' <summary>
    ''' Takes the closed position out of the history; with bUpdateAccount its realized profit
    ''' leaves the account's cash.
    ''' </summary>
    Private Sub RemoveHistPosition(ByVal oPosition As VTBase80.IPosition, ByVal bUpdateAccount As Boolean)
        Dim oManager As VTBase80.IPositionManager = mcolHistPositions.Position(oPosition.ManagerID)
        Dim oAccount As VTBase80.IAccount = mcolAccounts.Account(oPosition.AccountName)
        Dim oHeld As VTBase80.IPosition

        If oManager Is Nothing Then Exit Sub
        oHeld = oManager.Position(oPosition.Symbol, oPosition.SymbolType)
        If oHeld IsNot Nothing Then oManager.RemovePosition(oHeld)
        If oManager.NumPositions = 0 Then
            mcolHistPositions.RemovePosition(oManager)
            moPositionData.Remove(oManager.ID, True)
        Else
            moPositionData.Update(oManager, True)
        End If

        ' Reverses what AddPosition gave the account for a closed position. Positions are not
        ' summed again, because the open ones did not change.
        If bUpdateAccount AndAlso oAccount IsNot Nothing Then
            oAccount.CurrentCash = oAccount.CurrentCash - oPosition.RealizedPL
            oAccount.RealizedPL = oAccount.RealizedPL - oPosition.RealizedPL
            UpdateAccount(oAccount, False)
        End If
        moNotifyManager.NotifyPositionEvent(Broker, VTBrokerageUtility80.CNotificationManager.enuPositionEvent.enuHistoryRemoved, oPosition)
    End Sub

    ''' <summary>
    ''' The last price and open profit of every open position on the underlying (all accounts)
    ''' from the last bar of its data; the accounts holding them are valued again.
    ''' </summary>
    Private Sub UpdatePositionsPL(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType)
        Dim oDP As VTBase80.CNSDPBase
        Dim nBar As Integer
        Dim dDate As Date
        Dim dPrice As Double
        Dim colAccounts As New List(Of String)

        ' Without a data manager no prices can be read.
        If moDataManager Is Nothing Then Exit Sub
        For Each oManager As VTBase80.IPositionManager In mcolOpenPositions.Positions
            ' Managers match on their underlyer key, with texts compared case-insensitively.
            If StrComp(oManager.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso StrComp(oManager.Country, sCountry, CompareMethod.Text) = 0 AndAlso _
               StrComp(oManager.Exchange, sExchange, CompareMethod.Text) = 0 AndAlso oManager.SymbolType = nSymbolType Then
                For Each oPosition As VTBase80.IPosition In oManager.Positions
                    oDP = moDataManager.GetDP(oManager.Symbol, oManager.Country, oManager.Exchange, oManager.SymbolType, oPosition.Periodicity, oPosition.Compression)
                    ' Option sub-positions do not take this price, because the data read here is
                    ' the underlying's. Their open profit is still recomputed from the last price
                    ' they already have.
                    If oDP IsNot Nothing AndAlso oDP.NumRec > 0 AndAlso oPosition.OptionContract Is Nothing Then
                        moDataManager.GetLastBarInfo(oDP, True, nBar, dDate, dPrice)
                        oPosition.LastPrice = dPrice
                    End If
                    oPosition.CurrentPL = (oPosition.LastPrice - oPosition.EntryPrice) * oPosition.AggregateQuantity * Factor(oPosition)
                    UpdateOpenPosition(oPosition)
                    If moOTUtility IsNot Nothing Then moOTUtility.SetFLPositionValue(oPosition)
                Next
                ' Each account is valued once, after all its positions on the underlyer.
                If Not colAccounts.Contains(oManager.AccountName) Then colAccounts.Add(oManager.AccountName)
            End If
        Next

        For Each sAccountName As String In colAccounts
            If mcolAccounts.ContainsAccount(sAccountName) Then UpdateAccount(mcolAccounts.Account(sAccountName), True)
        Next
    End Sub

    ''' <summary>
    ''' Quantity times last price (times the price factor), negative for a short.
    ''' </summary>
    Private Shared Function PositionValue(ByVal oPosition As VTBase80.IPosition) As Double
        ' Example: a short of -50 at 10 with factor 1 gives -500.
        Return oPosition.AggregateQuantity * oPosition.LastPrice * Factor(oPosition)
    End Function

    ''' <summary>
    ''' A long adds to LongPositionsValue, and a short adds its absolute value to
    ''' ShortPositionsValue; TotalPositionsValue is long minus short. Example: a short worth -500
    ''' raises ShortPositionsValue by 500 and lowers the total by 500.
    ''' </summary>
    Private Sub AddPositionValueToAccount(ByVal oPosition As VTBase80.IPosition, ByVal oAccount As VTBase80.IAccount)
        Dim dValue As Double = PositionValue(oPosition)

        If dValue >= 0 Then oAccount.LongPositionsValue = oAccount.LongPositionsValue + dValue Else oAccount.ShortPositionsValue = oAccount.ShortPositionsValue - dValue
        oAccount.TotalPositionsValue = oAccount.LongPositionsValue - oAccount.ShortPositionsValue
        oAccount.UnrealizedPL = oAccount.UnrealizedPL + oPosition.CurrentPL
    End Sub

    ''' <summary>
    ''' The exact reverse of AddPositionValueToAccount, for the value and open profit the position
    ''' has now. Callers must call it before changing the quantity or price, or the wrong amount
    ''' comes off.
    ''' </summary>
    Private Sub RemovePositionValueFromAccount(ByVal oPosition As VTBase80.IPosition, ByVal oAccount As VTBase80.IAccount)
        Dim dValue As Double = PositionValue(oPosition)

        If dValue >= 0 Then oAccount.LongPositionsValue = oAccount.LongPositionsValue - dValue Else oAccount.ShortPositionsValue = oAccount.ShortPositionsValue + dValue
        oAccount.TotalPositionsValue = oAccount.LongPositionsValue - oAccount.ShortPositionsValue
        oAccount.UnrealizedPL = oAccount.UnrealizedPL - oPosition.CurrentPL
    End Sub

    Private Function CloseEntirePosition(ByVal sAccountName As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal bIgnoreCancelFailure As Boolean, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CloseEntirePosition
        Dim oManager As VTBase80.IPositionManager = mcolOpenPositions.Position(sAccountName, sUnderlyer, sCountry, sExchange, nSymbolType)
        Dim bAll As Boolean = True

        ' Orders on the underlyer are cancelled first. A cancel failure stops the close unless
        ' bIgnoreCancelFailure is set.
        If Not CancelOrdersByUnderlyer(sAccountName, sUnderlyer, sCountry, sExchange, nSymbolType, sError) AndAlso Not bIgnoreCancelFailure Then Return False
        If oManager Is Nothing Then
            sError = TL("There is no open position in '%1'.", sUnderlyer)
            Return False
        End If
        ' Each sub-position gets its own closing order. The result is False if any fails, with the
        ' last reason in sError.
        For Each oPosition As VTBase80.IPosition In oManager.Positions
            If Not CloseSubPosition(oPosition, sError) Then bAll = False
        Next
        Return bAll
    End Function

    ''' <summary>
    ''' Closes what the sub-position holds with a closing market order, filled at the last price
    ''' when there is one (else when prices come).
    ''' </summary>
    Public Function CloseSubPosition(ByVal oSubPosition As VTBase80.IPosition, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CloseSubPosition
        Dim tOrder As New VTBase80.IBrokerClient.TypePlaceOrderDetails
        Dim sToken As String = ""

        ' A flat sub-position needs no order.
        If oSubPosition.CloseableQuantity = 0 Then Return True
        tOrder.sAccountName = oSubPosition.AccountName
        ' CreateOrder looks up the underlyer's symbol; the option contract, if any, makes it an
        ' order on that contract.
        tOrder.sSymbol = oSubPosition.UnderlyerSymbol
        tOrder.nSymbolType = oSubPosition.UnderlyerSymbolType
        tOrder.OptionContract = oSubPosition.OptionContract
        tOrder.nPeriodicity = oSubPosition.Periodicity
        tOrder.nCompression = oSubPosition.Compression
        ' The direction comes from the sign: a long is sold and a short is bought back.
        tOrder.nOrderAction = If(oSubPosition.CloseableQuantity > 0, VTBase80.IOrder.enuOrderAction.oaSell, VTBase80.IOrder.enuOrderAction.oaBuyToCover)
        tOrder.nOrderType = VTBase80.IOrder.enuOrderType.otClosePosition
        tOrder.nOrderTIF = VTBase80.IOrder.enuTimeInForce.itfGoodTillCancel
        tOrder.sOrderRoute = COrderUtils.DefaultRoute
        tOrder.fQuantity = Math.Abs(oSubPosition.CloseableQuantity)
        ' The order goes through PlaceOrder, so the same checks apply and a refusal's reason comes
        ' back in sError.
        If Not PlaceOrder(tOrder, sToken) Then
            sError = sToken
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Before each close, orders on that exact instrument are cancelled, and the cancel result is
    ''' not checked. The result is False if any close failed.
    ''' </summary>
    Private Function ClosePositions(ByVal colPositions As List(Of VTBase80.IPosition), ByRef sError As String) As Boolean
        Dim bAll As Boolean = True

        For Each oPosition As VTBase80.IPosition In colPositions
            CancelOrders(oPosition.AccountName, oPosition.Symbol, oPosition.Country, oPosition.Exchange, oPosition.SymbolType, sError)
            If Not CloseSubPosition(oPosition, sError) Then bAll = False
        Next
        Return bAll
    End Function

    Private Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CloseAllPositionsInAccount
        Return ClosePositions(mcolOpenPositions.SubPositionsByAccount(sAccountName), sError)
    End Function

    Private Function CloseLongPositions(ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CloseLongPositions
        ' Positive aggregate quantities are longs; flat sub-positions are left out.
        Return ClosePositions(mcolOpenPositions.SubPositions.FindAll(Function(oPosition) oPosition.AggregateQuantity > 0), sError)
    End Function

    Private Function CloseShortPositions(ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CloseShortPositions
        ' Negative aggregate quantities are shorts.
        Return ClosePositions(mcolOpenPositions.SubPositions.FindAll(Function(oPosition) oPosition.AggregateQuantity < 0), sError)
    End Function

    Private Function CloseAllPositions(ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CloseAllPositions
        Return ClosePositions(mcolOpenPositions.SubPositions, sError)
    End Function

    ''' <summary>
    ''' A paper position may be closed at any time.
    ''' </summary>
    Private Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.SafeToClosePosition
        Return True
    End Function

#End Region

#Region " Accounts "

    ''' <summary>
    ''' Values the account: with bRefreshPositions its position values and open profit are
    ''' summed again from its open positions; then equity (cash and positions), the margin excess
    ''' and buying power. The account is stored and told to the account sinks.
    ''' </summary>
    Private Sub UpdateAccount(ByVal oAccount As VTBase80.IAccount, ByVal bRefreshPositions As Boolean)
        Dim dMargin As Double = oAccount.Margin
        Dim dValue As Double

        ' Rebuilding from zero over the account's open sub-positions makes the sums independent of
        ' earlier incremental adds and removes.
        If bRefreshPositions Then
            oAccount.LongPositionsValue = 0
            oAccount.ShortPositionsValue = 0
            oAccount.UnrealizedPL = 0
            For Each oPosition As VTBase80.IPosition In mcolOpenPositions.SubPositionsByAccount(oAccount.AccountName)
                dValue = PositionValue(oPosition)
                If dValue >= 0 Then oAccount.LongPositionsValue = oAccount.LongPositionsValue + dValue Else oAccount.ShortPositionsValue = oAccount.ShortPositionsValue - dValue
                oAccount.UnrealizedPL = oAccount.UnrealizedPL + oPosition.CurrentPL
            Next
            oAccount.TotalPositionsValue = oAccount.LongPositionsValue - oAccount.ShortPositionsValue
        End If

        ' A margin outside the range above 0 up to 1 counts as 1, which values the account like a
        ' cash account.
        If dMargin <= 0 OrElse dMargin > 1 Then dMargin = 1
        ' Example with margin 0.5: cash 6000, long value 4000 and no shorts give equity 10000,
        ' excess 10000 - 4000 x 0.5 = 8000, and buying power 8000 / 0.5 = 16000. With margin 1 the
        ' same account has excess 6000 and buying power 6000.
        oAccount.CurrentEquity = oAccount.CurrentCash + oAccount.TotalPositionsValue
        oAccount.CurrentExcess = oAccount.CurrentEquity - (oAccount.LongPositionsValue + oAccount.ShortPositionsValue) * dMargin
        ' Buying power does not go below 0.
        oAccount.CurrentBP = Math.Max(0, oAccount.CurrentExcess / dMargin)

        moAccountData.Update(oAccount)
        ' The account's order support entry is replaced, so the support carries the new equity and
        ' buying power.
        If moOrderSupport IsNot Nothing Then
            moOrderSupport.RemoveAccountSupport(oAccount.AccountName)
            moOrderSupport.AddAccountSupport(oAccount.AccountName, oAccount.Margin, oAccount.CurrentEquity, oAccount.CurrentBP, oAccount.OpeningBalance, 0)
        End If
        moNotifyManager.NotifyAccountEvent(Broker, VTBrokerageUtility80.CNotificationManager.enuAccountEvent.enuUpdated, oAccount)
    End Sub

    ''' <summary>
    ''' A new paper account opened with dCash (its opening transaction) and the given
    ''' commissions and margin.
    ''' </summary>
    Private Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As VTBase80.ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.AddAccount
        Dim oAccount As VTBase80.IAccount

        ' An empty name or a duplicate name refuses the account, with the reason in sError.
        If String.IsNullOrEmpty(sAccountName) Then
            sError = TL("An account needs a name.")
            Return False
        End If
        If mcolAccounts.ContainsAccount(sAccountName) Then
            sError = TL("Account '%1' already exists.", sAccountName)
            Return False
        End If

        oAccount = New VTBrokerageUtility80.CAccount
        oAccount.AccountName = sAccountName
        oAccount.AccountNumber = sAccountNumber
        ' A margin strictly between 0 and 1 makes a margin account; 0, or 1 and above, make a cash
        ' account. Example: 0.5 gives a margin account, 1 a cash account.
        oAccount.AccountType = If(dMargin > 0 AndAlso dMargin < 1, VTBase80.IAccount.enuAccountType.enuMargin, VTBase80.IAccount.enuAccountType.enuCash)
        oAccount.TaxType = VTBase80.IAccount.enuTaxType.enuPaper
        oAccount.Margin = dMargin
        oAccount.OpeningBalance = dCash
        oAccount.CurrentCash = dCash
        ' The opening balance, current cash and morning cash all start at dCash.
        oAccount.MorningCash = dCash
        oAccount.Loaded = True
        oAccount.PermedForEquities = True
        oAccount.PermedForFutures = True
        oAccount.PermedForForex = True
        oAccount.PermedForOptions = True
        ' Commissions are copied only when given.
        If oCommissions IsNot Nothing Then oAccount.Commissions.SetCommissions(oCommissions)
        ' The opening balance is the first transaction; ResetAccount reuses its date and memo.
        oAccount.AddTransaction(Now, VTBase80.IAccount.enuTransactionType.ttAdditiveTransaction, dCash, TL("Opening balance"))

        mcolAccounts.AddAccount(sAccountName, oAccount)
        moNotifyManager.NotifyAccountEvent(Broker, VTBrokerageUtility80.CNotificationManager.enuAccountEvent.enuAdded, oAccount)
        ' Valuing at once stores the account and sets equity and buying power. With no positions,
        ' equity equals the cash.
        UpdateAccount(oAccount, True)
        ' The first account becomes the default even when bDefaultAccount is False.
        If bDefaultAccount OrElse mcolAccounts.NumAccounts = 1 Then SetDefaultAccount(sAccountName)
        Return True
    End Function

    ''' <summary>
    ''' The account starts again: its orders and positions go, and cash is the opening balance.
    ''' </summary>
    Private Function ResetAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.ResetAccount
        Dim oAccount As VTBase80.IAccount = mcolAccounts.Account(sAccountName)
        Dim tOpening As VTBase80.IAccount.TypeAccountTransaction

        If oAccount Is Nothing Then
            sError = TL("Account '%1' does not exist.", sAccountName)
            Return False
        End If

        ' Orders and positions leave memory and the database without any notifications.
        RemoveAccountTrades(sAccountName)
        ' tOpening is a structure, so without transactions it keeps its defaults: a minimum date,
        ' which is replaced by Now below, and no memo.
        If oAccount.NumTransactions > 0 Then tOpening = oAccount.Transaction(0)
        oAccount.ClearTransactions()
        ' All later transactions are dropped; only the opening one is written again, with the
        ' current OpeningBalance.
        oAccount.AddTransaction(If(tOpening.dTransDate = Date.MinValue, Now, tOpening.dTransDate), VTBase80.IAccount.enuTransactionType.ttAdditiveTransaction, oAccount.OpeningBalance, tOpening.sMemo)
        oAccount.CurrentCash = oAccount.OpeningBalance
        oAccount.RealizedPL = 0
        ' With no positions left, equity returns to the opening balance.
        UpdateAccount(oAccount, True)
        Return True
    End Function

    ''' <summary>
    ''' The account's orders and positions leave the collections and the database.
    ''' </summary>
    Private Sub RemoveAccountTrades(ByVal sAccountName As String)
        ' Works on memory first, then clears the account's rows from the order and position tables
        ' with one call each.
        For Each oOrder As VTBase80.IOrder In mcolOpenOrders.OrdersByAccount(sAccountName)
            mcolOpenOrders.RemoveOrder(oOrder.OrderNumber)
        Next
        For Each oOrder As VTBase80.IOrder In mcolHistOrders.OrdersByAccount(sAccountName)
            mcolHistOrders.RemoveOrder(oOrder.OrderNumber)
        Next
        For Each oManager As VTBase80.IPositionManager In mcolOpenPositions.PositionsByAccount(sAccountName)
            mcolOpenPositions.RemovePosition(oManager)
        Next
        For Each oManager As VTBase80.IPositionManager In mcolHistPositions.PositionsByAccount(sAccountName)
            mcolHistPositions.RemovePosition(oManager)
        Next
        moOrderData.RemoveAllByAccount(sAccountName)
        moPositionData.RemoveAllByAccount(sAccountName)
    End Sub

    ''' <summary>
    ''' Removes the account together with its orders, positions, order support entry and trade
    ''' plans, and then tells the sinks.
    ''' </summary>
    Private Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.DeleteAccount
        Dim oAccount As VTBase80.IAccount = mcolAccounts.Account(sAccountName)

        If oAccount Is Nothing Then
            sError = TL("Account '%1' does not exist.", sAccountName)
            Return False
        End If

        RemoveAccountTrades(sAccountName)
        mcolAccounts.RemoveAccount(sAccountName)
        moAccountData.Remove(sAccountName)
        If moOrderSupport IsNot Nothing Then moOrderSupport.RemoveAccountSupport(sAccountName)
        If moTradePlanManager IsNot Nothing Then moTradePlanManager.RemovePlansByAccount(sAccountName)
        moNotifyManager.NotifyAccountEvent(Broker, VTBrokerageUtility80.CNotificationManager.enuAccountEvent.enuRemoved, oAccount)
        Return True
    End Function

    ''' <summary>
    ''' Tries every account and returns False if any delete failed, with the last reason in sError.
    ''' </summary>
    Private Function DeleteAllAccounts(ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.DeleteAllAccounts
        Dim bAll As Boolean = True

        For Each oAccount As VTBase80.IAccount In mcolAccounts.Accounts
            If Not DeleteAccount(oAccount.AccountName, sError) Then bAll = False
        Next
        Return bAll
    End Function

    ''' <summary>
    ''' When the collection accepts the name, every account is stored again, since the default flag
    ''' changes on both the old and the new default.
    ''' </summary>
    Private Function SetDefaultAccount(ByVal sAccountName As String) As Boolean Implements VTBase80.IBrokerClient.SetDefaultAccount
        If Not mcolAccounts.SetDefaultAccount(sAccountName) Then Return False
        For Each oAccount As VTBase80.IAccount In mcolAccounts.Accounts
            moAccountData.Update(oAccount)
        Next
        moNotifyManager.NotifyAccountEvent(Broker, VTBrokerageUtility80.CNotificationManager.enuAccountEvent.enuDefaultAccountChanged, mcolAccounts.Account(sAccountName))
        Return True
    End Function

    ''' <summary>
    ''' The commissions a new test account starts with: none.
    ''' </summary>
    Private Function InitializeCommissions() As VTBase80.ICommissions
        Return New VTUtility80.CCommissions
    End Function

#End Region

#Region " Windows and notifications "

    ''' <summary>
    ''' The client's broker window, made on first use with the client's collections; it follows
    ''' the client's events, and what the user asks for in it comes back through moNSManager's
    ''' handlers.
    ''' </summary>
    Private Function ManagerWindow() As VTBrokerageUI80.frmBrokerManager
        Dim nParent As Integer

        ' A window that was closed (disposed) is made again with the current collections.
        If moNSManager Is Nothing OrElse moNSManager.IsDisposed Then
            If moOTUtility IsNot Nothing Then nParent = moOTUtility.MainHandle()
            moNSManager = New VTBrokerageUI80.frmBrokerManager
            moNSManager.Text = TL("%1 Broker Manager", Name)
            moNSManager.Initialize(True, True, nParent)
            ' The window is given the client's collection objects themselves.
            moNSManager.AccountsAdded(mcolAccounts)
            moNSManager.OpenOrdersAdded(mcolOpenOrders)
            moNSManager.HistOrdersAdded(mcolHistOrders)
            moNSManager.OpenPositionsAdded(mcolOpenPositions)
            moNSManager.HistPositionsAdded(mcolHistPositions)
            ' The three handles are kept in masManagerHandles so CloseManagers can unadvise them.
            moNotifyManager.AdviseAccountEvents(Broker, moNSManager, masManagerHandles(0))
            moNotifyManager.AdviseOrderEvents(Broker, moNSManager, masManagerHandles(1))
            moNotifyManager.AdvisePositionEvents(Broker, moNSManager, masManagerHandles(2))
        End If
        Return moNSManager
    End Function

    Private Sub ShowAccountInfo() Implements VTBase80.IBrokerClient.ShowAccountInfo
        ' Each Show method opens the manager window on its page, making the window first if
        ' needed.
        ManagerWindow().ShowAccountInfo()
    End Sub

    Private Sub ShowPositionInfo() Implements VTBase80.IBrokerClient.ShowPositionInfo
        ManagerWindow().ShowPositionInfo()
    End Sub

    Private Sub ShowOrderInfo() Implements VTBase80.IBrokerClient.ShowOrderInfo
        ManagerWindow().ShowOrderInfo()
    End Sub

    ''' <summary>
    ''' The window in which the user confirms the order notifications of a paper account.
    ''' </summary>
    Private Sub ShowNotifications() Implements VTBase80.IBrokerClient.ShowNotifications
        ' The window is reused while it is open, and its title shows how many notifications are
        ' held.
        If moNotifyConfirm Is Nothing OrElse moNotifyConfirm.IsDisposed Then moNotifyConfirm = New VTBrokerageUI80.frmNotifyConfirm
        moNotifyConfirm.Text = TL("%1: %2 notifications", Name, mcolOpenNotifications.Count)
        moNotifyConfirm.Show()
    End Sub

    Private Sub CloseManagers() Implements VTBase80.IBrokerClient.CloseManagers
        ' The window's events are unadvised before it shuts down, and both fields are set to
        ' Nothing, so a second call finds nothing to close.
        If moNSManager IsNot Nothing Then
            moNotifyManager.UnadviseAccountEvents(Broker, masManagerHandles(0))
            moNotifyManager.UnadviseOrderEvents(Broker, masManagerHandles(1))
            moNotifyManager.UnadvisePositionEvents(Broker, masManagerHandles(2))
            moNSManager.Shutdown()
            moNSManager = Nothing
        End If
        If moNotifyConfirm IsNot Nothing Then
            moNotifyConfirm.Close()
            moNotifyConfirm = Nothing
        End If
    End Sub

    ''' <summary>
    ''' A paper account has no broker settings.
    ''' </summary>
    Private Function EditSettings() As Boolean Implements VTBase80.IBrokerClient.EditSettings
        Return False
    End Function

    Private Sub AddOpenConfirmation(ByVal oOrder As VTBase80.IOrder)
        ' Keyed by order number.
        mcolOpenConfirmations.AddOrder(oOrder.OrderNumber, oOrder)
    End Sub

    Private Sub AddOpenNotification(ByVal oNotification As VTBase80.IOrderNotification) Implements VTBase80.IBrokerClient.AddOpenNotification
        mcolOpenNotifications.Add(oNotification)
    End Sub

    Private Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType) Implements VTBase80.IBrokerClient.ClearOpenNotifications
        ' A notification is dropped only when all five values match; texts compare
        ' case-insensitively.
        mcolOpenNotifications.RemoveAll(Function(oNotification) StrComp(oNotification.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso StrComp(oNotification.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                                                                 StrComp(oNotification.Country, sCountry, CompareMethod.Text) = 0 AndAlso StrComp(oNotification.Exchange, sExchange, CompareMethod.Text) = 0 AndAlso oNotification.SymbolType = nSymbolType)
    End Sub

    Private Sub AdviseBrokerEvents(ByVal oNotify As VTBase80.IBrokerEventsNotify, ByRef sHandle As String) Implements VTBase80.IBrokerClient.AdviseBrokerEvents
        ' The Advise and Unadvise methods pass sinks and handles to the notification manager under
        ' this client's broker name.
        moNotifyManager.AdviseBrokerEvents(Broker, oNotify, sHandle)
    End Sub

    Private Sub UnadviseBrokerEvents(ByVal sHandle As String) Implements VTBase80.IBrokerClient.UnadviseBrokerEvents
        moNotifyManager.UnadviseBrokerEvents(Broker, sHandle)
    End Sub

    Private Sub AdviseAccountEvents(ByVal oNotify As VTBase80.IAccountEventsNotify, ByRef sHandle As String) Implements VTBase80.IBrokerClient.AdviseAccountEvents
        moNotifyManager.AdviseAccountEvents(Broker, oNotify, sHandle)
    End Sub

    Private Sub UnadviseAccountEvents(ByVal sHandle As String) Implements VTBase80.IBrokerClient.UnadviseAccountEvents
        moNotifyManager.UnadviseAccountEvents(Broker, sHandle)
    End Sub

    Private Sub AdviseOrderEvents(ByVal oNotify As VTBase80.IOrderEventsNotify, ByRef sHandle As String) Implements VTBase80.IBrokerClient.AdviseOrderEvents
        moNotifyManager.AdviseOrderEvents(Broker, oNotify, sHandle)
    End Sub

    Private Sub UnadviseOrderEvents(ByVal sHandle As String) Implements VTBase80.IBrokerClient.UnadviseOrderEvents
        moNotifyManager.UnadviseOrderEvents(Broker, sHandle)
    End Sub

    Private Sub AdviseOrderNotificationEvents(ByVal oNotify As VTBase80.IOrderNotificationEventsNotify, ByRef sHandle As String) Implements VTBase80.IBrokerClient.AdviseOrderNotificationEvents
        moNotifyManager.AdviseOrderNotificationEvents(Broker, oNotify, sHandle)
    End Sub

    Private Sub UnadviseOrderNotificationEvents(ByVal sHandle As String) Implements VTBase80.IBrokerClient.UnadviseOrderNotificationEvents
        moNotifyManager.UnadviseOrderNotificationEvents(Broker, sHandle)
    End Sub

    Private Sub AdvisePositionEvents(ByVal oNotify As VTBase80.IPositionEventsNotify, ByRef sHandle As String) Implements VTBase80.IBrokerClient.AdvisePositionEvents
        moNotifyManager.AdvisePositionEvents(Broker, oNotify, sHandle)
    End Sub

    Private Sub UnadvisePositionEvents(ByVal sHandle As String) Implements VTBase80.IBrokerClient.UnadvisePositionEvents
        moNotifyManager.UnadvisePositionEvents(Broker, sHandle)
    End Sub

#End Region

#Region " Prices and trade plans "

    ''' <summary>
    ''' Trades of a symbol (from the data manager): the open orders on it are filled at the
    ''' first trade that reaches them.
    ''' </summary>
    Private Sub NotifyTrades(ByVal oRTData As VTBase80.IOTRTData, ByRef afTicks() As Single, ByRef adTimes() As Date) Implements VTBase80.IOTDataNotifyTicks.NotifyTrades
        Dim dPrice As Double

        ' Ignored while disconnected or when no ticks come.
        If Not mbConnected OrElse afTicks Is Nothing Then Exit Sub
        For Each oOrder As VTBase80.IOrder In mcolOpenOrders.Orders
            ' Orders match the tick's instrument by symbol, country and type; the exchange is not
            ' compared.
            If StrComp(oOrder.Symbol, oRTData.Symbol, CompareMethod.Text) = 0 AndAlso StrComp(oOrder.Country, oRTData.Country, CompareMethod.Text) = 0 AndAlso oOrder.SymbolType = oRTData.SymbolType Then
                ' Ticks are tried in order, each as a bar with all four prices equal. The first
                ' tick that reaches the order fills it, at that tick's time.
                For nTick As Integer = 0 To afTicks.Length - 1
                    If FillPrice(oOrder, afTicks(nTick), afTicks(nTick), afTicks(nTick), afTicks(nTick), dPrice) Then
                        ' No bar is given: -1 leaves BarExecutedDate unset, and Nothing gives no
                        ' profit data for the commission.
                        ExecuteOrder(oOrder, dPrice, adTimes(nTick), Nothing, -1)
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' A vote on a symbol (its data changed): its orders and positions are processed.
    ''' </summary>
    Private Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As VTBase80.enuSignals, ByVal nPrevSignalEnum As VTBase80.enuSignals) Implements VTBase80.INSAnalyzeNotify.NotifyVote
        ' Ignored while disconnected; the vote's signals themselves are not used.
        If mbConnected Then ProcessSymbolPortfolio(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
    End Sub

    ''' <summary>
    ''' Pattern notices are not used.
    ''' </summary>
    Private Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef tPatternInfo() As VTBase80.TypePatternInfo) Implements VTBase80.INSAnalyzeNotify.NotifyPattern
    End Sub

    ''' <summary>
    ''' Throttle notices are not used.
    ''' </summary>
    Private Sub NotifyThrottle() Implements VTBase80.INSAnalyzeNotify.NotifyThrottle
    End Sub

    ''' <summary>
    ''' The open orders on the symbol (or on options of it) are tried against its data, and the
    ''' positions on it valued at its last price.
    ''' </summary>
    Private Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) Implements VTBase80.IBrokerClient.ProcessSymbolPortfolio
        Dim oDP As VTBase80.CNSDPBase

        For Each oOrder As VTBase80.IOrder In mcolOpenOrders.Orders
            ' Orders match on their underlyer, so orders on options of the symbol are processed
            ' too.
            If StrComp(oOrder.UnderlyerSymbol, sSymbol, CompareMethod.Text) = 0 AndAlso StrComp(oOrder.UnderlyerCountry, sCountry, CompareMethod.Text) = 0 AndAlso _
               StrComp(oOrder.UnderlyerExchange, sExchange, CompareMethod.Text) = 0 AndAlso oOrder.UnderlyerSymbolType = nSymbolType Then
                ' Each order's data uses the order's own periodicity and compression; nPeriodicity
                ' and nCompression are not used here.
                oDP = moDataManager.GetDP(sSymbol, sCountry, sExchange, nSymbolType, oOrder.Periodicity, oOrder.Compression)
                ProcessOrder(oOrder, oDP, If(oDP Is Nothing OrElse oDP.NumRec <= 0, ERR_NO_DATA, ERR_NONE), Now)
            End If
        Next
        ' Positions on the symbol are revalued even when no order filled.
        UpdatePositionsPL(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    Private Sub ProcessEntirePortfolio(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) Implements VTBase80.IBrokerClient.ProcessEntirePortfolio
        ' colDone holds "symbol;country;exchange;type" keys, so each underlyer is processed once,
        ' whether it has orders, positions or both. Example: two orders and a position on one
        ' stock give one call.
        Dim colDone As New List(Of String)
        Dim sKey As String

        For Each oOrder As VTBase80.IOrder In mcolOpenOrders.Orders
            sKey = String.Join(";", oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, CInt(oOrder.UnderlyerSymbolType))
            If Not colDone.Contains(sKey) Then
                colDone.Add(sKey)
                ProcessSymbolPortfolio(oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType, nPeriodicity, nCompression)
            End If
        Next
        ' Positions without open orders are revalued through the same call.
        For Each oManager As VTBase80.IPositionManager In mcolOpenPositions.Positions
            sKey = String.Join(";", oManager.Symbol, oManager.Country, oManager.Exchange, CInt(oManager.SymbolType))
            If Not colDone.Contains(sKey) Then
                colDone.Add(sKey)
                ProcessSymbolPortfolio(oManager.Symbol, oManager.Country, oManager.Exchange, oManager.SymbolType, nPeriodicity, nCompression)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Any trade plan can be traded on paper.
    ''' </summary>
    Private Function ValidateTradePlan(ByVal oTradePlan As VTBase80.ITradePlan, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.ValidateTradePlan
        Return True
    End Function

    Private Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType) As String Implements VTBase80.IBrokerClient.GetBrokerSymbol
        ' Paper uses the program's own symbols unchanged.
        Return sSymbol
    End Function

    ''' <summary>
    ''' The program mode the client was made for; the Simulation client also the simulation mode.
    ''' </summary>
    Private Function SupportedMode(ByVal nMode As VTBase80.enuMode) As Boolean Implements VTBase80.IBrokerClient.SupportedMode
        ' Simulation mode is supported only by a client made with bSimulation. Any other mode must
        ' equal the client's mode, where a mode of 0 counts as REAL_MODE.
        If nMode = VTBase80.enuMode.SIMULATION_MODE Then Return mbSimulation
        Return nMode = If(mnMode = 0, VTBase80.enuMode.REAL_MODE, mnMode)
    End Function

#End Region

#Region " Properties "

    ''' <summary>
    ''' The same name answers the broker client and both notification interfaces.
    ''' </summary>
    Private ReadOnly Property Name() As String Implements VTBase80.IBrokerClient.Name, VTBase80.IOTDataNotifyTicks.Name, VTBase80.INSAnalyzeNotify.Name
        Get
            Return msName
        End Get
    End Property

    ''' <summary>
    ''' Each paper client is a broker of its own, under its name in the broker list.
    ''' </summary>
    Private ReadOnly Property Broker() As String Implements VTBase80.IBrokerClient.Broker
        Get
            Return msName
        End Get
    End Property

    Private ReadOnly Property PaperBased() As Boolean Implements VTBase80.IBrokerClient.PaperBased
        Get
            Return True
        End Get
    End Property

    Private ReadOnly Property AllowNaked() As Boolean Implements VTBase80.IBrokerClient.AllowNaked
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property Connected() As Boolean Implements VTBase80.IBrokerClient.Connected
        Get
            Return mbConnected
        End Get
    End Property

    Private ReadOnly Property DefaultAccount() As VTBase80.IAccount Implements VTBase80.IBrokerClient.DefaultAccount
        Get
            Return mcolAccounts.DefaultAccount
        End Get
    End Property

    Private ReadOnly Property AccountCollection() As VTBase80.IAccountCollection Implements VTBase80.IBrokerClient.AccountCollection
        Get
            Return mcolAccounts
        End Get
    End Property

    Private ReadOnly Property OpenConfirmationCollection() As VTBase80.IOrderCollection Implements VTBase80.IBrokerClient.OpenConfirmationCollection
        Get
            Return mcolOpenConfirmations
        End Get
    End Property

    Private ReadOnly Property OpenOrderCollection() As VTBase80.IOrderCollection Implements VTBase80.IBrokerClient.OpenOrderCollection
        Get
            Return mcolOpenOrders
        End Get
    End Property

    Private ReadOnly Property HistConfirmationCollection() As VTBase80.IOrderCollection Implements VTBase80.IBrokerClient.HistConfirmationCollection
        Get
            Return mcolHistConfirmations
        End Get
    End Property

    Private ReadOnly Property HistOrderCollection() As VTBase80.IOrderCollection Implements VTBase80.IBrokerClient.HistOrderCollection
        Get
            Return mcolHistOrders
        End Get
    End Property

    Private ReadOnly Property OpenPositionCollection() As VTBase80.IPositionCollection Implements VTBase80.IBrokerClient.OpenPositionCollection
        Get
            Return mcolOpenPositions
        End Get
    End Property

    Private ReadOnly Property HistPositionCollection() As VTBase80.IPositionHistCollection Implements VTBase80.IBrokerClient.HistPositionCollection
        Get
            Return mcolHistPositions
        End Get
    End Property

    Private ReadOnly Property TradePlanManager() As VTBase80.ITradePlanManager Implements VTBase80.IBrokerClient.TradePlanManager
        Get
            Return moTradePlanManager
        End Get
    End Property

    Private ReadOnly Property Country() As String Implements VTBase80.IBrokerClient.Country
        Get
            Return PAPER_COUNTRY
        End Get
    End Property

    Private ReadOnly Property UserID() As String Implements VTBase80.IBrokerClient.UserID
        Get
            Return msUserID
        End Get
    End Property

    Private ReadOnly Property Password() As String Implements VTBase80.IBrokerClient.Password
        Get
            Return msPassword
        End Get
    End Property

    Private ReadOnly Property Timeout() As Integer Implements VTBase80.IBrokerClient.Timeout
        Get
            Return mnTimeout
        End Get
    End Property

    Private ReadOnly Property Host() As String Implements VTBase80.IBrokerClient.Host
        Get
            Return msHost
        End Get
    End Property

    Private ReadOnly Property Port() As Integer Implements VTBase80.IBrokerClient.Port
        Get
            Return mnPort
        End Get
    End Property

    Private ReadOnly Property ClientID() As Integer Implements VTBase80.IBrokerClient.ClientID
        Get
            Return mnClientID
        End Get
    End Property

    Private ReadOnly Property UsesSeperateHost() As Boolean Implements VTBase80.IBrokerClient.UsesSeperateHost
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property UsesForexTranslation() As Boolean Implements VTBase80.IBrokerClient.UsesForexTranslation
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property MaxLeverage() As Single Implements VTBase80.IBrokerClient.MaxLeverage
        Get
            Return mfMaxLeverage
        End Get
    End Property

    Private ReadOnly Property ForexSpotCode() As String Implements VTBase80.IBrokerClient.ForexSpotCode
        Get
            Return msForexSpotCode
        End Get
    End Property

    Private ReadOnly Property ForexContributor() As String Implements VTBase80.IBrokerClient.ForexContributor
        Get
            Return msForexContributor
        End Get
    End Property

#End Region

    Private Sub Dispose() Implements IDisposable.Dispose
        ' Disconnect ends the subscriptions and closes the windows. CloseManagers then runs again
        ' for a client that was never connected, and the trade plan manager is disposed last.
        Disconnect()
        CloseManagers()
        If moTradePlanManager IsNot Nothing Then moTradePlanManager.Dispose()
        moTradePlanManager = Nothing
    End Sub

End Class
