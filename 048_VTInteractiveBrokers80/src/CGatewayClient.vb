' Connects to a broker's order gateway over TCP, logs on with a tab-separated LOGIN line and,
' still on the caller's thread, reads the account and position snapshot up to END. After that, a
' background thread passes every later line to HandleLine. HandleLine works under moLock and sends
' each line to a handler that updates the in-memory account, order and position collections and
' raises notifications through the shared notification manager. PlaceOrder, ReplaceOrder and
' CancelOrder write through Send, which uses the same lock. A new order is kept under its token
' until an ACK re-keys it under the gateway's order number. Subclasses supply only Broker and
' DefaultHost, and Connect must succeed before anything is sent, because Send writes to the writer
' that Connect creates.
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' A broker client that trades through the broker's order gateway over TCP (host and port of
''' the connection, with a client id). It speaks tab-separated text lines:
''' <list type="bullet">
''' <item>to the gateway: LOGIN clientid user password; ORDER token account symbol action type
''' tif quantity limit stop; REPLACE order quantity limit stop; CANCEL order; LOGOUT;</item>
''' <item>from the gateway: OK or DENIED reason (to LOGIN), then ACCOUNT name cash equity buyingpower
''' and POSITION account symbol quantity price for what the account holds, END; later ACK token
''' order, FILL order quantity price, CANCELED order, REPLACED order, REJECTED token-or-order reason.</item>
''' </list>
''' It keeps the accounts, orders and positions the gateway reports, updates positions from
''' fills and tells the program through the shared notification manager.
''' </summary>
Public MustInherit Class CGatewayClient
    Implements IBrokerClient

    ''' <summary>
    ''' Fields are joined and split on a tab with no quoting, so each field value is taken to be the
    ''' text between two tabs.
    ''' </summary>
    Private Const FIELD_SEPARATOR As Char = ControlChars.Tab

    Protected moDataManager As IDataManager
    Protected moAnalyzeManager As IAnalyzeManager
    Protected moOTUtility As IOTUtility
    Protected moSWLiveTradeServer As CSWLiveTradeServerAPI
    Protected moNotifyManager As CNotificationManager
    Protected moBrokerageDB As dao.Database
    Protected moThreadSynch As frmThreadSynch

    Private moTradePlanManager As ITradePlanManager
    ''' <summary>
    ''' Connect replaces the account and open-position collections with fresh ones each time, while
    ''' the order, history and confirmation collections carry over from one connection to the next.
    ''' </summary>
    Private mcolAccounts As IAccountCollection = New CAccountCollection
    Private mcolOpenOrders As IOrderCollection = New COrderCollection
    Private mcolHistOrders As IOrderCollection = New COrderCollection
    Private mcolOpenConfirmations As IOrderCollection = New COrderCollection
    Private mcolHistConfirmations As IOrderCollection = New COrderCollection
    Private mcolOpenPositions As IPositionCollection = New CPositionCollection
    Private mcolHistPositions As IPositionHistCollection = New CPositionHistCollection
    ''' <summary>
    ''' Only AddOpenNotification and ClearOpenNotifications touch this list.
    ''' </summary>
    Private mcolNotifications As New List(Of IOrderNotification)
    ''' <summary>
    ''' Nothing until the first successful Connect, which builds it from the accounts the gateway
    ''' reported at login.
    ''' </summary>
    Private moOrderSupport As IOrderSupport
    Private moManagerWindow As frmBrokerManager

    Private moClient As TcpClient
    Private moReader As StreamReader
    Private moWriter As StreamWriter
    ''' <summary>
    ''' The thread runs ReadLoop for as long as the connection lasts; it is a background thread, so
    ''' it does not keep the process alive.
    ''' </summary>
    Private moReaderThread As Thread
    ''' <summary>
    ''' Set only after the login and the portfolio snapshot succeed; the order methods refuse work
    ''' while it is False.
    ''' </summary>
    Private mbConnected As Boolean
    ''' <summary>
    ''' Raised by one for each PlaceOrder and never reset, so tokens stay unique across reconnects
    ''' for the life of this object.
    ''' </summary>
    Private mnNextToken As Integer
    ''' <summary>
    ''' Serialises writes to the socket and the handling of gateway lines; because PlaceOrder holds
    ''' it across adding the order and sending it, the reader thread cannot handle that token's ACK
    ''' before the order is in the open collection.
    ''' </summary>
    Private ReadOnly moLock As New Object

    Private msName As String = ""
    Private msUserID As String = ""
    Private msPassword As String = ""
    Private msHost As String = ""
    Private mnPort As Integer
    Private mnClientID As Integer
    ''' <summary>
    ''' Seconds; Connect replaces zero or a negative value with 60.
    ''' </summary>
    Private mnTimeout As Integer = 60
    Private mfMaxLeverage As Single
    Private msForexSpotCode As String = ""
    Private msForexContributor As String = ""

    Protected Sub New(ByVal oDataManager As IDataManager, ByVal oAnalyzeManager As IAnalyzeManager, ByVal oOTUtility As IOTUtility, ByVal oSWLiveTradeServer As CSWLiveTradeServerAPI, ByVal oNotifyManager As CNotificationManager, ByVal oBrokerageDB As dao.Database, ByVal oThreadSynch As frmThreadSynch)
        moDataManager = oDataManager
        moAnalyzeManager = oAnalyzeManager
        moOTUtility = oOTUtility
        moSWLiveTradeServer = oSWLiveTradeServer
        moNotifyManager = oNotifyManager
        moBrokerageDB = oBrokerageDB
        moThreadSynch = oThreadSynch
        ' Each client owns its own trade plan manager, which is given this client and is disposed
        ' in Dispose.
        moTradePlanManager = New CTradePlanManager(Me, oDataManager, oAnalyzeManager, oOTUtility, oSWLiveTradeServer, oThreadSynch, oBrokerageDB)
    End Sub

    ''' <summary>
    ''' The broker's key (the client's name in the broker list).
    ''' </summary>
    Public MustOverride ReadOnly Property Broker() As String Implements IBrokerClient.Broker

    ''' <summary>
    ''' The gateway's address when the connection gives no host.
    ''' </summary>
    Protected MustOverride ReadOnly Property DefaultHost() As String

#Region " Connection "

    ''' <summary>
    ''' Connects to the gateway and logs on. False, with the reason in sError, when it cannot be
    ''' reached within the timeout or refuses the login.
    ''' </summary>
    Public Function Connect(ByVal sUserID As String, ByVal sPassword As String, ByVal sBrokerName As String, ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer, ByVal nTimeout As Integer, ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String, ByRef sError As String) As Boolean Implements IBrokerClient.Connect
        Dim sReply As String

        ' Reconnecting first drops the current session, which sends LOGOUT and raises the
        ' disconnected event.
        If mbConnected Then Disconnect()
        ' An empty broker name falls back to the Broker key, and an empty host falls back to the
        ' subclass's DefaultHost.
        msName = If(String.IsNullOrEmpty(sBrokerName), Broker, sBrokerName)
        msUserID = sUserID
        msPassword = sPassword
        msHost = If(String.IsNullOrEmpty(sHost), DefaultHost, sHost)
        mnPort = nPort
        mnClientID = nClientID
        ' The timeout is in seconds and is multiplied by 1000 for Wait; for example, 30 gives
        ' 30000 ms, and 0 gives 60 s.
        mnTimeout = If(nTimeout > 0, nTimeout, 60)
        mfMaxLeverage = fMaxLeverage
        msForexSpotCode = sForexSpotCode
        msForexContributor = sForexContributor

        Try
            moClient = New TcpClient
            ' Wait returns False when the connection is not made in time, and the socket is then
            ' closed. A connection that fails quickly makes Wait throw an AggregateException,
            ' which the Catch below handles.
            If Not moClient.ConnectAsync(msHost, mnPort).Wait(mnTimeout * 1000) Then
                CloseSocket()
                sError = TL("The %1 gateway at %2:%3 did not answer.", Broker, msHost, mnPort)
                Return False
            End If
            moReader = New StreamReader(moClient.GetStream())
            moWriter = New StreamWriter(moClient.GetStream())
            ' With AutoFlush on, each WriteLine reaches the socket at once, with no separate
            ' Flush.
            moWriter.AutoFlush = True
            ' For example, client id 7 sends "LOGIN", "7", the user and the password, separated by
            ' tabs.
            Send("LOGIN", mnClientID.ToString(), msUserID, msPassword)
            ' Blocks until the gateway answers or closes the connection; the reader thread has not
            ' started yet, so nothing else reads the stream.
            sReply = moReader.ReadLine()
            If sReply Is Nothing OrElse Not sReply.StartsWith("OK") Then
                CloseSocket()
                ' Strips the "DENIED" field and its tab, so a reply of DENIED followed by "bad
                ' password" shows only "bad password"; a closed connection shows an empty reason.
                sError = TL("The %1 gateway refused the login: %2", Broker, If(sReply, "").Replace("DENIED" & FIELD_SEPARATOR, ""))
                Return False
            End If
            ' The snapshot handlers run here on the caller's thread, before mbConnected is set.
            ' Errors other than the three types caught below, such as a FormatException from
            ' Number, pass out of Connect.
            ReadPortfolio()
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is AggregateException
            CloseSocket()
            sError = TL("The %1 gateway at %2:%3 could not be reached: %4", Broker, msHost, mnPort, ex.GetBaseException().Message)
            Return False
        End Try

        ' Built from the accounts just read, so an account the gateway reports later is not added
        ' to the order support until the next Connect.
        moOrderSupport = BuildOrderSupport()
        mbConnected = True
        ' The reader thread starts only now, so every line after END is handled on that thread.
        moReaderThread = New Thread(AddressOf ReadLoop)
        moReaderThread.IsBackground = True
        moReaderThread.Start()
        CLogUtils.LogIt(String.Format("{0}: connected to {1}:{2}.", Broker, msHost, mnPort), CLogUtils.enuLogFrequency.CriticalInfo)
        moNotifyManager.NotifyBrokerEvent(Broker, msName, CNotificationManager.enuBrokerEvent.enuConnected, True)
        moNotifyManager.NotifyBrokerEvent(Broker, msName, CNotificationManager.enuBrokerEvent.enuLogon, True)
        Return True
    End Function

    Public Function Disconnect() As Boolean Implements IBrokerClient.Disconnect
        ' Remembers the state so the disconnected event is raised only once: ReadLoop also calls
        ' Disconnect, but by then it finds mbConnected False.
        Dim bWasConnected As Boolean = mbConnected

        ' Cleared before the socket closes, so that when the reader thread's read fails it does
        ' not call Disconnect a second time.
        mbConnected = False
        If moWriter IsNot Nothing Then
            Try
                ' LOGOUT is sent on a best-effort basis: an IOException is ignored, because the
                ' socket is closed next anyway.
                Send("LOGOUT")
            Catch ex As IOException
            End Try
        End If
        CloseSocket()
        If bWasConnected Then moNotifyManager.NotifyBrokerEvent(Broker, msName, CNotificationManager.enuBrokerEvent.enuDisconnected, True)
        Return True
    End Function

    Private Sub CloseSocket()
        ' Closing the TcpClient also closes its stream, which ends the reader thread's ReadLine
        ' with Nothing or an exception.
        If moClient IsNot Nothing Then moClient.Close()
        moClient = Nothing
        moReader = Nothing
        moWriter = Nothing
    End Sub

    ''' <summary>
    ''' The accounts and positions the gateway sends after the login, up to END.
    ''' </summary>
    Private Sub ReadPortfolio()
        Dim sLine As String

        ' Fresh collections mean that accounts and positions the gateway no longer reports
        ' disappear on reconnect.
        mcolAccounts = New CAccountCollection
        mcolOpenPositions = New CPositionCollection
        Do
            sLine = moReader.ReadLine()
            ' Stops at END or at a closed stream; every other line goes through HandleLine, so an
            ' order message that arrives before END is processed too.
            If sLine Is Nothing OrElse sLine = "END" Then Exit Do
            HandleLine(sLine)
        Loop
    End Sub

    Private Sub ReadLoop()
        ' A local copy, so CloseSocket setting moReader to Nothing does not touch the loop; the
        ' loop ends through the closed stream instead.
        Dim oReader As StreamReader = moReader
        Dim sLine As String

        Try
            Do
                sLine = oReader.ReadLine()
                ' Nothing means the gateway closed the connection.
                If sLine Is Nothing Then Exit Do
                HandleLine(sLine)
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
        End Try
        ' After the gateway closes the connection this raises the disconnected event; after a
        ' local Disconnect, mbConnected is already False and nothing more happens.
        If mbConnected Then Disconnect()
    End Sub

    ''' <summary>
    ''' Needs an open connection, because moWriter is Nothing before Connect and after CloseSocket;
    ''' the lock keeps lines from the UI and reader threads from interleaving.
    ''' </summary>
    Private Sub Send(ByVal ParamArray asFields() As String)
        SyncLock moLock
            moWriter.WriteLine(String.Join(FIELD_SEPARATOR, asFields))
        End SyncLock
    End Sub

#End Region

#Region " Gateway messages "

    Private Sub HandleLine(ByVal sLine As String)
        ' The first field picks the handler; a message type not listed in the Select Case is
        ' ignored.
        Dim asFields() As String = sLine.Split(FIELD_SEPARATOR)

        ' Handlers run one at a time and never while PlaceOrder is adding and sending an order.
        SyncLock moLock
            Select Case asFields(0)
                Case "ACCOUNT" : OnAccount(asFields(1), Number(asFields(2)), Number(asFields(3)), Number(asFields(4)))
                ' Quantities become Single through CSng and prices stay Double; a missing field
                ' raises IndexOutOfRangeException, and a field that is not a number raises
                ' FormatException.
                Case "POSITION" : OnPosition(asFields(1), asFields(2), CSng(Number(asFields(3))), Number(asFields(4)))
                Case "ACK" : OnAck(asFields(1), asFields(2))
                Case "FILL" : OnFill(asFields(1), CSng(Number(asFields(2))), Number(asFields(3)))
                Case "CANCELED" : OnDone(asFields(1), IOrder.enuOrderEvent.enuOrderCanceled, "")
                Case "REPLACED" : OnReplaced(asFields(1))
                ' The reason is optional, so a REJECTED line with only a key gives an empty
                ' reason.
                Case "REJECTED" : OnDone(asFields(1), IOrder.enuOrderEvent.enuOrderRejected, If(asFields.Length > 2, asFields(2), ""))
            End Select
        End SyncLock
    End Sub

    Private Shared Function Number(ByVal sValue As String) As Double
        ' Parses with the invariant culture, so "1.5" reads the same whatever the machine's
        ' locale.
        Return Double.Parse(sValue, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Formats with the invariant culture, so values sent to the gateway use the same notation that
    ''' Number reads.
    ''' </summary>
    Private Shared Function Text(ByVal dValue As Double) As String
        Return dValue.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Sub OnAccount(ByVal sName As String, ByVal dCash As Double, ByVal dEquity As Double, ByVal dBuyingPower As Double)
        ' Accounts are keyed by name, and a new account uses its name as its account number as
        ' well.
        Dim oAccount As IAccount = mcolAccounts.Account(sName)
        Dim bNew As Boolean = (oAccount Is Nothing)

        If bNew Then
            oAccount = New CAccount
            oAccount.AccountName = sName
            oAccount.AccountNumber = sName
            ' The first account the gateway reports becomes the default account.
            oAccount.DefaultAccount = (mcolAccounts.NumAccounts = 0)
            mcolAccounts.AddAccount(sName, oAccount)
        End If
        oAccount.CurrentCash = dCash
        oAccount.CurrentEquity = dEquity
        oAccount.CurrentBP = dBuyingPower
        oAccount.Loaded = True
        ' A first report raises Added and each later report raises Updated.
        moNotifyManager.NotifyAccountEvent(Broker, If(bNew, CNotificationManager.enuAccountEvent.enuAdded, CNotificationManager.enuAccountEvent.enuUpdated), oAccount)
    End Sub

    ''' <summary>
    ''' A holding the gateway reports: the sub-position takes its quantity and price.
    ''' </summary>
    Private Sub OnPosition(ByVal sAccount As String, ByVal sSymbol As String, ByVal fQuantity As Single, ByVal dPrice As Double)
        Dim oPosition As IPosition = SubPosition(sAccount, sSymbol)

        ' The snapshot sets the quantity outright rather than adding to it, and both the entry
        ' price and the last price take the reported price.
        oPosition.AggregateQuantity = fQuantity
        oPosition.CloseableQuantity = fQuantity
        oPosition.EntryPrice = dPrice
        oPosition.LastPrice = dPrice
        moNotifyManager.NotifyPositionEvent(Broker, CNotificationManager.enuPositionEvent.enuUpdated, oPosition)
    End Sub

    ''' <summary>
    ''' The gateway took the order: it is known from now on by the gateway's number.
    ''' </summary>
    Private Sub OnAck(ByVal sToken As String, ByVal sOrderNumber As String)
        ' An unknown token is ignored.
        Dim oOrder As IOrder = mcolOpenOrders.OrderByToken(sToken)

        If oOrder Is Nothing Then Exit Sub
        ' The order is removed under its old number, which PlaceOrder set to the token, and added
        ' under the gateway's number, so that later FILL, CANCELED and REPLACED lines, which carry
        ' that number, find it.
        mcolOpenOrders.RemoveOrder(oOrder.OrderNumber)
        oOrder.OrderNumber = sOrderNumber
        oOrder.Acknowledged = True
        oOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderAcknowleged
        mcolOpenOrders.AddOrder(sOrderNumber, oOrder)
        moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuAcknowledged, oOrder)
    End Sub

    ''' <summary>
    ''' A fill: the order's filled quantity grows and the position changes; a fully filled order
    ''' moves to the order history.
    ''' </summary>
    Private Sub OnFill(ByVal sOrderNumber As String, ByVal fQuantity As Single, ByVal dPrice As Double)
        ' An unknown order number is ignored, and the position is left unchanged.
        Dim oOrder As IOrder = mcolOpenOrders.Order(sOrderNumber)
        Dim oPosition As IPosition
        Dim oManager As IPositionManager
        Dim fSigned As Single

        If oOrder Is Nothing Then Exit Sub
        oOrder.QuantityFilledLast = fQuantity
        oOrder.QuantityFilled += fQuantity
        ' For example, an order for 100 filled by 30 and then 70 shows 70 remaining, then 0.
        oOrder.QuantityRemaining = oOrder.Quantity - oOrder.QuantityFilled
        oOrder.ExecutionPrice = dPrice
        oOrder.ExecutionDate = Now
        oOrder.LastPrice = dPrice

        oPosition = SubPosition(oOrder.AccountName, oOrder.Symbol)
        ' Buy and Cover add to the position and every other action subtracts; for example, a sell
        ' of 40 gives -40.
        fSigned = If(oOrder.OrderAction = IOrder.enuOrderAction.enuBuy OrElse oOrder.OrderAction = IOrder.enuOrderAction.enuCover, fQuantity, -fQuantity)
        ' A flat position starts afresh, with the fill's date and price as its entry.
        If oPosition.AggregateQuantity = 0 Then
            oPosition.EntryDate = Now
            oPosition.EntryPrice = dPrice
        ElseIf Math.Sign(oPosition.AggregateQuantity) = Math.Sign(fSigned) Then
            ' A fill on the same side averages the entry price by quantity; for example, 100 held
            ' at 10 plus 50 bought at 13 gives (1000 + 650) / 150 = 11.
            oPosition.EntryPrice = (oPosition.EntryPrice * Math.Abs(oPosition.AggregateQuantity) + dPrice * fQuantity) / (Math.Abs(oPosition.AggregateQuantity) + fQuantity)
        Else
            ' A fill against the position realises profit only on the part that was held; for
            ' example, long 100 at 10, selling 40 at 12 gives (12 - 10) × 40 × 1 = 80, and short
            ' 50 at 20, covering 20 at 18 gives (18 - 20) × 20 × (-1) = 40.
            oPosition.RealizedPL += (dPrice - oPosition.EntryPrice) * Math.Min(fQuantity, Math.Abs(oPosition.AggregateQuantity)) * Math.Sign(oPosition.AggregateQuantity)
            oPosition.ExitDate = Now
            oPosition.ExitPrice = dPrice
        End If
        oPosition.AggregateQuantity += fSigned
        ' The closeable quantity always mirrors the aggregate quantity after a fill.
        oPosition.CloseableQuantity = oPosition.AggregateQuantity
        oPosition.LastPrice = dPrice
        CBrokerUtils.AddPositionTransaction(oPosition, oOrder)

        ' The sub-position's manager decides the outcome: while CBrokerUtils.IsPositionActive
        ' holds, listeners get Updated; otherwise the manager moves to the history and listeners
        ' get Removed.
        oManager = mcolOpenPositions.Position(oPosition.ManagerID)
        If CBrokerUtils.IsPositionActive(oManager) Then
            moNotifyManager.NotifyPositionEvent(Broker, CNotificationManager.enuPositionEvent.enuUpdated, oPosition)
        Else
            CBrokerUtils.AddHistPosition(oManager, mcolHistPositions, Nothing)
            mcolOpenPositions.RemovePosition(oManager)
            moNotifyManager.NotifyPositionEvent(Broker, CNotificationManager.enuPositionEvent.enuRemoved, oPosition)
        End If

        ' Zero or less remaining marks the order executed and moves it to the history; any other
        ' fill leaves it open as executing.
        If oOrder.QuantityRemaining <= 0 Then
            oOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderExecuted
            MoveToHistory(oOrder)
            moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuExecuted, oOrder)
            moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuHistoryAdded, oOrder)
        Else
            oOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderExecuting
            moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuExecuting, oOrder)
        End If
    End Sub

    Private Sub OnReplaced(ByVal sOrderNumber As String)
        Dim oOrder As IOrder = mcolOpenOrders.Order(sOrderNumber)

        If oOrder Is Nothing Then Exit Sub
        ' Only the order's event changes here, because ReplaceOrder already changed the quantity
        ' and prices when it sent the request.
        oOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderReplacePlaced
        moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuReplacePlaced, oOrder)
    End Sub

    ''' <summary>
    ''' A cancelled or rejected order (found by number or, before its acknowledgement, by token)
    ''' moves to the history with the gateway's reason.
    ''' </summary>
    Private Sub OnDone(ByVal sKey As String, ByVal nEvent As IOrder.enuOrderEvent, ByVal sReason As String)
        ' The key is tried as an order number first and then as a token, since a REJECTED line may
        ' carry either.
        Dim oOrder As IOrder = mcolOpenOrders.Order(sKey)

        If oOrder Is Nothing Then oOrder = mcolOpenOrders.OrderByToken(sKey)
        If oOrder Is Nothing Then Exit Sub
        oOrder.OrderEvent = nEvent
        ' CANCELED lines carry no reason, so the message becomes empty.
        oOrder.Message = sReason
        MoveToHistory(oOrder)
        ' Rejections also raise a submission error with the reason, before the Removed and
        ' HistoryAdded events that both outcomes raise.
        If nEvent = IOrder.enuOrderEvent.enuOrderRejected Then
            moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuSubmissionError, oOrder, sReason)
        End If
        moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuRemoved, oOrder)
        moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuHistoryAdded, oOrder)
    End Sub

    Private Sub MoveToHistory(ByVal oOrder As IOrder)
        ' Keyed by OrderNumber, which is the gateway's number after the ACK and still the token
        ' before it.
        mcolOpenOrders.RemoveOrder(oOrder.OrderNumber)
        mcolHistOrders.AddOrder(oOrder.OrderNumber, oOrder)
    End Sub

    ''' <summary>
    ''' The account's sub-position on the symbol, made (flat) when there is none.
    ''' </summary>
    Private Function SubPosition(ByVal sAccount As String, ByVal sSymbol As String) As IPosition
        Dim oManager As IPositionManager = Nothing
        Dim oPosition As IPosition

        ' The account's position managers are scanned with a case-insensitive symbol match, and
        ' the last match wins.
        For Each oHeld As IPositionManager In mcolOpenPositions.PositionsByAccount(sAccount)
            If StrComp(oHeld.Symbol, sSymbol, CompareMethod.Text) = 0 Then oManager = oHeld
        Next
        ' With no match, a flat stock sub-position in this client's country is made, wrapped in a
        ' new manager and added to the open positions.
        If oManager Is Nothing Then
            oPosition = New CPosition
            oPosition.AccountName = sAccount
            oPosition.Symbol = sSymbol
            oPosition.Country = Country
            oPosition.SymbolType = enuSymbolType.enuSymbolTypeStock
            oPosition.UnderlyerSymbol = sSymbol
            oPosition.UnderlyerCountry = Country
            oPosition.UnderlyerSymbolType = enuSymbolType.enuSymbolTypeStock
            oManager = CBrokerUtils.CreatePosition(oPosition)
            oManager.AddPosition(oPosition)
            mcolOpenPositions.AddPosition(oManager)
            Return oPosition
        End If
        ' The sub-position with the same symbol is taken from the manager, and Nothing comes back
        ' when it has none.
        For Each oPosition In oManager.Positions
            If StrComp(oPosition.Symbol, sSymbol, CompareMethod.Text) = 0 Then Return oPosition
        Next
        Return Nothing
    End Function

#End Region

#Region " Orders "

    ''' <summary>
    ''' What the gateway takes: market, limit, stop and stop-limit orders on stocks, bought,
    ''' sold, shorted or covered, for the day or until cancelled, on the default route.
    ''' </summary>
    Private Function BuildOrderSupport() As IOrderSupport
        Dim oSupport As IOrderSupport = New COrderSupport(Broker)
        ' The four actions, combined with the four order types below, on stocks only, on the
        ' default route, for the day or until cancelled.
        Dim anActions() As IOrder.enuOrderAction = {IOrder.enuOrderAction.enuBuy, IOrder.enuOrderAction.enuSell, IOrder.enuOrderAction.enuSellShort, IOrder.enuOrderAction.enuCover}
        Dim asRoutes() As String = {COrderUtils.DefaultRoute}
        Dim anTIFs() As IOrder.enuTimeInForce = {IOrder.enuTimeInForce.enuDay, IOrder.enuTimeInForce.enuGTC}

        oSupport.DefaultRoute = COrderUtils.DefaultRoute
        oSupport.MaxLeverage = mfMaxLeverage
        For Each nType As IOrder.enuOrderType In New IOrder.enuOrderType() {IOrder.enuOrderType.enuMarket, IOrder.enuOrderType.enuLimit, IOrder.enuOrderType.enuStopMarket, IOrder.enuOrderType.enuStopLimit}
            oSupport.AddOrderTypeSupport(enuSymbolType.enuSymbolTypeStock, nType, anActions, asRoutes, anTIFs, False)
        Next
        For Each oAccount As IAccount In mcolAccounts.Accounts
            ' Each account's margin, equity and buying power are taken as they stood at login.
            oSupport.AddAccountSupport(oAccount.AccountName, oAccount.Margin, oAccount.CurrentEquity, oAccount.CurrentBP, oAccount.OpeningBalance, 0)
        Next
        Return oSupport
    End Function

    Public Function OrderSupport() As IOrderSupport Implements IBrokerClient.OrderSupport
        ' Nothing until the first successful Connect.
        Return moOrderSupport
    End Function

    ''' <summary>
    ''' Sends the order; it is open under its token until the gateway acknowledges it.
    ''' </summary>
    Public Function PlaceOrder(ByVal tOrderDetails As IBrokerClient.TypePlaceOrderDetails, ByRef sOrderToken As String) As Boolean Implements IBrokerClient.PlaceOrder
        Dim oOrder As IOrder

        ' When not connected the result is False and sOrderToken is not set.
        If Not mbConnected Then Return False
        mnNextToken += 1
        ' The broker key without spaces plus a counter; for example, a key of "Gate Way" gives
        ' "GateWay-1", then "GateWay-2".
        sOrderToken = Broker.Replace(" ", "") & "-" & mnNextToken

        oOrder = New COrder
        With tOrderDetails
            ' An empty account name falls back to the default account's name, or to "" when there
            ' is no default account.
            oOrder.AccountName = If(String.IsNullOrEmpty(.sAccountName), DefaultAccountName(), .sAccountName)
            oOrder.Symbol = .sSymbol
            oOrder.Country = Country
            oOrder.SymbolType = .nSymbolType
            oOrder.UnderlyerSymbol = .sSymbol
            oOrder.UnderlyerCountry = Country
            oOrder.UnderlyerSymbolType = .nSymbolType
            oOrder.Periodicity = .nPeriodicity
            oOrder.Compression = .nCompression
            oOrder.OrderAction = .nOrderAction
            oOrder.OrderType = .nOrderType
            oOrder.TimeInForce = .nOrderTIF
            oOrder.Route = .sOrderRoute
            oOrder.Quantity = .fQuantity
            oOrder.QuantityRemaining = .fQuantity
            oOrder.LimitPrice = .dLimitPrice
            oOrder.StopPrice = .dStopPrice
            oOrder.TrailOffset = .dTrailOffset
            oOrder.LastPrice = .dLastPrice
        End With
        oOrder.Token = sOrderToken
        ' The order number equals the token until an ACK replaces it.
        oOrder.OrderNumber = sOrderToken
        oOrder.OrderDate = Now
        oOrder.Submitted = True
        oOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderSubmitted

        SyncLock moLock
            mcolOpenOrders.AddOrder(sOrderToken, oOrder)
            ' Action, type and time in force go out as their integer enum values, and quantity and
            ' prices go out in invariant notation.
            Send("ORDER", sOrderToken, oOrder.AccountName, oOrder.Symbol, CInt(oOrder.OrderAction).ToString(), CInt(oOrder.OrderType).ToString(), CInt(oOrder.TimeInForce).ToString(), Text(oOrder.Quantity), Text(oOrder.LimitPrice), Text(oOrder.StopPrice))
        End SyncLock
        ' The notification is raised outside the lock.
        moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuSubmitted, oOrder)
        Return True
    End Function

    Public Function ReplaceOrder(ByVal sOrderNumber As String, ByVal tOrderDetails As IBrokerClient.TypePlaceOrderDetails, ByRef sError As String) As Boolean Implements IBrokerClient.ReplaceOrder
        ' Only open orders can be replaced; the local order changes now, before the gateway
        ' answers with REPLACED.
        Dim oOrder As IOrder = mcolOpenOrders.Order(sOrderNumber)

        If oOrder Is Nothing OrElse Not mbConnected Then
            sError = TL("Order '%1' is not open.", sOrderNumber)
            Return False
        End If
        oOrder.Quantity = tOrderDetails.fQuantity
        ' For example, a new quantity of 150 with 40 filled leaves 110 remaining.
        oOrder.QuantityRemaining = oOrder.Quantity - oOrder.QuantityFilled
        oOrder.LimitPrice = tOrderDetails.dLimitPrice
        oOrder.StopPrice = tOrderDetails.dStopPrice
        Send("REPLACE", sOrderNumber, Text(oOrder.Quantity), Text(oOrder.LimitPrice), Text(oOrder.StopPrice))
        Return True
    End Function

    Public Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean Implements IBrokerClient.CancelOrder
        ' Only checks that the order is open; it stays open until the gateway's CANCELED or
        ' REJECTED line moves it to the history.
        If Not mbConnected OrElse Not mcolOpenOrders.ContainsOrder(sOrderNumber) Then
            sError = TL("Order '%1' is not open.", sOrderNumber)
            Return False
        End If
        CLogUtils.LogIt(String.Format("{0}: cancelling order {1}.", Broker, sOrderNumber))
        Send("CANCEL", sOrderNumber)
        Return True
    End Function

    ''' <summary>
    ''' Tries every order even after a failure; the result is True only when all succeed, which
    ''' includes an empty list, and sError holds the last failure's message.
    ''' </summary>
    Private Function CancelEach(ByVal colOrders As List(Of IOrder), ByRef sError As String) As Boolean
        Dim bAll As Boolean = True
        For Each oOrder As IOrder In colOrders
            If Not CancelOrder(oOrder.OrderNumber, sError) Then bAll = False
        Next
        Return bAll
    End Function

    Public Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean Implements IBrokerClient.CancelOrders
        Return CancelEach(mcolOpenOrders.OrdersBySymbol(sAccountName, sSymbol, sCountry, sExchange, nSymbolType), sError)
    End Function

    Public Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean Implements IBrokerClient.CancelOrders
        Return CancelEach(mcolOpenOrders.OrdersBySymbol(sAccountName, sSymbol, sCountry), sError)
    End Function

    Public Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean Implements IBrokerClient.CancelOrdersByUnderlyer
        Return CancelEach(mcolOpenOrders.OrdersByUnderlyer(sAccountName, sSymbol, sCountry, sExchange, nSymbolType), sError)
    End Function

    Public Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements IBrokerClient.CancelAllOrdersInAccount
        Return CancelEach(mcolOpenOrders.OrdersByAccount(sAccountName), sError)
    End Function

#End Region

#Region " Positions "

    ''' <summary>
    ''' Sends a market order that flattens the sub-position for the day.
    ''' </summary>
    Public Function CloseSubPosition(ByVal oSubPosition As IPosition, ByRef sError As String) As Boolean Implements IBrokerClient.CloseSubPosition
        Dim tOrder As New IBrokerClient.TypePlaceOrderDetails
        Dim sToken As String = ""

        ' A flat sub-position needs no order and counts as closed.
        If oSubPosition.AggregateQuantity = 0 Then Return True
        tOrder.sAccountName = oSubPosition.AccountName
        tOrder.sSymbol = oSubPosition.Symbol
        tOrder.nSymbolType = oSubPosition.SymbolType
        tOrder.nPeriodicity = oSubPosition.Periodicity
        tOrder.nCompression = oSubPosition.Compression
        ' A long position is sold and a short one is covered, each for its absolute size; for
        ' example, -300 gives a Cover of 300.
        tOrder.nOrderAction = If(oSubPosition.AggregateQuantity > 0, IOrder.enuOrderAction.enuSell, IOrder.enuOrderAction.enuCover)
        tOrder.nOrderType = IOrder.enuOrderType.enuMarket
        tOrder.nOrderTIF = IOrder.enuTimeInForce.enuDay
        tOrder.sOrderRoute = COrderUtils.DefaultRoute
        tOrder.fQuantity = Math.Abs(oSubPosition.AggregateQuantity)
        ' PlaceOrder fails only when the client is not connected, which is the reason given.
        If Not PlaceOrder(tOrder, sToken) Then
            sError = TL("%1 is not connected.", msName)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Cancels the underlying's open orders (going on when that fails and bIgnoreCancelFailure
    ''' says so) and closes each of its sub-positions.
    ''' </summary>
    Public Function CloseEntirePosition(ByVal sAccountName As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bIgnoreCancelFailure As Boolean, ByRef sError As String) As Boolean Implements IBrokerClient.CloseEntirePosition
        ' The position is looked up before the cancels are sent.
        Dim oManager As IPositionManager = mcolOpenPositions.Position(sAccountName, sUnderlyer, sCountry, sExchange, nSymbolType)

        ' A failed cancel stops the close, unless bIgnoreCancelFailure is set.
        If Not CancelOrdersByUnderlyer(sAccountName, sUnderlyer, sCountry, sExchange, nSymbolType, sError) AndAlso Not bIgnoreCancelFailure Then Return False
        ' No position on the underlying means there is nothing to close, which counts as success.
        If oManager Is Nothing Then Return True
        Return ClosePositions(oManager.Positions, sError)
    End Function

    Private Function ClosePositions(ByVal colPositions As List(Of IPosition), ByRef sError As String) As Boolean
        Dim bAll As Boolean = True
        For Each oPosition As IPosition In colPositions
            ' Every sub-position gets its market order even after a failure; sError keeps the last
            ' failure's reason.
            If Not CloseSubPosition(oPosition, sError) Then bAll = False
        Next
        Return bAll
    End Function

    Public Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements IBrokerClient.CloseAllPositionsInAccount
        Return ClosePositions(mcolOpenPositions.SubPositionsByAccount(sAccountName), sError)
    End Function

    Public Function CloseLongPositions(ByRef sError As String) As Boolean Implements IBrokerClient.CloseLongPositions
        ' Only strictly long positions are closed here, and CloseShortPositions takes only
        ' strictly short ones, so flat sub-positions are skipped.
        Return ClosePositions(mcolOpenPositions.SubPositions.FindAll(Function(oPosition) oPosition.AggregateQuantity > 0), sError)
    End Function

    Public Function CloseShortPositions(ByRef sError As String) As Boolean Implements IBrokerClient.CloseShortPositions
        Return ClosePositions(mcolOpenPositions.SubPositions.FindAll(Function(oPosition) oPosition.AggregateQuantity < 0), sError)
    End Function

    Public Function CloseAllPositions(ByRef sError As String) As Boolean Implements IBrokerClient.CloseAllPositions
        Return ClosePositions(mcolOpenPositions.SubPositions, sError)
    End Function

    ''' <summary>
    ''' Safe when no order of the symbol is still working.
    ''' </summary>
    Public Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef sError As String) As Boolean Implements IBrokerClient.SafeToClosePosition
        ' Any open order with the same symbol, compared case-insensitively, blocks the close; the
        ' account, country, exchange, periodicity and compression are not compared.
        For Each oOrder As IOrder In mcolOpenOrders.Orders
            If StrComp(oOrder.Symbol, sSymbol, CompareMethod.Text) = 0 Then
                sError = TL("An order for %1 is still working.", sSymbol)
                Return False
            End If
        Next
        Return True
    End Function

#End Region

#Region " Accounts "

    ''' <summary>
    ''' The broker keeps the accounts: they cannot be added, reset or deleted here.
    ''' </summary>
    Public Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean Implements IBrokerClient.AddAccount
        ' Always False, with the same message as ResetAccount, DeleteAccount and
        ' DeleteAllAccounts.
        sError = TL("Accounts of %1 are kept by the broker.", Broker)
        Return False
    End Function

    Public Function ResetAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements IBrokerClient.ResetAccount
        sError = TL("Accounts of %1 are kept by the broker.", Broker)
        Return False
    End Function

    Public Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements IBrokerClient.DeleteAccount
        sError = TL("Accounts of %1 are kept by the broker.", Broker)
        Return False
    End Function

    Public Function DeleteAllAccounts(ByRef sError As String) As Boolean Implements IBrokerClient.DeleteAllAccounts
        sError = TL("Accounts of %1 are kept by the broker.", Broker)
        Return False
    End Function

    Public Function SetDefaultAccount(ByVal sAccountName As String) As Boolean Implements IBrokerClient.SetDefaultAccount
        ' The change is reported only when the collection accepts the name.
        If Not mcolAccounts.SetDefaultAccount(sAccountName) Then Return False
        moNotifyManager.NotifyAccountEvent(Broker, CNotificationManager.enuAccountEvent.enuDefaultAccountChanged, mcolAccounts.Account(sAccountName))
        Return True
    End Function

    Private Function DefaultAccountName() As String
        If mcolAccounts.DefaultAccount Is Nothing Then Return ""
        Return mcolAccounts.DefaultAccount.AccountName
    End Function

#End Region

#Region " Windows "

    Private Function ManagerWindow() As frmBrokerManager
        ' The window is made on first use and again after it has been disposed; its handlers are
        ' attached only when it is made, so they are never attached twice.
        If moManagerWindow Is Nothing OrElse moManagerWindow.IsDisposed Then
            moManagerWindow = New frmBrokerManager
            moManagerWindow.Text = msName
            moManagerWindow.Initialize(True, True, 0)
            ' The window is given the collections as they are when it is made.
            moManagerWindow.AccountsAdded(mcolAccounts)
            moManagerWindow.OpenOrdersAdded(mcolOpenOrders)
            moManagerWindow.HistOrdersAdded(mcolHistOrders)
            moManagerWindow.OpenPositionsAdded(mcolOpenPositions)
            moManagerWindow.HistPositionsAdded(mcolHistPositions)
            AddHandler moManagerWindow.OnPlaceOrder, AddressOf ManagerWindow_OnPlaceOrder
            AddHandler moManagerWindow.OnCancelOrder, AddressOf ManagerWindow_OnCancelOrder
            AddHandler moManagerWindow.OnClosePosition, AddressOf ManagerWindow_OnClosePosition
        End If
        Return moManagerWindow
    End Function

    Public Sub ShowAccountInfo() Implements IBrokerClient.ShowAccountInfo
        ManagerWindow().ShowAccountInfo()
    End Sub

    Public Sub ShowPositionInfo() Implements IBrokerClient.ShowPositionInfo
        ManagerWindow().ShowPositionInfo()
    End Sub

    Public Sub ShowOrderInfo() Implements IBrokerClient.ShowOrderInfo
        ManagerWindow().ShowOrderInfo()
    End Sub

    Public Sub ShowNotifications() Implements IBrokerClient.ShowNotifications
        ' Notifications have no window of their own here, so this opens the order view.
        ManagerWindow().ShowOrderInfo()
    End Sub

    Private Sub ManagerWindow_OnPlaceOrder(ByVal sAccountName As String)
        Dim oOrder As IOrder = New COrder
        Dim oDialog As New frmOrderSetup
        Dim tOrder As New IBrokerClient.TypePlaceOrderDetails
        Dim sToken As String = ""

        oOrder.AccountName = sAccountName
        oOrder.Country = Country
        oOrder.SymbolType = enuSymbolType.enuSymbolTypeStock
        oDialog.Initialize(oOrder, moOrderSupport, False, False, True)
        ' The dialog is modal over the manager window; only the fields copied below go into the
        ' order, and periodicity, compression and last price keep their default values.
        If oDialog.ShowDialog(moManagerWindow) = Windows.Forms.DialogResult.OK Then
            oDialog.GetValues(oOrder)
            tOrder.sAccountName = sAccountName
            tOrder.sSymbol = oOrder.Symbol
            tOrder.nSymbolType = oOrder.SymbolType
            tOrder.nOrderAction = oOrder.OrderAction
            tOrder.nOrderType = oOrder.OrderType
            tOrder.nOrderTIF = oOrder.TimeInForce
            tOrder.sOrderRoute = oOrder.Route
            tOrder.fQuantity = oOrder.Quantity
            tOrder.dLimitPrice = oOrder.LimitPrice
            tOrder.dStopPrice = oOrder.StopPrice
            ' PlaceOrder fails only when the client is not connected.
            If Not PlaceOrder(tOrder, sToken) Then moManagerWindow.ShowError(TL("%1 is not connected.", msName))
        End If
        ' The dialog is disposed whether or not it was confirmed.
        oDialog.Dispose()
    End Sub

    Private Sub ManagerWindow_OnCancelOrder(ByVal sOrderNumber As String)
        Dim sError As String = ""
        If Not CancelOrder(sOrderNumber, sError) Then moManagerWindow.ShowError(sError)
    End Sub

    Private Sub ManagerWindow_OnClosePosition(ByVal sAccountName As String, ByVal sManagerID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        Dim sError As String = ""
        ' The position manager is found by its ID; each sub-position with a matching symbol is
        ' closed, and each failure is shown separately.
        Dim oManager As IPositionManager = mcolOpenPositions.Position(sManagerID)

        If oManager Is Nothing Then Exit Sub
        For Each oPosition As IPosition In oManager.Positions
            If StrComp(oPosition.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso Not CloseSubPosition(oPosition, sError) Then moManagerWindow.ShowError(sError)
        Next
    End Sub

    Public Sub CloseManagers() Implements IBrokerClient.CloseManagers
        ' After Shutdown the window is forgotten, so the next Show call builds a new one.
        If moManagerWindow IsNot Nothing Then moManagerWindow.Shutdown()
        moManagerWindow = Nothing
    End Sub

    Public Function EditSettings() As Boolean Implements IBrokerClient.EditSettings
        ' There is no settings dialog, so this always returns False.
        Return False
    End Function

#End Region

#Region " Events "

    Public Sub AdviseBrokerEvents(ByVal oNotify As IBrokerEventsNotify, ByRef sHandle As String) Implements IBrokerClient.AdviseBrokerEvents
        ' Each Advise and Unadvise call forwards to the shared notification manager, filed under
        ' this client's Broker key.
        moNotifyManager.AdviseBrokerEvents(Broker, oNotify, sHandle)
    End Sub

    Public Sub UnadviseBrokerEvents(ByVal sHandle As String) Implements IBrokerClient.UnadviseBrokerEvents
        moNotifyManager.UnadviseBrokerEvents(Broker, sHandle)
    End Sub

    Public Sub AdviseAccountEvents(ByVal oNotify As IAccountEventsNotify, ByRef sHandle As String) Implements IBrokerClient.AdviseAccountEvents
        moNotifyManager.AdviseAccountEvents(Broker, oNotify, sHandle)
    End Sub

    Public Sub UnadviseAccountEvents(ByVal sHandle As String) Implements IBrokerClient.UnadviseAccountEvents
        moNotifyManager.UnadviseAccountEvents(Broker, sHandle)
    End Sub

    Public Sub AdviseOrderEvents(ByVal oNotify As IOrderEventsNotify, ByRef sHandle As String) Implements IBrokerClient.AdviseOrderEvents
        moNotifyManager.AdviseOrderEvents(Broker, oNotify, sHandle)
    End Sub

    Public Sub UnadviseOrderEvents(ByVal sHandle As String) Implements IBrokerClient.UnadviseOrderEvents
        moNotifyManager.UnadviseOrderEvents(Broker, sHandle)
    End Sub

    Public Sub AdviseOrderNotificationEvents(ByVal oNotify As IOrderNotificationEventsNotify, ByRef sHandle As String) Implements IBrokerClient.AdviseOrderNotificationEvents
        moNotifyManager.AdviseOrderNotificationEvents(Broker, oNotify, sHandle)
    End Sub

    Public Sub UnadviseOrderNotificationEvents(ByVal sHandle As String) Implements IBrokerClient.UnadviseOrderNotificationEvents
        moNotifyManager.UnadviseOrderNotificationEvents(Broker, sHandle)
    End Sub

    Public Sub AdvisePositionEvents(ByVal oNotify As IPositionEventsNotify, ByRef sHandle As String) Implements IBrokerClient.AdvisePositionEvents
        moNotifyManager.AdvisePositionEvents(Broker, oNotify, sHandle)
    End Sub

    Public Sub UnadvisePositionEvents(ByVal sHandle As String) Implements IBrokerClient.UnadvisePositionEvents
        moNotifyManager.UnadvisePositionEvents(Broker, sHandle)
    End Sub

#End Region

#Region " Trade plans and notifications "

    ''' <summary>
    ''' Portfolios are imported into the paper client only.
    ''' </summary>
    Public Sub ImportPortfolio(ByVal sDBPath As String) Implements IBrokerClient.ImportPortfolio
    End Sub

    ''' <summary>
    ''' A real broker trades in the normal mode only, not in the lab or game.
    ''' </summary>
    Public Function SupportedMode(ByVal nMode As enuMode) As Boolean Implements IBrokerClient.SupportedMode
        ' Only REAL_MODE is supported.
        Return nMode = enuMode.REAL_MODE
    End Function

    Public Sub AddOpenNotification(ByVal oNotification As IOrderNotification) Implements IBrokerClient.AddOpenNotification
        ' Kept until ClearOpenNotifications removes the notifications for a symbol.
        mcolNotifications.Add(oNotification)
    End Sub

    Public Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IBrokerClient.ClearOpenNotifications
        ' Account, symbol, country and exchange must all match case-insensitively, and the symbol
        ' type must match exactly.
        mcolNotifications.RemoveAll(Function(oNotification) StrComp(oNotification.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso StrComp(oNotification.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                                                             StrComp(oNotification.Country, sCountry, CompareMethod.Text) = 0 AndAlso StrComp(oNotification.Exchange, sExchange, CompareMethod.Text) = 0 AndAlso oNotification.SymbolType = nSymbolType)
    End Sub

    Public Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByRef sError As String) As Boolean Implements IBrokerClient.ValidateTradePlan
        ' Always False, with the message shown as the reason.
        sError = TL("Trade plans are not available in this version.")
        Return False
    End Function

    ''' <summary>
    ''' Trade plans act on the portfolio; with none there is nothing to run.
    ''' </summary>
    Public Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IBrokerClient.ProcessSymbolPortfolio
        ' The symbol arguments are not used: like ProcessEntirePortfolio, this runs the trade plan
        ' manager for the given periodicity and compression only.
        moTradePlanManager.ProcessTradePlans(nPeriodicity, nCompression)
    End Sub

    Public Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IBrokerClient.ProcessEntirePortfolio
        moTradePlanManager.ProcessTradePlans(nPeriodicity, nCompression)
    End Sub

    Public Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String Implements IBrokerClient.GetBrokerSymbol
        ' Symbols go to the gateway unchanged.
        Return sSymbol
    End Function

#End Region

#Region " Properties "

    Public ReadOnly Property Name() As String Implements IBrokerClient.Name
        Get
            ' Before Connect sets a name, the Broker key is used.
            Return If(msName.Length = 0, Broker, msName)
        End Get
    End Property

    Public ReadOnly Property PaperBased() As Boolean Implements IBrokerClient.PaperBased
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property AllowNaked() As Boolean Implements IBrokerClient.AllowNaked
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property Connected() As Boolean Implements IBrokerClient.Connected
        Get
            Return mbConnected
        End Get
    End Property

    Public ReadOnly Property DefaultAccount() As IAccount Implements IBrokerClient.DefaultAccount
        Get
            Return mcolAccounts.DefaultAccount
        End Get
    End Property

    Public ReadOnly Property AccountCollection() As IAccountCollection Implements IBrokerClient.AccountCollection
        Get
            Return mcolAccounts
        End Get
    End Property

    Public ReadOnly Property OpenConfirmationCollection() As IOrderCollection Implements IBrokerClient.OpenConfirmationCollection
        Get
            Return mcolOpenConfirmations
        End Get
    End Property

    Public ReadOnly Property OpenOrderCollection() As IOrderCollection Implements IBrokerClient.OpenOrderCollection
        Get
            Return mcolOpenOrders
        End Get
    End Property

    Public ReadOnly Property HistConfirmationCollection() As IOrderCollection Implements IBrokerClient.HistConfirmationCollection
        Get
            Return mcolHistConfirmations
        End Get
    End Property

    Public ReadOnly Property HistOrderCollection() As IOrderCollection Implements IBrokerClient.HistOrderCollection
        Get
            Return mcolHistOrders
        End Get
    End Property

    Public ReadOnly Property OpenPositionCollection() As IPositionCollection Implements IBrokerClient.OpenPositionCollection
        Get
            Return mcolOpenPositions
        End Get
    End Property

    Public ReadOnly Property HistPositionCollection() As IPositionHistCollection Implements IBrokerClient.HistPositionCollection
        Get
            Return mcolHistPositions
        End Get
    End Property

    Public ReadOnly Property TradePlanManager() As ITradePlanManager Implements IBrokerClient.TradePlanManager
        Get
            Return moTradePlanManager
        End Get
    End Property

    Public ReadOnly Property Country() As String Implements IBrokerClient.Country
        Get
            ' Every order and position this client makes is filed under this country.
            Return "US"
        End Get
    End Property

    Public ReadOnly Property UserID() As String Implements IBrokerClient.UserID
        Get
            Return msUserID
        End Get
    End Property

    Public ReadOnly Property Password() As String Implements IBrokerClient.Password
        Get
            Return msPassword
        End Get
    End Property

    Public ReadOnly Property Timeout() As Integer Implements IBrokerClient.Timeout
        Get
            Return mnTimeout
        End Get
    End Property

    Public ReadOnly Property Host() As String Implements IBrokerClient.Host
        Get
            Return msHost
        End Get
    End Property

    Public ReadOnly Property Port() As Integer Implements IBrokerClient.Port
        Get
            Return mnPort
        End Get
    End Property

    Public ReadOnly Property ClientID() As Integer Implements IBrokerClient.ClientID
        Get
            Return mnClientID
        End Get
    End Property

    Public ReadOnly Property UsesSeperateHost() As Boolean Implements IBrokerClient.UsesSeperateHost
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property UsesForexTranslation() As Boolean Implements IBrokerClient.UsesForexTranslation
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property MaxLeverage() As Single Implements IBrokerClient.MaxLeverage
        Get
            Return mfMaxLeverage
        End Get
    End Property

    Public ReadOnly Property ForexSpotCode() As String Implements IBrokerClient.ForexSpotCode
        Get
            Return msForexSpotCode
        End Get
    End Property

    Public ReadOnly Property ForexContributor() As String Implements IBrokerClient.ForexContributor
        Get
            Return msForexContributor
        End Get
    End Property

#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disconnecting sends LOGOUT and closes the socket; then the manager window closes, and
        ' the trade plan manager is disposed and dropped.
        If mbConnected Then Disconnect()
        CloseManagers()
        If moTradePlanManager IsNot Nothing Then moTradePlanManager.Dispose()
        moTradePlanManager = Nothing
    End Sub

End Class
