' Connects the trading application to a brokerage over FIX-style messages and exposes it through
' the IBrokerClient interface. Connect may prompt for credentials, then asks a chain of gateways
' for a server address, opens the session, and starts a worker thread. That thread drains the
' session's receive queue and passes each message to a typed handler through the
' thread-synchronization object. The handlers build and maintain the account, order, position and
' route collections that the interface methods read and the broker manager window shows. Login
' counts as complete only after the accounts snapshot and the easy-to-borrow reply have both
' arrived. Orders are tracked by a token that is shared by every replacement number, and a
' five-second timer started on server logout keeps reconnecting with the saved credentials.
Option Explicit On

Imports VTBase80
Imports dao
Imports VTBrokerageUI80
Imports VTBrokerageUtility80
Imports VTUtility80
Imports System.Collections.Generic
Imports VTTradePlanEngine80
Imports System.Threading
Imports System.Windows.Forms


''' <summary>
''' Most interface members are Private implementations, so callers reach them only through
''' IBrokerClient; IDisposable.Dispose ends the session and releases the shared services handed in
''' by the constructor.
''' </summary>
Public Class CTranscendClient
    Implements VTBase80.IBrokerClient, IDisposable

    ''' <summary>
    ''' Section of the brokerage INI table that holds the remembered default account; Connect reads
    ''' it after logon and the manager window's account-changed handler writes it.
    ''' </summary>
    Private Const INI_SECTION As String = "Transcend"                                               'The [X] section.
    Private Const INI_ITEM_DEFAULT_ACCOUNT As String = "DefaultAccount"                                         'The Default Account
    ''' <summary>
    ''' Name given to the worker thread started in Connect so it can be told apart from other
    ''' threads in logs and debuggers.
    ''' </summary>
    Const THREAD_NAME_MESSAGES As String = "Contoso : FIX Message Processing Thread"        'Message Processing Thread Name

    ''' <summary>
    ''' Current session object. Connect first points it at each gateway in turn and then at the
    ''' trading server. DisconnectInternal shuts it down and sets it to Nothing, which
    ''' MessageRoutes, MessageAccounts and WaitSignal all treat as being disconnected.
    ''' </summary>
    Private moFixServer As CFixServer
    Private mnCurrentMode As VTBase80.enuMode
    Private moBrokerageDB As Database
    Private moDataManager As VTBase80.IDataManager
    Private moAnalyzeManager As VTBase80.IAnalyzeManager
    Private moOTUtility As VTBase80.IOTUtility
    Private moSWLiveTradeServer As CSWLiveTradeServerAPI
    Private moTradePlanManager As VTBase80.ITradePlanManager
    Private moNotifyManager As CNotificationManager
    Private moMessageThread As System.Threading.Thread                                              'Message Processing Thread.
    Private moEventTerminate As ManualResetEvent                                                    'Message Processing Thread Event: Terminate Thread.
    ''' <summary>
    ''' The worker thread's half of a two-queue swap with the session's RcvdQueue. Under the
    ''' session's write lock the two references are exchanged, so the worker drains received
    ''' messages outside the lock while the session refills the queue it was just given.
    ''' </summary>
    Private mqueMessagesToProcess As Queue(Of CMessage)
    ''' <summary>
    ''' Connect creates all of these collections anew and DisconnectInternal sets them to Nothing.
    ''' Between those points only the message handlers and the order methods change them, and every
    ''' public call first checks mbLoggedIn before touching them.
    ''' </summary>
    Private mcolAccounts As VTBase80.IAccountCollection
    Private mcolOpenPositions As VTBase80.IPositionCollection
    Private mcolHistPositions As VTBase80.IPositionHistCollection
    ''' <summary>
    ''' Open orders are keyed by client order number. An order leaves this collection when it is
    ''' filled with nothing remaining, done, cancelled or rejected; WaitForOrderCancellation polls
    ''' for exactly that removal.
    ''' </summary>
    Private mcolOpenOrders As VTBase80.IOrderCollection
    Private mcolHistOrders As VTBase80.IOrderCollection
    ''' <summary>
    ''' MessageRoutes fills both route lists, putting any route list naming the options exchange
    ''' into the option collection; PlaceOrder and ReplaceOrder choose between them by symbol type.
    ''' </summary>
    Private mcolStockRoutes As VTBase80.IRouteCollection
    Private mcolOptionRoutes As VTBase80.IRouteCollection
    ''' <summary>
    ''' Symbols from the latest easy-to-borrow reply, replaced as a whole each time; OrderSupport
    ''' hands this list to the order dialog as stock symbols.
    ''' </summary>
    Private mlistEasyToBorrow As List(Of String)
    ''' <summary>
    ''' Broker manager window, created by MessageAccounts once accounts exist. Its user events are
    ''' handled in the region below, and Connect also registers it with the notification manager as
    ''' the account, order and position sink.
    ''' </summary>
    WithEvents moNSManager As VTBrokerageUI80.frmBrokerManager
    ''' <summary>
    ''' Its ctlThreadSynchronization.BeginInvoke moves work off the worker thread and the timer
    ''' thread, so collection handlers and reconnects run asynchronously on the thread that owns
    ''' this object rather than concurrently with each other.
    ''' </summary>
    Private moThreadSynch As VTUtility80.frmThreadSynch
    ''' <summary>
    ''' Reconnect timer. It exists only from a server logout until a Connect succeeds, the
    ''' credentials are cleared, or Disconnect or Dispose runs.
    ''' </summary>
    Private moTimerMonitor As System.Threading.Timer
    Private mdelMonitorReconnect As del_MonitorReconnect
    ''' <summary>
    ''' Handles returned when Connect advises the manager window for account, order and position
    ''' events; DisconnectInternal uses them to unadvise.
    ''' </summary>
    Private msAccountHandle As String
    Private msOrderHandle As String
    Private msPositionHandle As String
    ''' <summary>
    ''' Delegates are stored in fields so the worker thread can pass them to BeginInvoke. Connect
    ''' recreates them on each call and DisconnectInternal clears them.
    ''' </summary>
    Private mdelMessageLogon As del_MessageLogon
    Private mdelMessageLogout As del_MessageLogout
    Private mdelMessageReject As del_MessageReject
    Private mdelMessageRoutes As del_MessageRoutes
    Private mdelMessageAccounts As del_MessageAccounts
    Private mdelMessageAccountUpdate As del_MessageAccountUpdate
    Private mdelMessagePositionUpdate As del_MessagePositionUpdate
    Private mdelMessageOrder As del_MessageOrder
    Private mdelMessageOrderExecutionReport As del_MessageOrderExecutionReport
    Private mdelMessageOrderCancelReject As del_MessageOrderCancelReject
    Private mdelMessageEMail As del_MessageEMail
    Private msAccountName As String
    ''' <summary>
    ''' Saved credentials that MonitorReconnect reuses. Clearing them, as Disconnect and a failed
    ''' Connect do, both stops the monitor on its next tick and makes the next Connect show the
    ''' login dialog.
    ''' </summary>
    Private msUserID As String
    Private msPassword As String
    ''' <summary>
    ''' Timeout in seconds, read through the Timeout property by the logon, first-gateway and cancel
    ''' waits.
    ''' </summary>
    Private mnTimeout As Integer
    Private mfMaxLeverage As Single

    ''' <summary>
    ''' Turned True only by UpdateEasyToBorrowList or by MessageAccounts when the snapshot has no
    ''' accounts, and turned False by DisconnectInternal. Nearly every public operation refuses to
    ''' run while it is False.
    ''' </summary>
    Private mbLoggedIn As Boolean
    ''' <summary>
    ''' Details of the most recent server Reject. Connect clears it at the start, WaitSignal gives
    ''' up as soon as it is non-empty, and Connect then reports it in place of its own message.
    ''' </summary>
    Private msServerError As String

    ''' <summary>
    ''' Gateway reply fields, written by MessageLogon. Connect resets the Received flag before each
    ''' gateway and waits on it. The address and port also hold the server address that the final
    ''' session connects to.
    ''' </summary>
    Private mbGatewayResponse_Received As Boolean
    Private mbgatewayResponse_Available As Boolean
    Private msGatewayResponse_Msg As String
    Private msGatewayResponse_IPAddress As String
    Private mnGatewayResponse_Port As Integer

    ''' <summary>
    ''' Re-entry guard for Connect, so a monitor tick arriving during a long logon wait cannot start
    ''' a second attempt.
    ''' </summary>
    Private mbConnecting As Boolean
    ''' <summary>
    ''' Keeps overlapping ticks of the reconnect timer from running MonitorConnection at the same
    ''' time.
    ''' </summary>
    Private mbMonitorBusy As Boolean
    ''' <summary>
    ''' Ends the session with the monitor timer disabled and then drops the references to the shared
    ''' services, so the monitor exits early if it ever fires after this point.
    ''' </summary>
    Private Sub Dispose() Implements System.IDisposable.Dispose
        DisconnectInternal(True)
        moBrokerageDB = Nothing
        moOTUtility = Nothing
        moNotifyManager = Nothing
        moDataManager = Nothing
        moAnalyzeManager = Nothing
        moThreadSynch = Nothing
        mdelMonitorReconnect = Nothing
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The services the brokerage engine hands every broker client. Nothing connects until Connect.
    ''' </summary>
    Public Sub New(ByVal oDataManager As VTBase80.IDataManager, ByVal oAnalyzeManager As VTBase80.IAnalyzeManager, ByVal oOTUtility As VTBase80.IOTUtility, ByVal oSWLiveTradeServer As CSWLiveTradeServerAPI, ByVal oNotifyManager As CNotificationManager, ByVal oBrokerageDB As Database, ByVal oThreadSynch As VTUtility80.frmThreadSynch)
        moDataManager = oDataManager
        moAnalyzeManager = oAnalyzeManager
        moOTUtility = oOTUtility
        moSWLiveTradeServer = oSWLiveTradeServer
        moNotifyManager = oNotifyManager
        moBrokerageDB = oBrokerageDB
        moThreadSynch = oThreadSynch
        ' Created once here and not in Connect, because the monitor timer has to call it after
        ' DisconnectInternal has cleared the message delegates. MonitorConnection does nothing
        ' when this is Nothing, which happens only after Dispose.
        mdelMonitorReconnect = New del_MonitorReconnect(AddressOf MonitorReconnect)
    End Sub

    ''' <summary>
    ''' Opens a session synchronously on the caller's thread and returns True only when logon
    ''' completes with at least one account; otherwise sError gets a localized reason. The host,
    ''' port, client ID and forex arguments are not read, because the address comes from the INI
    ''' files or the gateways. The waits run inside WaitSignal, which lets the queued handlers run
    ''' in between checks.
    ''' </summary>
    Private Function Connect(ByVal sUserID As String, _
                             ByVal sPassword As String, _
                             ByVal sAccountName As String, _
                             ByVal sHost As String, _
                             ByVal nPort As Integer, _
                             ByVal nClientID As Integer, _
                             ByVal nTimeout As Integer, _
                             ByVal fMaxLeverage As Single, _
                             ByVal sForexSpotCode As String, _
                             ByVal sForexContributor As String, _
                             ByRef sError As String) As Boolean _
                             Implements VTBase80.IBrokerClient.Connect

        Dim nGateway As Integer

        ' A second call made while one is running returns False, the Boolean default, without
        ' touching the session. This check sits before the Try, so the Finally that clears the
        ' flag runs only for calls that got past it.
        If mbConnecting = True Then Exit Function
        mbConnecting = True
        Try
            ' The dialog appears only when no credentials are saved. After a successful Connect
            ' they stay set, so reconnects from MonitorReconnect skip the dialog, and cancelling
            ' the dialog returns False.
            If msUserID Is Nothing OrElse msUserID.Length <= 0 OrElse _
               msPassword Is Nothing OrElse msPassword.Length <= 0 Then
                Dim oWindowInfo As VTBase80.IWindowInfo = Nothing
                moOTUtility.MainWindowDetails(oWindowInfo)
                Dim oLogin As New frmGXTLogin()
                oLogin.Initialize(oWindowInfo.Handle)
                Dim oResult As DialogResult = oLogin.ShowDialog()
                If oResult = Windows.Forms.DialogResult.OK Then
                    oLogin.GetValues(msUserID, msPassword)
                Else
                    Return False
                End If
            End If
            ' Cleared so that a Reject from an earlier attempt does not make WaitSignal fail at
            ' once on this attempt.
            msServerError = ""

            ' Tears down any earlier session but leaves the monitor timer running, so a failed
            ' reconnect is simply tried again on the next tick.
            DisconnectInternal(False)
            msAccountName = sAccountName
            mnTimeout = nTimeout
            mfMaxLeverage = fMaxLeverage

            'Assign Client Callback Delegates
            mdelMessageLogout = New del_MessageLogout(AddressOf MessageLogout)
            mdelMessageLogon = New del_MessageLogon(AddressOf MessageLogon)
            mdelMessageReject = New del_MessageReject(AddressOf MessageReject)
            mdelMessageRoutes = New del_MessageRoutes(AddressOf MessageRoutes)
            mdelMessageAccounts = New del_MessageAccounts(AddressOf MessageAccounts)
            mdelMessageAccountUpdate = New del_MessageAccountUpdate(AddressOf MessageAccountUpdate)
            mdelMessagePositionUpdate = New del_MessagePositionUpdate(AddressOf MessagePositionUpdate)
            mdelMessageOrder = New del_MessageOrder(AddressOf MessageOrder)
            mdelMessageOrderExecutionReport = New del_MessageOrderExecutionReport(AddressOf MessageOrderExecutionReport)
            mdelMessageOrderCancelReject = New del_MessageOrderCancelReject(AddressOf MessageOrderCancelReject)
            mdelMessageEMail = New del_MessageEMail(AddressOf MessageEMail)

            ' Empty collections must exist before the session starts, because the handlers add to
            ' them directly and never check for Nothing themselves.
            mlistEasyToBorrow = New List(Of String)
            mcolStockRoutes = New CRouteCollection
            mcolOptionRoutes = New CRouteCollection
            mcolAccounts = New CAccountCollection
            mcolOpenOrders = New COrderCollection
            mcolHistOrders = New COrderCollection
            mcolOpenPositions = New CPositionCollection
            mcolHistPositions = New CPositionHistCollection

            'Start the Message Thread
            mqueMessagesToProcess = New Queue(Of CMessage)
            ' The worker starts before any session exists. Its loop skips the swap while
            ' moFixServer is Nothing and polls the terminate event every 10 ms.
            moEventTerminate = New ManualResetEvent(False)
            moMessageThread = New Thread(AddressOf MessageProcessingThread)
            moMessageThread.Name = THREAD_NAME_MESSAGES
            moMessageThread.Start()

            VTBase80.modOTError.Log(String.Format("{0} connecting.", Name))

            Dim nDebugPort As Integer
            Dim nCurrentGatewayPort As Integer
            ' A debug address and port in the program's INI table override everything else, but
            ' only when both are set; an address with port 0 still falls through to the gateway
            ' search.
            Dim oINI As New CIni(CDBUtils.OTDBPath, CDBUtils.INITableName)
            Dim sDebugAddr As String = oINI.LoadData("FIXServer", "DebugAddress", "")
            nDebugPort = oINI.LoadData("FIXServer", "DebugPort", 0)

            Dim sPath As String = modAppUtils.AppPath & "\Brokerage\Transcend\"
            If sDebugAddr.Length > 0 AndAlso nDebugPort > 0 Then    ' Use debug host and port if INI file has these defined
                msGatewayResponse_IPAddress = sDebugAddr
                mnGatewayResponse_Port = nDebugPort
            Else                                                    ' Use host and port defined in web.ini file
                ' This web INI address and port are the fallback. They stay in effect when no
                ' gateway answers, because only MessageLogon overwrites the fields.
                msGatewayResponse_IPAddress = VCheck.CIni.LoadStringFromIni(VTUtility80.modAppUtils.AppPath & VTBrokerageUtility80.CDBUtils.WebINIPath, "FIXServer", "ServerAddress", "")
                mnGatewayResponse_Port = CInt(VCheck.CIni.LoadStringFromIni(VTUtility80.modAppUtils.AppPath & VTBrokerageUtility80.CDBUtils.WebINIPath, "FIXServer", "Port", "0"))

                Dim sGateway As String
                ' Walks GatewayAddress_0, GatewayAddress_1 and so on until one replies or an entry
                ' is empty or has port 0. For example, if gateway 0 is silent and gateway 1
                ' answers, the loop stops with nGateway at 2 and the fields hold gateway 1's
                ' reply. If entry 0 is missing, the loop runs once without connecting and the
                ' fallback is used.
                Do
                    mbGatewayResponse_Received = False
                    sGateway = VCheck.CIni.LoadStringFromIni(VTUtility80.modAppUtils.AppPath & VTBrokerageUtility80.CDBUtils.WebINIPath, "FIXServer", "GatewayAddress_" & nGateway, "").Trim
                    nCurrentGatewayPort = CInt(VCheck.CIni.LoadStringFromIni(VTUtility80.modAppUtils.AppPath & VTBrokerageUtility80.CDBUtils.WebINIPath, "FIXServer", "GatewayPort_" & nGateway, "0"))

                    ' A blank entry or one with port 0 ends the search without opening a session.
                    If sGateway.Length > 0 AndAlso nCurrentGatewayPort <> 0 Then
                        'Ask the gateway for a server
                        moFixServer = New CFixServer("NIRVMULTI", sPath, sPath, "", True, sGateway, nCurrentGatewayPort, msUserID, "", False, False)
                        ' TIIf picks the wait length from whether this is gateway 0: the first
                        ' gateway gets the full Timeout and every later one gets 5 seconds. A
                        ' timeout is only logged and the search continues.
                        If Not WaitSignal(TimeSpan.FromSeconds(TIIf(nGateway = 0, Timeout, 5)), mbGatewayResponse_Received) Then
                            VTBase80.modOTError.Log(String.Format("Gateway {0}:{1} not available.", sGateway, nCurrentGatewayPort))
                        End If
                        ' The gateway's own session is done once it has answered or the wait is
                        ' over.
                        moFixServer.Shutdown(False)
                    End If
                    ' Runs whether or not a session was opened, so the Loop Until test sees the
                    ' entry that was just read.
                    nGateway += 1
                Loop Until mbGatewayResponse_Received OrElse sGateway.Length <= 0 OrElse nCurrentGatewayPort = 0
            End If
            oINI.Dispose()

            ' Main session, now using the password, aimed at the debug address, the gateway's
            ' answer, or the web INI fallback.
            moFixServer = New CFixServer("NIRVMULTI", sPath, sPath, "", True, msGatewayResponse_IPAddress, mnGatewayResponse_Port, msUserID, msPassword, False, False)
            'Logon Routines
            If WaitSignal(TimeSpan.FromSeconds(Timeout), mbLoggedIn) AndAlso _
               Not mcolAccounts Is Nothing AndAlso mcolAccounts.NumAccounts > 0 Then

                'End Connection monitor
                If Not moTimerMonitor Is Nothing Then
                    moTimerMonitor.Dispose()
                    moTimerMonitor = Nothing
                End If

                moNotifyManager.NotifyBrokerEvent(Broker, Name, CNotificationManager.enuBrokerEvent.enuConnected, True)
                moNotifyManager.NotifyBrokerEvent(Broker, Name, CNotificationManager.enuBrokerEvent.enuPortfolioUpdated, True)
                ' The manager window subscribes as a sink. The handles stored here are the ones
                ' DisconnectInternal later passes to the Unadvise calls.
                moNotifyManager.AdviseAccountEvents(Broker, moNSManager, msAccountHandle)
                moNotifyManager.AdviseOrderEvents(Broker, moNSManager, msOrderHandle)
                moNotifyManager.AdvisePositionEvents(Broker, moNSManager, msPositionHandle)
                ' The trade plan manager exists only while connected; DisconnectInternal disposes
                ' of it and sets it to Nothing, and the closing methods skip the trade-plan step
                ' when it is Nothing.
                moTradePlanManager = New CTradePlanManager(Me, moDataManager, moAnalyzeManager, moOTUtility, _
                                                           moSWLiveTradeServer, moThreadSynch, moBrokerageDB)
                moOTUtility.RelayBrokerConnection(True)
                Dim sDefaultAccount As String
                ' A stored default account wins. An empty entry falls back to the first account,
                ' and a stored name that no longer exists leaves the default unchanged, because
                ' SetDefaultAccount ignores unknown names.
                Dim oINI2 As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
                sDefaultAccount = oINI2.LoadData(INI_SECTION, INI_ITEM_DEFAULT_ACCOUNT, "")
                oINI2.Dispose()
                If sDefaultAccount.Length > 0 Then
                    SetDefaultAccount(sDefaultAccount)
                ElseIf mcolAccounts.Accounts.Count > 0 Then
                    SetDefaultAccount(mcolAccounts.Accounts(0).AccountName)
                End If

                Return True
            Else
                ' Chooses the message: no login, or login without accounts. Any server Reject text
                ' then replaces either one.
                If Not mbLoggedIn Then
                    sError = VCheck.modLocalize.TL("We could not login to the server.")
                Else
                    sError = VCheck.modLocalize.TL("There are no enabled accounts for the given login.")
                End If

                ' Clearing the credentials means the monitor stops itself on its next tick and the
                ' next Connect prompts again, so a bad password is not retried forever.
                msUserID = ""
                msPassword = ""

                If msServerError.Length > 0 Then
                    sError = msServerError
                End If
                ' Drops the partial session and the worker thread but keeps the timer; the timer
                ' disposes of itself because the credentials are now empty.
                DisconnectInternal(False)

                Return False
            End If
        Finally
            mbConnecting = False
        End Try
    End Function

    ''' <summary>
    ''' User-initiated disconnect. The credentials are cleared before teardown so that no monitor
    ''' tick can reconnect, and the timer is disposed of as well.
    ''' </summary>
    Private Function Disconnect() As Boolean Implements VTBase80.IBrokerClient.Disconnect
        msUserID = ""
        msPassword = ""
        DisconnectInternal(True)
        moNotifyManager.NotifyBrokerEvent(Broker, Name, CNotificationManager.enuBrokerEvent.enuDisconnected, True)
        Return True
    End Function

    ''' <summary>
    ''' Only hides the window; the session and collections stay as they are.
    ''' </summary>
    Private Sub CloseManagers() Implements VTBase80.IBrokerClient.CloseManagers
        If Not moNSManager Is Nothing Then moNSManager.Hide()
    End Sub

    ''' <summary>
    ''' The Show methods do nothing until login completes, because the manager window is only built
    ''' during logon.
    ''' </summary>
    Private Sub ShowAccountInfo() Implements VTBase80.IBrokerClient.ShowAccountInfo
        If mbLoggedIn = False Then Exit Sub
        moNSManager.WindowState = FormWindowState.Normal
        moNSManager.ShowAccountInfo()
        moNSManager.BringToFront()
    End Sub

    Private Sub ShowPositionInfo() Implements VTBase80.IBrokerClient.ShowPositionInfo
        If mbLoggedIn = False Then Exit Sub

        moNSManager.WindowState = FormWindowState.Normal
        moNSManager.ShowPositionInfo()
        moNSManager.BringToFront()
    End Sub

    Private Sub ShowOrderInfo() Implements VTBase80.IBrokerClient.ShowOrderInfo
        If mbLoggedIn = False Then Exit Sub

        moNSManager.WindowState = FormWindowState.Normal
        moNSManager.ShowOrderInfo()
        moNSManager.BringToFront()
    End Sub

    ''' <summary>
    ''' Opens the same order view as ShowOrderInfo.
    ''' </summary>
    Private Sub ShowNotifications() Implements VTBase80.IBrokerClient.ShowNotifications
        If mbLoggedIn = False Then Exit Sub

        moNSManager.WindowState = FormWindowState.Normal
        moNSManager.ShowOrderInfo()
        moNSManager.BringToFront()
    End Sub

    ''' <summary>
    ''' Has no body, so it returns the Boolean default, False.
    ''' </summary>
    Private Function EditSettings() As Boolean Implements VTBase80.IBrokerClient.EditSettings
    End Function

    ''' <summary>
    ''' Builds the capability table the order dialog uses: one account entry per account, the
    ''' easy-to-borrow list, the route names, and the order types allowed per symbol type together
    ''' with their time-in-force choices. It reads the current collections on every call, so the
    ''' result reflects the latest routes and balances.
    ''' </summary>
    Private Function OrderSupport() As VTBase80.IOrderSupport Implements VTBase80.IBrokerClient.OrderSupport
       Dim oOrderSupport As IOrderSupport
       Dim oAccount As IAccount
       Dim dCommisions As Double
       Dim Action() As IOrder.enuOrderAction
       Dim aStockRouteList As New List(Of String)
       Dim aOptionRouteList As New List(Of String)
       Dim asRouteList() As String
       Dim asOptionRouteList() As String
       Dim aTempRoutes As New List(Of String)
       Dim oRoute As IRoute

        oOrderSupport = New COrderSupport(Broker)
        ' Populate All Account Information
        If Not mcolAccounts Is Nothing Then
            ' dCommisions takes the account's TotalPositionsValue and is passed as the last
            ' argument; CurrentEquity fills two of the argument positions.
            For Each oAccount In mcolAccounts.Accounts
                dCommisions = oAccount.TotalPositionsValue
                oOrderSupport.AddAccountSupport(oAccount.AccountName, _
                                         oAccount.Margin, _
                                         oAccount.CurrentEquity, _
                                         oAccount.CurrentBP, _
                                         oAccount.CurrentEquity, _
                                         dCommisions)
            Next oAccount
        End If
        ' The leverage reported here is the constant 400.0, independent of the value passed to
        ' Connect.
        oOrderSupport.MaxLeverage = 400.0
        oOrderSupport.AddToEasyToBorrowList(mlistEasyToBorrow, VTBase80.enuSymbolType.enuStock)

        ' Puts the default-route placeholder first and then the other route names in sorted order.
        ' For example, routes SMART (default), NYSE and ARCA give the list placeholder, ARCA,
        ' NYSE. The placeholder later resolves back to the real default route in PlaceOrder.
        If Not mcolStockRoutes Is Nothing Then
            aTempRoutes.Clear()
            For Each oRoute In mcolStockRoutes.Routes
                If oRoute.DefaultRoute Then
                    aStockRouteList.Add(COrderUtils.DefaultRoute)
                Else : aTempRoutes.Add(oRoute.Name)
                End If
            Next oRoute
            aTempRoutes.Sort()
            aStockRouteList.AddRange(aTempRoutes)
        End If

        If Not mcolOptionRoutes Is Nothing Then
            ' aTempRoutes is shared with the stock block above, so it is cleared again before the
            ' option names are collected.
            aTempRoutes.Clear()
            For Each oRoute In mcolOptionRoutes.Routes
                If oRoute.DefaultRoute Then
                    aOptionRouteList.Add(COrderUtils.DefaultRoute)
                Else : aTempRoutes.Add(oRoute.Name)
                End If
            Next oRoute
            aTempRoutes.Sort()
            aOptionRouteList.AddRange(aTempRoutes)
        End If

        asRouteList = aStockRouteList.ToArray
        asOptionRouteList = aOptionRouteList.ToArray

        oOrderSupport.DefaultRoute = COrderUtils.DefaultRoute

        ' Set Order Support for Stock
        ReDim Action(3)
        Action(0) = IOrder.enuOrderAction.enuBuy
        Action(1) = IOrder.enuOrderAction.enuSell
        Action(2) = IOrder.enuOrderAction.enuSellShort
        Action(3) = IOrder.enuOrderAction.enuBuyToCover

        'Plain Orders
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.enuStock, IOrder.enuOrderType.enuDalrizaMarket, Action, _
                                              asRouteList, New VTBase80.IOrder.enuTimeInForce() {VTBase80.IOrder.enuTimeInForce.enuGTC}, False)
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.enuOption, IOrder.enuOrderType.enuDalrizaMarket, Action, _
                                               asOptionRouteList, New VTBase80.IOrder.enuTimeInForce() {VTBase80.IOrder.enuTimeInForce.enuGTC}, False)

        'Limit Orders
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.enuStock, IOrder.enuOrderType.enuLimit, Action, _
                                               asRouteList, New VTBase80.IOrder.enuTimeInForce() {VTBase80.IOrder.enuTimeInForce.enuDay, VTBase80.IOrder.enuTimeInForce.enuGTC, VTBase80.IOrder.enuTimeInForce.enuIOC}, False)
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.enuOption, IOrder.enuOrderType.enuLimit, Action, _
                                               asOptionRouteList, New VTBase80.IOrder.enuTimeInForce() {VTBase80.IOrder.enuTimeInForce.enuDay, VTBase80.IOrder.enuTimeInForce.enuGTC, VTBase80.IOrder.enuTimeInForce.enuIOC}, False)

        'Stop Orders
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.enuStock, IOrder.enuOrderType.enuStop, Action, _
                                               asRouteList, New VTBase80.IOrder.enuTimeInForce() {VTBase80.IOrder.enuTimeInForce.enuOnClose}, False)
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.enuOption, IOrder.enuOrderType.enuStop, Action, _
                                               asOptionRouteList, New VTBase80.IOrder.enuTimeInForce() {VTBase80.IOrder.enuTimeInForce.enuOnClose}, False)

        'Market Orders
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.enuMutualFund, IOrder.enuOrderType.enuMarket, Action, _
                                       asRouteList, New VTBase80.IOrder.enuTimeInForce() {VTBase80.IOrder.enuTimeInForce.enuDay, VTBase80.IOrder.enuTimeInForce.enuGTC, VTBase80.IOrder.enuTimeInForce.enuIOC}, False)
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.enuStock, IOrder.enuOrderType.enuMarket, Action, _
                                       asRouteList, New VTBase80.IOrder.enuTimeInForce() {VTBase80.IOrder.enuTimeInForce.enuDay, VTBase80.IOrder.enuTimeInForce.enuGTC, VTBase80.IOrder.enuTimeInForce.enuIOC}, False)
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.enuOption, IOrder.enuOrderType.enuMarket, Action, _
                                               asOptionRouteList, New VTBase80.IOrder.enuTimeInForce() {VTBase80.IOrder.enuTimeInForce.enuDay, VTBase80.IOrder.enuTimeInForce.enuGTC, VTBase80.IOrder.enuTimeInForce.enuIOC}, False)

        'Market On Close
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.enuStock, IOrder.enuOrderType.enuDalrizaMOC, Action, _
                                        asRouteList, New VTBase80.IOrder.enuTimeInForce() {VTBase80.IOrder.enuTimeInForce.enuOnClose}, False)

        'Stop Limit Orders
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.enuStock, IOrder.enuOrderType.enuStopLimit, Action, _
                                    asRouteList, New VTBase80.IOrder.enuTimeInForce() {VTBase80.IOrder.enuTimeInForce.enuDay}, False)

        'OnBid
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.enuStock, IOrder.enuOrderType.enuBid, Action, _
                                              asRouteList, New VTBase80.IOrder.enuTimeInForce() {VTBase80.IOrder.enuTimeInForce.enuDay, VTBase80.IOrder.enuTimeInForce.enuGTC, VTBase80.IOrder.enuTimeInForce.enuIOC}, False)
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.enuOption, IOrder.enuOrderType.enuBid, Action, _
                                               asOptionRouteList, New VTBase80.IOrder.enuTimeInForce() {VTBase80.IOrder.enuTimeInForce.enuDay, VTBase80.IOrder.enuTimeInForce.enuGTC, VTBase80.IOrder.enuTimeInForce.enuIOC}, False)

        'OnOffer
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.enuStock, IOrder.enuOrderType.enuOffer, Action, _
                                             asRouteList, New VTBase80.IOrder.enuTimeInForce() {VTBase80.IOrder.enuTimeInForce.enuDay, VTBase80.IOrder.enuTimeInForce.enuGTC, VTBase80.IOrder.enuTimeInForce.enuIOC}, False)
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.enuOption, IOrder.enuOrderType.enuOffer, Action, _
                                              asOptionRouteList, New VTBase80.IOrder.enuTimeInForce() {VTBase80.IOrder.enuTimeInForce.enuDay, VTBase80.IOrder.enuTimeInForce.enuGTC, VTBase80.IOrder.enuTimeInForce.enuIOC}, False)

        ' Lets the dialog offer all-or-none; PlaceOrder turns that choice into the "G" instruction
        ' on the wire.
        oOrderSupport.AllorNone = True

        Return oOrderSupport
    End Function

    ''' <summary>
    ''' Cancels one order and waits up to Timeout seconds for the server to confirm it. The open
    ''' entry is re-keyed under a new number sharing the same token, a cancel message naming both
    ''' numbers is queued, and the method then blocks until neither number is in the open orders.
    ''' Returns False with sError on disconnect, an unknown number, or a timeout.
    ''' </summary>
    Private Overloads Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CancelOrder
        Dim bReturn As Boolean
        Dim oOriginalOrder As VTBase80.IOrder
        Dim oNewOrder As VTBase80.IOrder
        Dim oOrderCancelMessage As CMessageF_OrderCancel
        Dim sNewOrderNumber As String
        If mbLoggedIn = False Then
            sError = VCheck.modLocalize.TL("Broker '%1' is not connected.", Broker)
            Return False
        End If

        If mcolOpenOrders.ContainsOrder(sOrderNumber) Then
            ' Works on a clone of the open entry; the clone's fields supply the cancel message and
            ' the log lines.
            oOriginalOrder = mcolOpenOrders.Order(sOrderNumber).Clone()
        Else
            sError = VCheck.modLocalize.TL("The given order number does not exist to cancel: '%1'", sOrderNumber)
            Return False
        End If

        VTBase80.modMain.goProcess.ProcessMajor = VCheck.modLocalize.TL("Cancelling order: '%1'.", sOrderNumber)
        CLogUtils.LogIt(String.Format("{0}, {1}: {2} cancelling order (Order Number: {3}).", oOriginalOrder.Symbol, oOriginalOrder.Exchange, Broker, sOrderNumber), CLogUtils.enuLogFrequency.enuMedium)

        'Create new order for cancellation
        sNewOrderNumber = oOriginalOrder.Token & "-" & System.Guid.NewGuid.ToString
        oNewOrder = oOriginalOrder.Clone
        oNewOrder.OrderNumber = sNewOrderNumber
        oNewOrder.OrderEvent = VTBase80.IOrder.enuOrderEvent.enuCancelling

        ' The old key is removed before the new one is added, so at no point do two open entries
        ' represent this order. The replacement entry is marked as cancelling until a report or
        ' reject removes it.
        mcolOpenOrders.RemoveOrder(oOriginalOrder.OrderNumber)
        mcolOpenOrders.AddOrder(sNewOrderNumber, oNewOrder)

        oOrderCancelMessage = New CMessageF_OrderCancel(CMessage.enuSendTo.enuConnection, moFixServer.Connection.ConnectionID, oOriginalOrder.AccountName, sNewOrderNumber, _
                                                        oOriginalOrder.OrderNumber, oOriginalOrder.Symbol, oOriginalOrder.Country, oOriginalOrder.Exchange, _
                                                        CTranscendUtils.SymbolTypeToString(oOriginalOrder.SymbolType), CTranscendUtils.OrderActionToString(oOriginalOrder.OrderAction), Now.ToUniversalTime)
        moFixServer.Connection.AddMsgToSend(oOrderCancelMessage)

        'Wait for the order to get cancelled
        bReturn = WaitForOrderCancellation(oOriginalOrder.OrderNumber, sNewOrderNumber, TimeSpan.FromSeconds(Timeout))
        If bReturn Then
            CLogUtils.LogIt(String.Format("{0}, {1}: {2} order cancelled (Order Number: {3}).", oOriginalOrder.Symbol, oOriginalOrder.Exchange, Broker, sOrderNumber), CLogUtils.enuLogFrequency.enuMedium)
        Else
            sError = VCheck.modLocalize.TL("Attempting to cancel order#: '%1' has timed out.  Please try again later.", sOrderNumber)
            CLogUtils.LogIt(String.Format("{0}, {1}: {2} order cancellation failed (Order Number: {3}, Reason: {4})!", oOriginalOrder.Symbol, oOriginalOrder.Exchange, Broker, sOrderNumber, sError), CLogUtils.enuLogFrequency.enuMedium)
        End If

        Return bReturn
    End Function

    ''' <summary>
    ''' Cancels the matching open orders one at a time, through the blocking CancelOrder, and stops
    ''' at the first failure, leaving sError with that failure's text. Returns True when nothing
    ''' matches.
    ''' </summary>
    Private Overloads Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CancelOrders
        Dim bReturn As Boolean
        Dim oOrder As VTBase80.IOrder

        If mbLoggedIn = False Then
            sError = VCheck.modLocalize.TL("Broker '%1' is not connected.", Broker)
            Return False
        End If

        bReturn = True

        For Each oOrder In mcolOpenOrders.OrdersBySymbol(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
            ' Only orders whose event value is at most enuAccepted are cancelled, which depends on
            ' the order of the enum values. Orders already cancelling, replacing, filled or done
            ' are skipped.
            If oOrder.OrderEvent <= VTBase80.IOrder.enuOrderEvent.enuAccepted Then
                bReturn = bReturn And CancelOrder(oOrder.OrderNumber, sError)
                If Not bReturn Then Return False
            End If
        Next oOrder

        Return bReturn
    End Function

    ''' <summary>
    ''' Same as the overload above, but the orders are chosen by account, symbol and country only,
    ''' with no exchange or symbol type.
    ''' </summary>
    Private Overloads Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CancelOrders
        Dim bReturn As Boolean
        Dim oOrder As VTBase80.IOrder

        If mbLoggedIn = False Then
            sError = VCheck.modLocalize.TL("Broker '%1' is not connected.", Broker)
            Return False
        End If

        bReturn = True

        For Each oOrder In mcolOpenOrders.OrdersBySymbol(sAccountName, sSymbol, sCountry)
            If oOrder.OrderEvent <= VTBase80.IOrder.enuOrderEvent.enuAccepted Then
                bReturn = bReturn And CancelOrder(oOrder.OrderNumber, sError)
                If Not bReturn Then Return False
            End If
        Next oOrder

        Return bReturn
    End Function

    ''' <summary>
    ''' Selects the orders by underlyer, so option orders on the underlyer are cancelled along with
    ''' the stock orders.
    ''' </summary>
    Private Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean Implements IBrokerClient.CancelOrdersByUnderlyer
        Dim bReturn As Boolean
        Dim oOrder As IOrder

        If mbLoggedIn = False Then
            sError = TL("Broker '%1' is not connected.", Broker)
            Return False
        End If

        bReturn = True

        For Each oOrder In mcolOpenOrders.OrdersByUnderlyer(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
            If oOrder.OrderEvent <= IOrder.enuOrderEvent.enuAccepted Then
                bReturn = bReturn And CancelOrder(oOrder.OrderNumber, sError)
                If Not bReturn Then Return False
            End If
        Next oOrder

        Return bReturn

    End Function

    ''' <summary>
    ''' Unlike the symbol overloads, every open order in the account is cancelled, whatever its
    ''' state. An account with no open orders counts as failure, not as nothing to do.
    ''' </summary>
    Private Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CancelAllOrdersInAccount
        Dim bReturn As Boolean
        Dim oOrder As VTBase80.IOrder

        If mbLoggedIn = False Then
            sError = VCheck.modLocalize.TL("Broker '%1' is not connected.", Broker)
            Return False
        End If

        If mcolAccounts.ContainsAccount(sAccountName) Then
            If mcolOpenOrders.OrdersByAccount(sAccountName).Count > 0 Then
                For Each oOrder In mcolOpenOrders.OrdersByAccount(sAccountName)
                    bReturn = CancelOrder(oOrder.OrderNumber, sError)
                    If Not bReturn Then Return False
                Next oOrder
            Else : sError = VCheck.modLocalize.TL("The given account does not contain any open orders: '%1'.", sAccountName) : Return False
            End If
        Else : sError = VCheck.modLocalize.TL("The given account to cancel orders under does not exist: '%1'.", sAccountName) : Return False
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' Closes everything on one underlyer. First the trade plan is unapplied, and its failure
    ''' aborts the close. Then the orders are cancelled, and a failure there is only logged. Finally
    ''' each sub-position is closed through CloseSubPosition, and the loop stops at the first
    ''' failure. bConfirmValues is not read.
    ''' </summary>
    Private Function CloseEntirePosition(ByVal sAccountName As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bConfirmValues As Boolean, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CloseEntirePosition
        Dim bSuccess As Boolean = True
        Dim oPosition As IPositionManager
        Dim oSubPosition As IPosition
        Dim sLocalError As String

        If mbLoggedIn = False Then
            sError = VCheck.modLocalize.TL("Broker '%1' is not connected.", Broker)
            Return False
        End If

        If Not moTradePlanManager Is Nothing AndAlso Not moTradePlanManager.UnapplyTradePlan(sUnderlyer, sCountry, sExchange, nSymbolType, sError) Then
            Return False
        End If

        'Cancel Orders First
        If Not CancelOrdersByUnderlyer(sAccountName, sUnderlyer, sCountry, sExchange, nSymbolType, sLocalError) Then
            CLogUtils.LogIt(String.Format("{0}: Failed to cancel orders for symbol during position closure. Error: {1}", sUnderlyer, sLocalError), CLogUtils.enuLogFrequency.enuMedium)
        End If

        oPosition = mcolOpenPositions.Position(sAccountName, sUnderlyer, sCountry, sExchange, nSymbolType)
        If Not oPosition Is Nothing Then
            ' A manager with no sub-positions left is just removed from the open collection, and
            ' the call counts as a success.
            If oPosition.NumPositions > 0 Then
                For Each oSubPosition In oPosition.Positions()
                    ' If() short-circuits, so once one close fails, no further CloseSubPosition
                    ' runs before the loop exits.
                    bSuccess = If(bSuccess, CloseSubPosition(oSubPosition, sError), False)
                    If Not bSuccess Then Exit For
                Next oSubPosition
            Else : mcolOpenPositions.RemovePosition(oPosition)
            End If
        End If
        Return bSuccess
    End Function

    ''' <summary>
    ''' Closes one leg. Its orders are cancelled and its trade plan unapplied, and then the leg is
    ''' either dropped, when nothing is closeable, or flattened with an opposite market day order on
    ''' the default route. Returns True when the manager cannot be found. Only exceptions accepted
    ''' by FilterNativeException are caught and logged, which leaves the result False; any other
    ''' exception propagates.
    ''' </summary>
    Public Function CloseSubPosition(ByVal oSubPosition As VTBase80.IPosition, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CloseSubPosition
        Dim sNatvError As String = String.Empty
        Dim sLocalError As String
        Dim nSymbolAction As VTBase80.IOrder.enuOrderAction
        Dim oPosition As IPositionManager
        Try
            ' The result of the cancel is ignored, but sError may still be set by it; a later
            ' failure overwrites that text.
            With oSubPosition
                'Cancel Orders First
                CancelOrders(.AccountName, .Symbol, .Country, .Exchange, .SymbolType, sError)

                If Not moTradePlanManager Is Nothing AndAlso Not moTradePlanManager.UnapplyTradePlan(.UnderlyerSymbol, .UnderlyerCountry, .UnderlyerExchange, .UnderlyerSymbolType, sError) Then
                    Return False
                End If

                ' Sub-positions are filed under their underlyer, so an option leg is found through
                ' the underlyer key and not through its own symbol.
                oPosition = mcolOpenPositions.Position(.AccountName, .UnderlyerSymbol, .UnderlyerCountry, .UnderlyerExchange, .UnderlyerSymbolType)
            End With
            If Not oPosition Is Nothing Then
                ' A leg with zero closeable quantity is removed and announced as removed, and the
                ' manager goes too when that was its last leg.
                If oSubPosition.CloseableQuantity = 0 Then
                    oPosition.RemovePosition(oSubPosition)
                    moNotifyManager.NotifyPositionEvent(Name, CNotificationManager.enuPositionEvent.enuRemoved, oSubPosition)
                    If oPosition.NumPositions = 0 Then
                        ' Remove Position if there are no more positions in the position manager
                        mcolOpenPositions.RemovePosition(oPosition)
                    End If
                Else
                    ' The symbol field carries the underlyer and OptionContract carries the
                    ' option, which is the pair PlaceOrder expects when it builds an option order.
                    Dim tPlaceDetails As IBrokerClient.TypePlaceOrderDetails

                    'Place new order based off position
                    With tPlaceDetails
                        .sAccountName = oSubPosition.AccountName
                        .sSymbol = oSubPosition.UnderlyerSymbol
                        .OptionContract = oSubPosition.OptionContract
                        .nPeriodicity = oSubPosition.Periodicity
                        .nCompression = oSubPosition.Compression
                        ' The sign of the quantity chooses the side. For example, +300 becomes a
                        ' sell of 300 and -200 becomes a buy to cover of 200; the quantity is sent
                        ' as its absolute value.
                        If oSubPosition.CloseableQuantity > 0 Then nSymbolAction = IOrder.enuOrderAction.enuSell _
                        Else nSymbolAction = IOrder.enuOrderAction.enuBuyToCover
                        .nOrderAction = nSymbolAction
                        .nOrderType = IOrder.enuOrderType.enuMarket
                        .nOrderTIF = IOrder.enuTimeInForce.enuDay
                        .sOrderRoute = COrderUtils.DefaultRoute
                        .fQuantity = Math.Abs(oSubPosition.CloseableQuantity)
                    End With


                    ' A successful PlaceOrder only means the order was queued, so the position is
                    ' still open when this returns. It changes once the fills arrive as position
                    ' updates.
                    If PlaceOrder(tPlaceDetails, sLocalError) = False Then
                        sError = sLocalError
                        Return False
                    End If
                End If
            End If
            Return True

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, False)
        End Try
    End Function

    ''' <summary>
    ''' Closes every leg under every position manager of the account. The result is the And of each
    ''' CloseSubPosition result. An unknown account sets sError and returns False, the unassigned
    ''' default.
    ''' </summary>
    Private Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CloseAllPositionsInAccount
        Dim bReturn As Boolean
        Dim colPosition As Generic.List(Of VTBase80.IPositionManager)
        Dim oPosition As VTBase80.IPositionManager
        Dim oSubPosition As VTBase80.IPosition

        If mcolAccounts.ContainsAccount(sAccountName) Then
            colPosition = mcolOpenPositions.PositionsByAccount(sAccountName)
            bReturn = True
            For Each oPosition In colPosition
                For Each oSubPosition In oPosition.Positions
                    With oSubPosition
                        bReturn = bReturn And CloseSubPosition(oSubPosition, sError)
                        If Not bReturn Then Exit For
                    End With
                Next oSubPosition
            Next oPosition
        Else : sError = VCheck.modLocalize.TL("The account does not exist: '%1'", sAccountName)
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' Closes only legs with a positive aggregate quantity, across all accounts.
    ''' </summary>
    Private Function CloseLongPositions(ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CloseLongPositions
        Dim bReturn As Boolean
        Dim oPosition As VTBase80.IPositionManager
        Dim oSubPosition As VTBase80.IPosition

        bReturn = True
        For Each oPosition In mcolOpenPositions.Positions
            For Each oSubPosition In oPosition.Positions
                If oSubPosition.AggregateQuantity > 0 Then
                    With oSubPosition
                        bReturn = bReturn And CloseSubPosition(oSubPosition, sError)
                        If Not bReturn Then Exit For
                    End With
                End If
            Next oSubPosition
        Next oPosition
        Return bReturn
    End Function

    ''' <summary>
    ''' Closes only legs with a negative aggregate quantity, across all accounts.
    ''' </summary>
    Private Function CloseShortPositions(ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CloseShortPositions
        Dim bReturn As Boolean
        Dim oPosition As VTBase80.IPositionManager
        Dim oSubPosition As VTBase80.IPosition

        bReturn = True
        For Each oPosition In mcolOpenPositions.Positions
            For Each oSubPosition In oPosition.Positions
                If oSubPosition.AggregateQuantity < 0 Then
                    With oSubPosition
                        bReturn = bReturn And CloseSubPosition(oSubPosition, sError)
                        If Not bReturn Then Exit For
                    End With
                End If
            Next oSubPosition
        Next oPosition
        Return bReturn
    End Function

    ''' <summary>
    ''' Closes every leg of every open position in all accounts, one CloseSubPosition at a time.
    ''' </summary>
    Private Function CloseAllPositions(ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.CloseAllPositions
        Dim bReturn As Boolean
        Dim oPosition As VTBase80.IPositionManager
        Dim oSubPosition As VTBase80.IPosition

        bReturn = True
        For Each oPosition In mcolOpenPositions.Positions
            For Each oSubPosition In oPosition.Positions
                With oSubPosition
                    bReturn = bReturn And CloseSubPosition(oSubPosition, sError)
                    If Not bReturn Then Exit For
                End With
            Next oSubPosition
        Next oPosition
        Return bReturn
    End Function


    ''' <summary>
    ''' Accounts come only from the server snapshot, so creating, resetting and deleting accounts
    ''' always fail with an explanatory message.
    ''' </summary>
    Private Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As VTBase80.ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.AddAccount
        sError = VCheck.modLocalize.TL("Account creation is not supported in Transcend.") : Return False
    End Function

    Private Function ResetAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.ResetAccount
        sError = VCheck.modLocalize.TL("Account reset is not supported in Transcend.") : Return False
    End Function

    Private Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.DeleteAccount
        sError = VCheck.modLocalize.TL("Account deletion is not supported in Transcend.") : Return False
    End Function

    ''' <summary>
    ''' Always returns False with the message. The catch is there only for the FilterNativeException
    ''' logging pattern that the other handlers use.
    ''' </summary>
    Public Function DeleteAllAccounts(ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.DeleteAllAccounts
        Dim sNatvError As String = String.Empty
        Try
            sError = VCheck.modLocalize.TL("Account deletion is not supported in Transcend.")
            Return False

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, False)
        End Try
    End Function

    ''' <summary>
    ''' Requires login and an account name known to the collection. Marks the account as default and
    ''' notifies the sinks; an unknown name returns False without any change.
    ''' </summary>
    Private Function SetDefaultAccount(ByVal sAccountName As String) As Boolean Implements VTBase80.IBrokerClient.SetDefaultAccount
        If mbLoggedIn = False Then Return False

        If mcolAccounts.ContainsAccount(sAccountName) Then
            mcolAccounts.SetDefaultAccount(sAccountName)
            moNotifyManager.NotifyAccountEvent(Broker, CNotificationManager.enuAccountEvent.enuDefaultAccountChanged, mcolAccounts.Account(sAccountName))
            Return True
        End If
    End Function

    ''' <summary>
    ''' Validates the request, builds a local order, records it in the open orders, and queues a
    ''' new-order-single message. On success sOrderToken receives the new token; on failure it
    ''' receives the localized reason. True means queued, not accepted: acceptance arrives later as
    ''' an execution report.
    ''' </summary>
    Private Function PlaceOrder(ByVal tOrderDetails As VTBase80.IBrokerClient.TypePlaceOrderDetails, ByRef sOrderToken As String) As Boolean Implements VTBase80.IBrokerClient.PlaceOrder
        Dim nQuantity As Integer
        Dim sAllorNone As String
        Dim sSide As String
        Dim cOrdType As Char
        Dim cTif As Char
        Dim bCall As Boolean
        Dim sSymbolType As String
        Dim dStrikePrice As Double
        Dim fExpiration As DateTime
        Dim oOrderSingleMessage As CMessageD_OrderSingle
        Dim oOrder As VTBase80.IOrder
        Dim oRoute As VTBase80.IRoute
        Dim oNSSymbol As VTBase80.INSSymbol

        If mbLoggedIn = False Then
            sOrderToken = VCheck.modLocalize.TL("Broker '%1' is not connected.", Broker)
            Return False
        Else
            If mcolAccounts.ContainsAccount(tOrderDetails.sAccountName) = False Then
                sOrderToken = VCheck.modLocalize.TL("The given account to place the order under does not exist: '%1'.", tOrderDetails.sAccountName)
                Return False
            End If
        End If

        ' Symbols are looked up in the broker's fixed country, "US". For options the caller passes
        ' the underlyer symbol, so the type check here applies to the underlyer.
        If moOTUtility.GetSymbolInfo(tOrderDetails.sSymbol, Country, oNSSymbol) Then
            If oNSSymbol.SymbolType <> VTBase80.enuSymbolType.enuStock AndAlso oNSSymbol.SymbolType <> VTBase80.enuSymbolType.enuOption Then
                sOrderToken = VCheck.modLocalize.TL("Symbol type is not supported with Transcend Broker!")
                Return False
            End If

            'Market Orders Do Not Have Stop Prices
            If COrderUtils.IsMarketOrder(tOrderDetails.nOrderType) Then
                ' Cleared so that a stale stop price from the dialog is not sent with a market
                ' order.
                tOrderDetails.dStopPrice = 0
            End If

            'Validate Order Route
            If StrComp(tOrderDetails.sOrderRoute, COrderUtils.DefaultRoute, CompareMethod.Text) = 0 Then
                'Utilize Default Route
                If oNSSymbol.SymbolType = VTBase80.enuSymbolType.enuStock Then
                    oRoute = mcolStockRoutes.DefaultRoute
                Else : oRoute = mcolOptionRoutes.DefaultRoute
                End If
            ElseIf oNSSymbol.SymbolType = VTBase80.enuSymbolType.enuStock AndAlso mcolStockRoutes.ContainsRoute(tOrderDetails.sOrderRoute) Then
                'Utilize Stock Route
                oRoute = mcolStockRoutes.Route(tOrderDetails.sOrderRoute)
            ElseIf oNSSymbol.SymbolType = VTBase80.enuSymbolType.enuOption AndAlso mcolOptionRoutes.ContainsRoute(tOrderDetails.sOrderRoute) Then
                'Utilize Option Route
                oRoute = mcolOptionRoutes.Route(tOrderDetails.sOrderRoute)
            End If

            ' oRoute stays Nothing when the name is neither the default placeholder (compared
            ' case-insensitively) nor a route in the collection for the symbol's type. For
            ' example, an option order naming a stock-only route fails here.
            If oRoute Is Nothing Then
                sOrderToken = VCheck.modLocalize.TL("The order route could not be found or is not supported!")
                Return False
            End If

            ' The token is the last group of a new GUID, twelve hex digits. The order number is
            ' the token, a hyphen and a second GUID. OrderGXTToNS takes the part before the first
            ' hyphen as the token, so server copies of this order, and of its cancel or replace
            ' numbers, map back to the same token.
            sOrderToken = System.Guid.NewGuid.ToString.Split("-"c)(4)

            oOrder = New COrder
            oOrder.OrderNumber = sOrderToken & "-" & System.Guid.NewGuid.ToString
            oOrder.OrderDate = Now
            oOrder.Token = sOrderToken
            oOrder.OrderAction = tOrderDetails.nOrderAction
            oOrder.OrderEvent = IOrder.enuOrderEvent.enuSubmitted
            oOrder.OrderType = tOrderDetails.nOrderType
            oOrder.Route = oRoute.Name
            oOrder.TimeInForce = tOrderDetails.nOrderTIF
            oOrder.AccountName = tOrderDetails.sAccountName
            ' With a contract present, the order's own symbol, type and contract describe the
            ' option, while the underlyer fields set just below still describe the looked-up
            ' symbol.
            If Not tOrderDetails.OptionContract Is Nothing Then
                oOrder.Symbol = tOrderDetails.OptionContract.Symbol
                oOrder.Country = oNSSymbol.Country
                oOrder.Exchange = oNSSymbol.Exchange
                oOrder.SymbolType = enuSymbolType.enuOption
                oOrder.OptionContract = tOrderDetails.OptionContract
            Else
                oOrder.Symbol = oNSSymbol.Symbol
                oOrder.Country = oNSSymbol.Country
                oOrder.Exchange = oNSSymbol.Exchange
                oOrder.SymbolType = oNSSymbol.SymbolType
            End If
            oOrder.UnderlyerSymbol = oNSSymbol.Symbol
            oOrder.UnderlyerCountry = oNSSymbol.Country
            oOrder.UnderlyerExchange = oNSSymbol.Exchange
            oOrder.UnderlyerSymbolType = oNSSymbol.SymbolType
            oOrder.PriceFactor = oNSSymbol.PriceFactor
            oOrder.Margin = oNSSymbol.Margin
            oOrder.Periodicity = tOrderDetails.nPeriodicity
            oOrder.Compression = tOrderDetails.nCompression
            ' QuantityRemaining starts equal to Quantity; execution reports then overwrite it with
            ' the server's remaining count.
            oOrder.Quantity = tOrderDetails.fQuantity
            oOrder.QuantityRemaining = oOrder.Quantity
            oOrder.StopPrice = tOrderDetails.dStopPrice
            oOrder.LimitPrice = tOrderDetails.dLimitPrice
            ' OrderAtTime is set only when a time trigger is requested, and the trigger time is
            ' not included in the outgoing message.
            If tOrderDetails.bTimeTrigger Then
                oOrder.OrderAtTime = tOrderDetails.dTriggerTime
            End If

            ' "G" is the all-or-none instruction sent on the wire; an empty string means none.
            If tOrderDetails.bAllOrNone Then
                sAllorNone = "G"
            Else
                sAllorNone = ""
            End If

            ' Orders flagged bPctChange are sent but never put in the open collection, so later
            ' execution reports for them find no order and are ignored.
            If Not tOrderDetails.bPctChange Then
                mcolOpenOrders.AddOrder(oOrder.OrderNumber, oOrder)
            End If

            With oOrder
                ' CInt rounds to the nearest integer, so a fractional quantity such as 10.4 goes
                ' out as 10.
                nQuantity = CInt(.Quantity)
                sSide = CTranscendUtils.OrderActionToString(.OrderAction)
                cOrdType = CTranscendUtils.OrderTypeToChar(.OrderType)
                cTif = CTranscendUtils.OrderTIFToChar(.TimeInForce)
                sSymbolType = CTranscendUtils.SymbolTypeToString(.SymbolType)
                ' For stock orders the expiry, call flag and strike keep their default values.
                If Not .OptionContract Is Nothing Then
                    fExpiration = .OptionContract.ExpirationDate
                    bCall = .OptionContract.Call
                    dStrikePrice = .OptionContract.StrikePrice
                End If
                ' The message names the underlyer symbol, and the option details travel in the
                ' expiry, call and strike arguments. It also passes a time two days ahead and the
                ' current UTC time.
                oOrderSingleMessage =
                    New CMessageD_OrderSingle(CMessage.enuSendTo.enuConnection, moFixServer.Connection.ConnectionID, .AccountName,
                                              .OrderNumber, .UnderlyerSymbol, .Country, .Exchange, sSymbolType, fExpiration, bCall,
                                              dStrikePrice, nQuantity, sSide, cOrdType,
                                              cTif, Now.AddDays(2), .LimitPrice, .StopPrice, .Route, sAllorNone, False, Now.ToUniversalTime())
            End With
            moFixServer.Connection.AddMsgToSend(oOrderSingleMessage)
            Return True
        Else
            sOrderToken = VCheck.modLocalize.TL("The given symbol does not exist: '%1'.", tOrderDetails.sSymbol)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sends a cancel/replace that keeps the original quantity, side, order type and time in force,
    ''' changing only the route, the prices and the all-or-none flag. It does not wait: the open
    ''' entry is re-keyed under a new number in the replacing state, and MessageOrder or the
    ''' execution reports settle it later.
    ''' </summary>
    Private Function ReplaceOrder(ByVal sOrderNumber As String, ByVal tOrderDetails As VTBase80.IBrokerClient.TypePlaceOrderDetails, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.ReplaceOrder
        Dim dCall As Boolean
        Dim sAllOrNone As String

        Dim dStrikePrice As Double
        Dim dExpiration As DateTime
        Dim nQuantity As Integer
        Dim nSymbolAction As VTBase80.IOrder.enuOrderAction
        Dim cOrdType As Char
        Dim cTif As Char

        Dim dLimitPrice As Double
        Dim dStopPrice As Double
        Dim sRoute As String

        Dim oOriginalOrder As VTBase80.IOrder
        Dim oNewOrder As VTBase80.IOrder

        ' A missing number fails here with an unlocalized message; the method does not check the
        ' login flag.
        oOriginalOrder = mcolOpenOrders.Order(sOrderNumber)
        If oOriginalOrder Is Nothing Then
            sError = "The order does not exist or client has no knowledge of the order."
            Return False
        End If

        ' The order must be in a replaceable state, as judged by COrderUtils.IsOrderReplaceable,
        ' before anything is changed.
        If COrderUtils.IsOrderReplaceable(oOriginalOrder.OrderEvent) = False Then
            sError = "The order is not in a replaceable state, please try again later."
            Return False
        End If

        Dim oRoute As VTBase80.IRoute
        ' Route resolution works as in PlaceOrder but uses the original order's symbol type, so a
        ' replacement cannot move an order between the stock and option route sets.
        If StrComp(tOrderDetails.sOrderRoute, COrderUtils.DefaultRoute, CompareMethod.Text) = 0 Then
            'Utilize Default Route
            If oOriginalOrder.SymbolType = VTBase80.enuSymbolType.enuStock Then
                oRoute = mcolStockRoutes.DefaultRoute
            Else : oRoute = mcolOptionRoutes.DefaultRoute
            End If
        ElseIf oOriginalOrder.SymbolType = VTBase80.enuSymbolType.enuStock AndAlso mcolStockRoutes.ContainsRoute(tOrderDetails.sOrderRoute) Then
            'Utilize Stock Route
            oRoute = mcolStockRoutes.Route(tOrderDetails.sOrderRoute)
        ElseIf oOriginalOrder.SymbolType = VTBase80.enuSymbolType.enuOption AndAlso mcolOptionRoutes.ContainsRoute(tOrderDetails.sOrderRoute) Then
            'Utilize Option Route
            oRoute = mcolOptionRoutes.Route(tOrderDetails.sOrderRoute)
        End If

        If oRoute Is Nothing Then
            sError = VCheck.modLocalize.TL("The order route could not be found or is not supported!")
            Return False
        End If

        Dim sPriorOrderNumber As String
        Dim sNewOrderNumber As String
        Dim sAccountName As String
        Dim sUnderlyer As String
        Dim sCountry As String
        Dim sExchange As String
        Dim sSymbolType As String

        sPriorOrderNumber = oOriginalOrder.OrderNumber
        ' The new number reuses the original token with a fresh GUID, so MessageOrder's token
        ' lookup can match the server's replacement to this entry.
        sNewOrderNumber = oOriginalOrder.Token & "-" & System.Guid.NewGuid.ToString
        sAccountName = oOriginalOrder.AccountName
        sUnderlyer = oOriginalOrder.UnderlyerSymbol
        sCountry = oOriginalOrder.Country
        sExchange = oOriginalOrder.Exchange
        sSymbolType = CTranscendUtils.SymbolTypeToString(oOriginalOrder.SymbolType)
        If oOriginalOrder.OptionContract IsNot Nothing Then
            dExpiration = oOriginalOrder.OptionContract.ExpirationDate
            dCall = oOriginalOrder.OptionContract.Call
            dStrikePrice = oOriginalOrder.OptionContract.StrikePrice
        End If
        ' Quantity is taken from the original order, so a change of quantity in tOrderDetails is
        ' not sent.
        nQuantity = CInt(oOriginalOrder.Quantity)
        nSymbolAction = oOriginalOrder.OrderAction
        cOrdType = CTranscendUtils.OrderTypeToChar(oOriginalOrder.OrderType)
        cTif = CTranscendUtils.OrderTIFToChar(oOriginalOrder.TimeInForce)
        sRoute = oRoute.Name
        dLimitPrice = tOrderDetails.dLimitPrice
        dStopPrice = tOrderDetails.dStopPrice

        ' The new prices are written onto the original object before it is cloned, so the
        ' replacing entry shows the requested stop and limit. Only the price that fits the order
        ' type is copied.
        If COrderUtils.IsStopOrder(oOriginalOrder.OrderType) Then oOriginalOrder.StopPrice = dStopPrice
        If COrderUtils.IsLimitOrder(oOriginalOrder.OrderType) Then oOriginalOrder.LimitPrice = dLimitPrice

        If tOrderDetails.bAllOrNone Then
            sAllOrNone = "G"
        Else
            sAllOrNone = ""
        End If


        'Create new order, it will receive an acknowledgement
        'letting us know the order has been replaced
        oNewOrder = oOriginalOrder.Clone()
        ' Re-keyed under the new number and marked as replacing; the old key is removed before the
        ' new one is added, as in CancelOrder.
        oNewOrder.OrderNumber = sNewOrderNumber
        oNewOrder.OrderEvent = IOrder.enuOrderEvent.enuReplacing
        mcolOpenOrders.RemoveOrder(oOriginalOrder.OrderNumber)
        mcolOpenOrders.AddOrder(sNewOrderNumber, oNewOrder)

        Dim oOrderReplaceMessage As CMessageG_OrderCancelReplace

        ' The prior number identifies the order being replaced and the new number identifies the
        ' replacement.
        oOrderReplaceMessage = New CMessageG_OrderCancelReplace(CMessage.enuSendTo.enuConnection, moFixServer.Connection.ConnectionID, sAccountName,
                                                                sNewOrderNumber, sPriorOrderNumber, sUnderlyer, sCountry, sExchange, sSymbolType, dExpiration,
                                                                dCall, dStrikePrice, nQuantity, CTranscendUtils.OrderActionToString(nSymbolAction), cOrdType, cTif,
                                                                Now.AddDays(2), dLimitPrice, dStopPrice, sRoute, sAllOrNone, False, Now.ToUniversalTime())
        moFixServer.Connection.AddMsgToSend(oOrderReplaceMessage)
        Return True
    End Function

    ''' <summary>
    ''' These Advise and Unadvise members pass straight through to the shared notification manager,
    ''' keyed by the Broker string, which keeps each sink list separate per broker.
    ''' </summary>
    Private Sub AdviseBrokerEvents(ByVal oNotify As VTBase80.IBrokerEventsNotify, ByRef sHandle As String) Implements VTBase80.IBrokerClient.AdviseBrokerEvents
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

    ''' <summary>
    ''' Importing a portfolio is not supported and always throws ApplicationException.
    ''' </summary>
    Private Sub ImportPortfolio(ByVal sDBPath As String) Implements VTBase80.IBrokerClient.ImportPortfolio
        Throw New ApplicationException("Feature is not supported for Contoso Brokerage!")
    End Sub

    ''' <summary>
    ''' Simulation, real-time and end-of-day modes are accepted; any other mode is reported
    ''' unsupported.
    ''' </summary>
    Private Function SupportedMode(ByVal nMode As VTBase80.enuMode) As Boolean Implements VTBase80.IBrokerClient.SupportedMode
        Return nMode = VTBase80.enuMode.enuModeSimulation Or nMode = VTBase80.enuMode.enuModeRealTime Or nMode = VTBase80.enuMode.enuModeEndOfDay
    End Function

    ''' <summary>
    ''' Order notifications are not kept by this client, so both notification members are empty.
    ''' </summary>
    Private Sub AddOpenNotification(ByVal oNotification As VTBase80.IOrderNotification) Implements VTBase80.IBrokerClient.AddOpenNotification
        'Does Nothing
    End Sub

    Private Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements VTBase80.IBrokerClient.ClearOpenNotifications
        'Does Nothing
    End Sub

    ''' <summary>
    ''' Rejects trade plans on FX spot or futures symbols, using the futures message for both; every
    ''' other symbol type passes.
    ''' </summary>
    Private Function ValidateTradePlan(ByVal oTradePlan As VTBase80.ITradePlan, ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.ValidateTradePlan
        If oTradePlan.SymbolType = enuSymbolType.enuFXSpot OrElse oTradePlan.SymbolType = enuSymbolType.enuFuture Then
            sError = VCheck.modLocalize.TL("Futures are not supported with '%1'.", Broker)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Both portfolio-processing members do nothing. Positions are kept current by server messages
    ''' instead.
    ''' </summary>
    Private Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) Implements VTBase80.IBrokerClient.ProcessSymbolPortfolio

    End Sub

    Public Overloads Sub ProcessEntirePortfolio(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) Implements VTBase80.IBrokerClient.ProcessEntirePortfolio
        Dim sNatvError As String = String.Empty
        Try

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, False)
        End Try
    End Sub


    ''' <summary>
    ''' Always allows closing, because this client has no time lock on positions.
    ''' </summary>
    Private Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, _
                                           ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, _
                                           ByRef sError As String) As Boolean Implements VTBase80.IBrokerClient.SafeToClosePosition
        'No time lock with transcend
        Return True
    End Function
    ''' <summary>
    ''' Symbols are sent to the server unchanged, so no broker-specific mapping is needed.
    ''' </summary>
    Private Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType) As String Implements VTBase80.IBrokerClient.GetBrokerSymbol
        Return sSymbol
    End Function


    ''' <summary>
    ''' Returns the account name passed to Connect, so it stays empty until the first Connect. Some
    ''' notifications are keyed by Name and others by Broker.
    ''' </summary>
    Private ReadOnly Property Name() As String Implements VTBase80.IBrokerClient.Name
        Get
            Return msAccountName
        End Get
    End Property

    ''' <summary>
    ''' A constant broker identifier, used as the key for every notification-manager call and in the
    ''' not-connected messages.
    ''' </summary>
    Private ReadOnly Property Broker() As String Implements VTBase80.IBrokerClient.Broker
        Get
            Return "GXTrader"
        End Get
    End Property

    Private ReadOnly Property PaperBased() As Boolean Implements VTBase80.IBrokerClient.PaperBased
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' True only after logon has fully completed, not merely after the session has opened.
    ''' </summary>
    Private ReadOnly Property Connected() As Boolean Implements VTBase80.IBrokerClient.Connected
        Get
            Return mbLoggedIn
        End Get
    End Property

    Private ReadOnly Property AllowNaked() As Boolean Implements VTBase80.IBrokerClient.AllowNaked
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing while disconnected, because the collection is then Nothing and the getter
    ''' falls through to the default.
    ''' </summary>
    Private ReadOnly Property DefaultAccount() As VTBase80.IAccount Implements VTBase80.IBrokerClient.DefaultAccount
        Get
            If Not mcolAccounts Is Nothing Then Return mcolAccounts.DefaultAccount
        End Get
    End Property

    Private ReadOnly Property AccountCollection() As VTBase80.IAccountCollection Implements VTBase80.IBrokerClient.AccountCollection
        Get
            Return mcolAccounts
        End Get
    End Property

    ''' <summary>
    ''' Confirmations are not tracked, so both confirmation collections are Nothing.
    ''' </summary>
    Private ReadOnly Property OpenConfirmationCollection() As VTBase80.IOrderCollection Implements VTBase80.IBrokerClient.OpenConfirmationCollection
        Get
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property OpenOrderCollection() As VTBase80.IOrderCollection Implements VTBase80.IBrokerClient.OpenOrderCollection
        Get
            Return mcolOpenOrders
        End Get
    End Property

    Private ReadOnly Property HistConfirmationCollection() As VTBase80.IOrderCollection Implements VTBase80.IBrokerClient.HistConfirmationCollection
        Get
            Return Nothing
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

    ''' <summary>
    ''' Fixed country code used for every symbol lookup in this client.
    ''' </summary>
    Private ReadOnly Property Country() As String Implements VTBase80.IBrokerClient.Country
        Get
            Return "US"
        End Get
    End Property

    Private ReadOnly Property UserID() As String Implements VTBase80.IBrokerClient.UserID
        Get
            Return msUserID
        End Get
    End Property

    ''' <summary>
    ''' Exposes the saved password, which is empty after Disconnect or a failed Connect.
    ''' </summary>
    Private ReadOnly Property Password() As String Implements VTBase80.IBrokerClient.Password
        Get
            Return msPassword
        End Get
    End Property

    ''' <summary>
    ''' Seconds to wait for logon and for cancel confirmation, as passed to the last Connect.
    ''' </summary>
    Private ReadOnly Property Timeout() As Integer Implements VTBase80.IBrokerClient.Timeout
        Get
            Return mnTimeout
        End Get
    End Property

    ''' <summary>
    ''' Host, port and client ID are fixed empty or zero values, because the address comes from the
    ''' INI files and the gateways.
    ''' </summary>
    Private ReadOnly Property Host() As String Implements VTBase80.IBrokerClient.Host
        Get
            Return ""
        End Get
    End Property

    Private ReadOnly Property Port() As Integer Implements VTBase80.IBrokerClient.Port
        Get
            Return 0
        End Get
    End Property

    Private ReadOnly Property ClientID() As Integer Implements VTBase80.IBrokerClient.ClientID
        Get
            Return 0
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

    ''' <summary>
    ''' Reports the value given to Connect; OrderSupport does not use it.
    ''' </summary>
    Private ReadOnly Property MaxLeverage() As Single Implements VTBase80.IBrokerClient.MaxLeverage
        Get
            Return mfMaxLeverage
        End Get
    End Property

    ''' <summary>
    ''' Forex is not used, so both forex members return the constant "Default".
    ''' </summary>
    Private ReadOnly Property ForexSpotCode() As String Implements VTBase80.IBrokerClient.ForexSpotCode
        Get
            Return "Default"
        End Get
    End Property

    Private ReadOnly Property ForexContributor() As String Implements VTBase80.IBrokerClient.ForexContributor
        Get
            Return "Default"
        End Get
    End Property
#Region " frmNSManager Events "
    ''' <summary>
    ''' Makes the chosen account the only default by flipping the flag on every account, and
    ''' notifies the sinks. The choice is saved to the INI only while logged in, so the next Connect
    ''' can restore it.
    ''' </summary>
    Private Sub moNSManager_OnAccountChanged(ByVal sAccountName As String) Handles moNSManager.OnAccountChanged
        Dim sNatvError As String = String.Empty
        Dim oAccount As IAccount
        Dim oINI As CIni
        Try
            For Each oAccount In mcolAccounts.Accounts
                If StrComp(oAccount.AccountName, sAccountName, CompareMethod.Text) = 0 Then
                    If Me.mbLoggedIn = True Then
                        oINI = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
                        oINI.SaveData(INI_SECTION, INI_ITEM_DEFAULT_ACCOUNT, oAccount.AccountName)
                        oINI.Dispose()
                    End If
                    ' Sets the account's flag directly, without going through
                    ' mcolAccounts.SetDefaultAccount as the SetDefaultAccount member does.
                    oAccount.DefaultAccount = True
                    moNotifyManager.NotifyAccountEvent(Broker, CNotificationManager.enuAccountEvent.enuDefaultAccountChanged, oAccount)
                Else
                    oAccount.DefaultAccount = False
                End If
            Next oAccount

            Exit Sub
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub

    ''' <summary>
    ''' The window's cancel runs the blocking CancelOrder, so the dialog waits until the server
    ''' confirms or Timeout passes, and then any error is shown.
    ''' </summary>
    Private Sub moNSManager_OnCancelOrder(ByVal sOrderNumber As String) Handles moNSManager.OnCancelOrder
        Dim sNatvError As String = String.Empty
        Dim sLocalError As String
        Try
            If Not Me.CancelOrder(sOrderNumber, sLocalError) Then
                If Not moNSManager Is Nothing Then moNSManager.ShowError(sLocalError)
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Cancels the whole account through CancelAllOrdersInAccount and shows the first failure.
    ''' </summary>
    Private Sub moNSManager_OnCancelAllOrdersByAcct(ByVal sAccountName As String) Handles moNSManager.OnCancelAllOrdersByAcct
        Dim sNatvError As String = String.Empty
        Dim sLocalError As String
        Try
            If Not CancelAllOrdersInAccount(sAccountName, sLocalError) Then
                If Not moNSManager Is Nothing Then moNSManager.ShowError(sLocalError)
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub

    ''' <summary>
    ''' The manager ID locates the position manager, and the symbol and type then locate the leg;
    ''' the account name is used only in the error text.
    ''' </summary>
    Private Sub moNSManager_OnClosePosition(ByVal sAccountName As String, ByVal sManagerID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType) Handles moNSManager.OnClosePosition
        Dim sNatvError As String = String.Empty
        Dim bReturn As Boolean
        Dim sError As String
        Dim oPositionManager As IPositionManager
        Dim oPosition As IPosition
        Try
            'Pass ManagerID for account and symbol just for error message assistance
            oPositionManager = mcolOpenPositions.Position(sManagerID)
            ' bReturn stays False on every lookup failure, so the error chosen in these branches
            ' is always the one displayed.
            If Not oPositionManager Is Nothing Then
                oPosition = oPositionManager.Position(sSymbol, nSymbolType)
                If Not oPosition Is Nothing Then
                    bReturn = CloseSubPosition(oPosition, sError)
                Else : sError = VCheck.modLocalize.TL("The position for symbol '%1' under account '%2' could not be found.", sSymbol, sAccountName)
                End If
            Else : sError = VCheck.modLocalize.TL("The position manager for symbol '%1' under account '%2' could not be found.", sSymbol, sAccountName)
            End If

            If Not bReturn Then
                If Not moNSManager Is Nothing Then moNSManager.ShowError(sError)
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub


    ''' <summary>
    ''' Closes each position manager in turn with CloseEntirePosition, using the manager's account
    ''' and symbol, and shows the first error in the window.
    ''' </summary>
    Private Sub moNSManager_OnCloseAllPositions() Handles moNSManager.OnCloseAllPositions
        Dim sNatvError As String = String.Empty
        Dim sError As String
        Dim oPosition As IPositionManager
        Try
            For Each oPosition In mcolOpenPositions.Positions
                With oPosition
                    If Not CloseEntirePosition(.AccountName, .Symbol, .Country, .Exchange, .SymbolType, False, sError) Then
                        If Not moNSManager Is Nothing Then
                            moNSManager.ShowError(sError)
                            Exit Sub
                        End If
                    End If
                End With
            Next oPosition

            Exit Sub
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the account's positions through CloseAllPositionsInAccount and shows its error if
    ''' that fails.
    ''' </summary>
    Private Sub moNSManager_OnCloseAllPositionsByAcct(ByVal sAccountName As String) Handles moNSManager.OnCloseAllPositionsByAcct
        Dim sNatvError As String = String.Empty
        Dim sLocalError As String
        Try
            If Not CloseAllPositionsInAccount(sAccountName, sLocalError) Then
                If Not moNSManager Is Nothing Then moNSManager.ShowError(sLocalError)
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the order dialog for an account and turns its result into a place request. Option
    ''' symbols are resolved through the options chain into a contract, and the quantity is
    ''' converted from units of the underlying into contracts. Every failure is reported in the
    ''' window and no order is sent.
    ''' </summary>
    Private Sub moNSManager_OnPlaceOrder(ByVal sAccountName As String) Handles moNSManager.OnPlaceOrder
        Dim sNatvError As String = String.Empty
        Dim tOrderDetails As VTBase80.IBrokerClient.TypePlaceOrderDetails
        Dim sOrderToken As String
        Dim odlgNewOrder As frmOrderSetup
        Dim oOrder As IOrder
        Dim oSymbolInfo As INSSymbol
        Dim oSymbolInfoUnderlyer As INSSymbol
        Dim oPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim oOptionable As IOptionable
        Dim oOptionContract As IOptionContract

        Dim bCall As Boolean
        Dim dUnderlyer As String
        Dim sOSI As String
        Dim dExpiration As Date
        Dim fStrikePrice As Single

        Dim oDialogResult As System.Windows.Forms.DialogResult

        Try
            odlgNewOrder = New frmOrderSetup
            oOrder = New VTBrokerageUtility80.COrder
            With oOrder
                .AccountName = sAccountName
            End With

            ' The dialog gets the current capability table from OrderSupport, built again on every
            ' click.
            odlgNewOrder.Initialize(oOrder, Me.OrderSupport, False, False, True)

            ' Display Symbol Entry.
            oDialogResult = odlgNewOrder.ShowDialog(moNSManager)
            If oDialogResult = Windows.Forms.DialogResult.OK Then
                odlgNewOrder.GetValues(oOrder)
                ' The symbol lookup uses the broker's fixed country; a symbol that cannot be found
                ' is reported in the Else branch below.
                moOTUtility.GetSymbolInfo(oOrder.Symbol, Country, oSymbolInfo)
                If Not oSymbolInfo Is Nothing Then
                    moOTUtility.GetCurrentPC(oPeriodicity, nCompression)
                    oOrder.Country = oSymbolInfo.Country
                    oOrder.Exchange = oSymbolInfo.Exchange
                    oOrder.SymbolType = oSymbolInfo.SymbolType
                    oOrder.Periodicity = oPeriodicity
                    oOrder.Compression = nCompression
                    ' The token is cleared here because PlaceOrder issues a fresh one.
                    oOrder.Token = ""

                    If oSymbolInfo.SymbolType = enuSymbolType.enuOption Then
                        ' Splits the option symbol into call flag, underlyer, expiry and strike;
                        ' the underlyer then locates the chain, and the rebuilt OSI symbol selects
                        ' the contract.
                        If VTUtility80.modOptionsUtils.ParseOptionSymbol(oSymbolInfo.Symbol, bCall, dUnderlyer, dExpiration, fStrikePrice) Then
                            moOTUtility.GetSymbolInfo(dUnderlyer, Country, oSymbolInfoUnderlyer)
                            If Not oSymbolInfoUnderlyer Is Nothing Then
                                oOptionable = goGlobals.goOptionsDataManager.LoadOptionable(oSymbolInfoUnderlyer.Symbol, oSymbolInfoUnderlyer.Country, oSymbolInfoUnderlyer.Exchange, oSymbolInfoUnderlyer.SymbolType)
                                If Not oOptionable Is Nothing Then
                                    sOSI = VTUtility80.modOptionsUtils.BuildOptionSymbolOSI(bCall, dUnderlyer, dExpiration, fStrikePrice)
                                    oOptionContract = oOptionable.GetOptionContract(sOSI)
                                    If Not oOptionContract Is Nothing Then
                                        tOrderDetails.OptionContract = oOptionContract.Contract
                                    End If
                                End If
                            End If
                        End If
                        ' Any missing step (parse, underlyer, chain or contract) leaves the
                        ' contract unset and ends with this message.
                        If tOrderDetails.OptionContract Is Nothing Then
                            If Not moNSManager Is Nothing Then moNSManager.ShowError(VCheck.modLocalize.TL("Information for option symbol '%1' could not be found, ensure option is in chain.", oOrder.Symbol))
                            Exit Sub
                        End If
                        ' The quantity must be a whole number of contract units. For example, 250
                        ' with a unit of 100 is rejected, and 300 becomes 3 contracts.
                        If oOrder.Quantity Mod tOrderDetails.OptionContract.Unit <> 0 Then
                            If Not moNSManager Is Nothing Then moNSManager.ShowError(VCheck.modLocalize.TL("You must trade in lot sizes of (%1) to trade options.", tOrderDetails.OptionContract.Unit))
                            Exit Sub
                        End If

                        ' The option order carries the underlyer symbol, while the contract itself
                        ' identifies the option, as PlaceOrder requires.
                        tOrderDetails.sSymbol = oSymbolInfoUnderlyer.Symbol
                        tOrderDetails.fQuantity = oOrder.Quantity / tOrderDetails.OptionContract.Unit
                    Else
                        tOrderDetails.sSymbol = oOrder.Symbol
                        tOrderDetails.fQuantity = oOrder.Quantity
                    End If
                    tOrderDetails.sAccountName = oOrder.AccountName
                    tOrderDetails.nPeriodicity = oOrder.Periodicity
                    tOrderDetails.nCompression = oOrder.Compression
                    tOrderDetails.nOrderAction = oOrder.OrderAction
                    tOrderDetails.nOrderType = oOrder.OrderType
                    tOrderDetails.nOrderTIF = oOrder.TimeInForce
                    tOrderDetails.sOrderRoute = oOrder.Route
                    tOrderDetails.dStopPrice = oOrder.StopPrice
                    tOrderDetails.dLimitPrice = oOrder.LimitPrice

                    ' On failure PlaceOrder returns its reason in sOrderToken, which is shown
                    ' here.
                    If Not PlaceOrder(tOrderDetails, sOrderToken) Then
                        If Not moNSManager Is Nothing Then moNSManager.ShowError(VCheck.modLocalize.TL("Order could not be place for the following reason: '%1'", sOrderToken))
                    End If
                Else
                    If Not moNSManager Is Nothing Then moNSManager.ShowError(VCheck.modLocalize.TL("The entered symbol '%1' could not be found.", oOrder.Symbol))
                End If
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Charts the symbol with the active trade plan's periodicity and compression, or with the
    ''' current ones when there is no plan; nothing happens while the trade plan manager is Nothing.
    ''' </summary>
    Private Sub moNSManager_OnChartSymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType) Handles moNSManager.OnChartSymbol
        Dim sNatvError As String = String.Empty
        Dim oPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Try
            If Not Me.moTradePlanManager Is Nothing Then
                Dim oTradePlan As ITradePlan = moTradePlanManager.ActiveTradePlan(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
                If Not oTradePlan Is Nothing Then
                    oPeriodicity = oTradePlan.Periodicity
                    nCompression = oTradePlan.Compression
                ElseIf Not moOTUtility Is Nothing Then
                    moOTUtility.GetCurrentPC(oPeriodicity, nCompression)
                End If
                If Not moOTUtility Is Nothing Then
                    moOTUtility.ReplaceChart(sSymbol, sCountry, sExchange, nSymbolType, oPeriodicity, nCompression)
                End If
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' A server logout ends the session but keeps any existing timer, tells the application that
    ''' the broker is gone, and starts the reconnect monitor. The monitor's first tick is immediate
    ''' and later ones follow every 5000 ms.
    ''' </summary>
    Private Sub MessageLogout(ByVal oMessage As CMessage5_Logout)
        Dim sNatvError As String = String.Empty
        Try
            DisconnectInternal(False)
            moOTUtility.RelayBrokerConnection(False)

            'Start Connection monitor
            If Not moTimerMonitor Is Nothing Then Exit Sub
            ' If a monitor already exists it is left alone, so repeated logouts do not stack up
            ' timers.
            moTimerMonitor = New System.Threading.Timer(AddressOf MonitorConnection, Nothing, 0, 5000)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Only gateway replies are handled: they store the server address for Connect and set the
    ''' Received flag that its gateway wait watches. A logon reply from the trading server itself
    ''' changes nothing here.
    ''' </summary>
    Private Sub MessageLogon(ByVal oMessage As CMessageA_Logon)
        Dim sNatvError As String = String.Empty
        Try
            If oMessage.IsGateway Then 'Not logged in yet - no client connected
                msGatewayResponse_IPAddress = oMessage.GateWayResponse_IPAddress
                mnGatewayResponse_Port = oMessage.GateWayResponse_Port
                mbgatewayResponse_Available = oMessage.GateWayResponse_Available
                msGatewayResponse_Msg = oMessage.GateWayResponse_Msg
                mbGatewayResponse_Received = True
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub

    ''' <summary>
    ''' A Reject is logged and its text stored, which ends any current WaitSignal with failure and
    ''' becomes Connect's error message.
    ''' </summary>
    Private Sub MessageReject(ByVal oMessage As CMessage3_Reject)
        Dim sNatvError As String = String.Empty
        Try
            CLogUtils.LogIt(String.Format("Server Rejection: '{0}'.", oMessage.Details), CLogUtils.enuLogFrequency.enuMedium)
            msServerError = oMessage.Details

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Each value of the route message is a comma-separated list. A list containing AMEXOPT,
    ''' compared case-insensitively, goes to the option routes and any other list to the stock
    ''' routes. Names already present are skipped, and the route named SMART becomes the default.
    ''' For example, "SMART,NYSE" adds two stock routes, with SMART as the default.
    ''' </summary>
    Private Sub MessageRoutes(ByVal oMessage As CMessageXa_Routes)
        Dim sNatvError As String = String.Empty
        Dim oRouteColl As IRouteCollection
        Dim oRoute As IRoute
        Dim sRoute As String
        Dim sRoutes As String
        Try
            ' A late message arriving after teardown is ignored, since the collections may already
            ' be Nothing.
            If moFixServer Is Nothing Then Exit Sub
            For Each sRoutes In oMessage.GetRoutes().Values
                If InStr(sRoutes, "AMEXOPT", CompareMethod.Text) > 0 Then
                    oRouteColl = mcolOptionRoutes
                Else
                    oRouteColl = mcolStockRoutes
                End If
                For Each sRoute In sRoutes.Split(","c)
                    If Not oRouteColl.ContainsRoute(sRoute) Then
                        oRoute = New CTranscendRoute
                        oRoute.Name = sRoute
                        oRoute.DefaultRoute = (StrComp(sRoute, "SMART", CompareMethod.Text) = 0)
                        ' Every route is marked as allowing every order style; the capability
                        ' table in OrderSupport is what actually limits the choices.
                        oRoute.AllowStop = True
                        oRoute.AllowStopLimit = True
                        oRoute.AllowGTC = True
                        oRoute.AllowDay = True
                        oRoute.AllowIOC = True
                        oRoute.AllowMarket = True
                        oRouteColl.AddRoute(oRoute.Name, oRoute)
                    End If
                Next
            Next

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Handles the initial snapshot. For each account it loads open positions into managers keyed
    ''' by underlyer, historical positions each into its own manager, and orders split into live and
    ''' historical. Then the manager window is built and the easy-to-borrow list requested; that
    ''' reply is what finally sets mbLoggedIn.
    ''' </summary>
    Private Sub MessageAccounts(ByVal oMessage As CMessageXb_Accounts)
        Dim sNatvError As String = String.Empty
        Dim oOpenPositions As System.Collections.Generic.Dictionary(Of String, CGXTPosition)
        Dim oHistPositions As System.Collections.Generic.Dictionary(Of String, CGXTPosition)
        Dim nIndex As Integer
        Dim oaccount As IAccount
        Dim oGXTAccount As CGXTAccount
        Dim oGXTOrder As CGXTOrder
        Dim oGXTPosition As CGXTPosition
        Dim oNSOrder As VTBase80.IOrder
        Dim oPositionManager As VTBase80.IPositionManager
        Dim oPosition As IPosition
        Dim oOrderByToken As IOrder
        Dim tWIRect As IWindowInfo
        Dim sNewOrderNumber As String

        Try
            If moFixServer Is Nothing Then Exit Sub
            ' Clears the application's open-position state before the snapshot's positions are
            ' reported to it again through SetFLPositionValue.
            moOTUtility.ResetOpenPositions()

            'Simulate Allocations
            For Each oGXTAccount In oMessage.Accounts.Values
                oaccount = AccountGXTToNS(oGXTAccount)
                mcolAccounts.AddAccount(oaccount.AccountName, oaccount)

                'load positions
                oGXTAccount.GetOpenClosedPositions(oOpenPositions, oHistPositions)
                ' Legs are grouped under one manager per underlyer, and a leg already in a
                ' manager, matched by symbol and type, is not added a second time.
                For Each oGXTPosition In oOpenPositions.Values
                    oPosition = PositionGXTToNS(oGXTPosition)
                    If Not oPosition Is Nothing Then
                        oPositionManager = mcolOpenPositions.Position(oPosition.AccountName, oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry, oPosition.UnderlyerExchange, oPosition.UnderlyerSymbolType)
                        If oPositionManager Is Nothing Then
                            oPositionManager = CBrokerUtils.CreatePosition(oPosition)
                            mcolOpenPositions.AddPosition(oPositionManager)
                        End If

                        If Not oPositionManager.ContainsPosition(oPosition.Symbol, oPosition.SymbolType) Then
                            oPositionManager.AddPosition(oPosition)
                        End If

                        'Send To Fixed Income Manager
                        moOTUtility.SetFLPositionValue(oPosition)
                    End If
                Next oGXTPosition

                'Load Historical Positions
                For Each oGXTPosition In oHistPositions.Values
                    ' Each historical position gets its own manager keyed by its HistoricalID; an
                    ' ID already present is skipped.
                    oPosition = PositionGXTToNS(oGXTPosition)
                    If Not oPosition Is Nothing Then
                        If Not mcolHistPositions.ContainsPosition(oPosition.ManagerID) Then
                            oPositionManager = CBrokerUtils.CreatePosition(oPosition, oPosition.ManagerID)
                            oPositionManager.AddPosition(oPosition)
                            mcolHistPositions.AddPosition(oPositionManager)
                        End If
                    End If
                Next oGXTPosition

                For Each oGXTPosition In oGXTAccount.Positions.Values
                    For Each oGXTOrder In oGXTPosition.Orders.Values
                        oNSOrder = OrderGXTToNS(oGXTOrder)
                        If Not oNSOrder Is Nothing Then
                            ' Live orders join the open collection, but an entry already under
                            ' that number (for example one PlaceOrder just added) is kept. Among
                            ' orders sharing a token, only the one with the latest OrderDate is
                            ' kept.
                            If COrderUtils.IsOrderLive(oNSOrder.OrderEvent) Then ' Order is Live
                                ' Only add order if it hasn't been added to open order collection yet. Won't overwrite existing open order (pending order).
                                If Not mcolOpenOrders.ContainsOrder(oNSOrder.OrderNumber) Then
                                    oOrderByToken = mcolOpenOrders.OrderByToken(oNSOrder.Token)
                                    ' If orders with matching token are received, only add the most updated order (the order that was received last, all orders come in order).
                                    If oOrderByToken Is Nothing OrElse oOrderByToken.OrderDate < oNSOrder.OrderDate Then
                                        ' Remove older order with the same token if it exists
                                        If Not oOrderByToken Is Nothing Then mcolOpenOrders.RemoveOrder(oOrderByToken.OrderNumber)
                                        ' Add new order
                                        mcolOpenOrders.AddOrder(oNSOrder.OrderNumber, oNSOrder) ' Only add open orders that are live
                                    End If
                                End If
                            Else ' Order is Not Live
                                ' Update new order number of hist order if it's already existing in hist order collection
                                If mcolHistOrders.ContainsOrder(oNSOrder.OrderNumber) Then
                                    ' Finished orders that collide on number get a numeric suffix.
                                    ' For example, if X and X-1 already exist, the next copy is
                                    ' stored as X-2.
                                    sNewOrderNumber = oNSOrder.OrderNumber
                                    nIndex = 0
                                    While mcolHistOrders.ContainsOrder(oNSOrder.OrderNumber)
                                        nIndex += 1
                                        oNSOrder.OrderNumber = sNewOrderNumber & "-" & nIndex.ToString
                                    End While
                                End If
                                mcolHistOrders.AddOrder(oNSOrder.OrderNumber, oNSOrder)
                            End If
                        End If
                    Next oGXTOrder
                Next oGXTPosition
            Next oGXTAccount

            ' With no accounts, login is marked complete at once so Connect's wait ends and
            ' Connect reports that there are no accounts; no window is built in that case.
            If mcolAccounts.NumAccounts > 0 Then
                moOTUtility.MainWindowDetails(tWIRect)
                moNSManager = New frmBrokerManager
                moNSManager.Initialize(True, True, tWIRect.Handle)
                moNSManager.AccountsAdded(mcolAccounts)
                moNSManager.OpenOrdersAdded(mcolOpenOrders)
                moNSManager.HistOrdersAdded(mcolHistOrders)
                moNSManager.OpenPositionsAdded(mcolOpenPositions)
                ' After the window is filled, the easy-to-borrow request is sent with SendMsg. Its
                ' subject carries the current time, and the reply's subject is the request subject
                ' with "Re: " in front.
                moNSManager.HistPositionsAdded(mcolHistPositions)
                'Update Locate List

                moFixServer.Connection.SendMsg(New CMessageC_EMail(CMessage.enuSendTo.enuConnection, moFixServer.Connection.ConnectionID, "GXT easy to borrow list", "GXT-" & Now.ToString))
            Else : mbLoggedIn = True
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Applies one position change. An active leg is added or updated under its underlyer's
    ''' manager; an inactive leg is removed, and the manager with it when it becomes empty. An
    ''' inactive leg with transactions is also filed into history once per ManagerID, and the
    ''' fixed-income value is refreshed in either case.
    ''' </summary>
    Private Sub MessagePositionUpdate(ByVal oMessage As CMessageXc_PositionUpdate)
        Dim sNatvError As String = String.Empty
        Dim oPosition As VTBase80.IPosition
        Dim oPositionManager As VTBase80.IPositionManager
        Try
            If mcolOpenPositions Is Nothing Then Exit Sub
            If moNotifyManager Is Nothing Then Exit Sub
            If oMessage.Position Is Nothing Then Exit Sub

            oPosition = PositionGXTToNS(oMessage.Position)
            If oPosition Is Nothing Then Exit Sub

            ' CBrokerUtils.IsSubPositionActive decides between the update path and the removal
            ' path.
            If CBrokerUtils.IsSubPositionActive(oPosition) Then
                If Not mcolOpenPositions.ContainsPosition(oPosition.AccountName, oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry, oPosition.UnderlyerExchange, oPosition.UnderlyerSymbolType) Then
                    oPositionManager = CBrokerUtils.CreatePosition(oPosition)
                    oPositionManager.AddPosition(oPosition)
                    mcolOpenPositions.AddPosition(oPositionManager)
                    moNotifyManager.NotifyPositionEvent(Broker, CNotificationManager.enuPositionEvent.enuAdded, oPosition)
                Else
                    oPositionManager = mcolOpenPositions.Position(oPosition.AccountName, oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry, oPosition.UnderlyerExchange, oPosition.UnderlyerSymbolType)
                    If oPositionManager.ContainsPosition(oPosition.Symbol, oPosition.SymbolType) Then
                        ' The new leg replaces the stored object for the same symbol and type
                        ' instead of changing it field by field.
                        oPositionManager.Position(oPosition.Symbol, oPosition.SymbolType) = oPosition
                        moNotifyManager.NotifyPositionEvent(Broker, CNotificationManager.enuPositionEvent.enuUpdated, oPosition)
                    Else
                        oPositionManager.AddPosition(oPosition)
                        moNotifyManager.NotifyPositionEvent(Broker, CNotificationManager.enuPositionEvent.enuAdded, oPosition)
                    End If
                End If
            Else
                If mcolOpenPositions.ContainsPosition(oPosition.AccountName, oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry, oPosition.UnderlyerExchange, oPosition.UnderlyerSymbolType) Then
                    oPositionManager = mcolOpenPositions.Position(oPosition.AccountName, oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry, oPosition.UnderlyerExchange, oPosition.UnderlyerSymbolType)
                    oPositionManager.RemovePosition(oPosition)
                    If oPositionManager.NumPositions = 0 Then
                        ' Remove Position if there are no more positions in the position manager
                        mcolOpenPositions.RemovePosition(oPositionManager)
                    End If
                    moNotifyManager.NotifyPositionEvent(Name, CNotificationManager.enuPositionEvent.enuRemoved, oPosition)
                End If

                ' A leg enters history only when it has transactions, and a ManagerID already in
                ' history is not added again.
                If oPosition.NumTransactions > 0 AndAlso Not mcolHistPositions.ContainsPosition(oPosition.ManagerID) Then
                    oPositionManager = CBrokerUtils.CreatePosition(oPosition, oPosition.ManagerID)
                    oPositionManager.AddPosition(oPosition)
                    mcolHistPositions.AddPosition(oPositionManager)
                    moNotifyManager.NotifyPositionEvent(Broker, CNotificationManager.enuPositionEvent.enuHistoryAdded, oPosition)
                End If
            End If

            moOTUtility.SetFLPositionValue(oPosition)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub

    ''' <summary>
    ''' A full account object from the server replaces the stored account of the same name, or is
    ''' added when the name is new; the sinks get an updated or added event to match.
    ''' </summary>
    Private Sub MessageAccountUpdate(ByVal oMessage As CMessageXd_AccountUpdate)
        Dim sNatvError As String = String.Empty
        Dim oaccount As IAccount
        Try
            oaccount = AccountGXTToNS(oMessage.AccountObject)

            If mcolAccounts.ContainsAccount(oaccount.AccountName) Then
                mcolAccounts.Account(oaccount.AccountName) = oaccount
                moNotifyManager.NotifyAccountEvent(Broker, CNotificationManager.enuAccountEvent.enuUpdated, oaccount)
            Else
                mcolAccounts.AddAccount(oaccount.AccountName, oaccount)
                moNotifyManager.NotifyAccountEvent(Broker, CNotificationManager.enuAccountEvent.enuAdded, oaccount)
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Handles server order objects whose numbers are not in the open collection yet. This is how
    ''' replacements and orders created outside this client arrive. Numbers already known, such as
    ''' orders this client placed, are ignored.
    ''' </summary>
    Private Sub MessageOrder(ByVal oMessage As CMessageXe_Order)
        Dim sNatvError As String = String.Empty
        Dim oNSOrder As VTBase80.IOrder
        Dim oOrderByToken As VTBase80.IOrder
        Dim oNotify As IOrderEventsNotify

        Try
            oNSOrder = OrderGXTToNS(oMessage.Order)

            ' Possible orders are cancel/replace orders and auto halt orders
            If Not oNSOrder Is Nothing AndAlso Not mcolOpenOrders.ContainsOrder(oNSOrder.OrderNumber) Then

                ' Replace orders and auto halt orders are passed to the broker manager as new orders (instead of replace)
                oOrderByToken = mcolOpenOrders.OrderByToken(oNSOrder.Token)
                ' A matching token means this is a replacement of a known order. The new number is
                ' added, the old one removed, and the sinks are told the order was updated.
                If Not oOrderByToken Is Nothing Then
                    mcolOpenOrders.AddOrder(oNSOrder.OrderNumber, oNSOrder)
                    mcolOpenOrders.RemoveOrder(oOrderByToken.OrderNumber)
                    moNotifyManager.NotifyOrderEvent(Name, CNotificationManager.enuOrderEvent.enuUpdated, oNSOrder)
                Else
                    ' With no token match the order is new to this client. It is stored, and the
                    ' window alone is told it was acknowledged.
                    mcolOpenOrders.AddOrder(oNSOrder.OrderNumber, oNSOrder) ' Only add open orders that are live
                    oNotify = moNSManager
                    If Not oNotify Is Nothing Then
                        oNotify.OrderAcknowledged(oNSOrder)
                    End If
                End If
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Applies one execution report to the open order with the same client order number; a report
    ''' for an unknown number is dropped. It maps the status, updates fill quantities and price on
    ''' fills, and then either notifies the sinks or moves the order into history.
    ''' </summary>
    Private Sub MessageOrderExecutionReport(ByVal oMessage As CMessage8_ExecutionReport)
        Dim sNatvError As String = String.Empty
        Dim oOrder As VTBase80.IOrder
        Dim nQtyFilled As Single

        Try
            oOrder = mcolOpenOrders.Order(oMessage.OrderIDClient)
            If oOrder Is Nothing Then Exit Sub

            ' The status code is converted to a string and mapped by OrderEventFromString; each
            ' branch below then depends on the mapped event.
            oOrder.OrderEvent = CTranscendUtils.OrderEventFromString(CStr(oMessage.OrderStatus))
            If oMessage.QuantityFilled > 0 Then
                nQtyFilled = oOrder.QuantityFilled
                oOrder.QuantityRemaining = oMessage.QuantityRemaining
                oOrder.QuantityFilled = oMessage.QuantityFilled
                ' Reports carry cumulative fill counts, so the last fill is the difference. For
                ' example, 100 filled before and 250 now gives a last fill of 150.
                oOrder.QuantityFilledLast = oOrder.QuantityFilled - nQtyFilled
                oOrder.ExecutionPrice = oMessage.FillPrice
                oOrder.LastPrice = oOrder.ExecutionPrice
            End If

            ' A submitted status fires an added event, and partial fills and accepts fire updated
            ' events; the order stays open in all three cases.
            If oOrder.OrderEvent = IOrder.enuOrderEvent.enuSubmitted Then
                moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuAdded, oOrder)
            ElseIf oOrder.OrderEvent = VTBase80.IOrder.enuOrderEvent.enuPartFilled OrElse oOrder.OrderEvent = VTBase80.IOrder.enuOrderEvent.enuAccepted Then
                moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuUpdated, oOrder)
            ElseIf oOrder.OrderEvent = VTBase80.IOrder.enuOrderEvent.enuComplianceHold Then
                moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuManualReviewRequired, oOrder)
            ElseIf oOrder.OrderEvent = VTBase80.IOrder.enuOrderEvent.enuFilled Then
                ' A filled status with nothing remaining records the execution time and moves the
                ' order to history. A filled status with quantity still remaining is passed on as
                ' needing manual review.
                If oOrder.QuantityRemaining = 0 Then
                    oOrder.ExecutionDate = Now
                    mcolOpenOrders.RemoveOrder(oOrder.OrderNumber)
                    moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuHistoryAdded, oOrder)
                    moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuRemoved, oOrder)
                    mcolHistOrders.AddOrder(oOrder.OrderNumber, oOrder)
                    moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuHistoryUpdated, oOrder)
                Else : moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuManualReviewRequired, oOrder)
                End If
            ElseIf oOrder.OrderEvent = VTBase80.IOrder.enuOrderEvent.enuDone Or oOrder.OrderEvent = VTBase80.IOrder.enuOrderEvent.enuCancelled Then
                ' Done and cancelled orders keep the server's message and move to history; this
                ' removal is what ends WaitForOrderCancellation.
                oOrder.Message = oMessage.OrderMessage
                mcolOpenOrders.RemoveOrder(oOrder.OrderNumber)
                moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuRemoved, oOrder)
                mcolHistOrders.AddOrder(oOrder.OrderNumber, oOrder)
                moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuHistoryUpdated, oOrder)
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub

    ''' <summary>
    ''' A cancel or replace rejection ends the order locally: it is moved to history, with the
    ''' reject details as its message. Reports for unknown numbers, and reject types other than 0, 1
    ''' and 2, are ignored.
    ''' </summary>
    Private Sub MessageOrderCancelReject(ByVal oMessage As CMessage9_OrderCancelReject)
        Dim sNatvError As String = String.Empty
        Dim oOrder As VTBase80.IOrder
        Dim nOrderStatus As IOrder.enuOrderEvent

        Try
            oOrder = mcolOpenOrders.Order(oMessage.OrderIDClient)
            If oOrder Is Nothing Then Exit Sub

            Select Case oMessage.RejectType
                Case 2 'Replace Reject
                    nOrderStatus = VTBase80.IOrder.enuOrderEvent.enuCancelled
                Case 0 'Reject Type NOT IDENTIFIED in FIX Spec - reject from the server
                    nOrderStatus = VTBase80.IOrder.enuOrderEvent.enuDone
                Case 1 'Cancel Reject
                    nOrderStatus = VTBase80.IOrder.enuOrderEvent.enuDone
                Case Else
                    Exit Sub
            End Select

            oOrder.OrderEvent = nOrderStatus
            oOrder.Message = oMessage.Details
            ' Removing the entry from the open orders also lets a waiting CancelOrder return, with
            ' success, even though the server refused the cancel.
            mcolOpenOrders.RemoveOrder(oOrder.OrderNumber)
            moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuRemoved, oOrder)
            mcolHistOrders.AddOrder(oOrder.OrderNumber, oOrder)
            moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.enuHistoryUpdated, oOrder)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches email-style messages by subject, compared case-insensitively; the first matching
    ''' subject wins and anything else is ignored. The two encryption subjects are handed back to
    ''' the session for its handshake.
    ''' </summary>
    Private Sub MessageEMail(ByVal oMessage As CMessageC_EMail)
        Dim sNatvError As String = String.Empty
        Try
            Select Case True
                Case StrComp(oMessage.Subject, "Re: Encryption", CompareMethod.Text) = 0
                    moFixServer.ReceivedEncryption(oMessage)
                Case StrComp(oMessage.Subject, "Re: EncryptionKey", CompareMethod.Text) = 0
                    moFixServer.ReceivedEncryptionConfirmation(oMessage, My.Computer.Name)
                Case StrComp(oMessage.Subject, "GXT Account Update", CompareMethod.Text) = 0
                    UpdateAccountData(oMessage)
                Case StrComp(oMessage.Subject, "GXT Orders Update", CompareMethod.Text) = 0
                    UpdateOrderData(oMessage)
                Case StrComp(oMessage.Subject, "GXT Positions Update", CompareMethod.Text) = 0
                    UpdatePositionData(oMessage)
                ' This reply to the request sent by MessageAccounts is what completes the login.
                Case StrComp(oMessage.Subject, "re: gxt easy to borrow list", CompareMethod.Text) = 0
                    UpdateEasyToBorrowList(oMessage)
                Case StrComp(oMessage.Subject, "GXT Welcome", CompareMethod.Text) = 0
                    ShowWelcomeMessage(oMessage.Data)
            End Select

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNatvError)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatvError, True)
        End Try
    End Sub

#Region " EMail Helper Routines (Message Parsers) "
    ''' <summary>
    ''' Refreshes the balances of one account from an XML Account element, looked up by AccountID.
    ''' Numbers are parsed with the en-US culture so that '.' is always the decimal separator. Each
    ''' listed child element must be present: a missing one makes InnerText fail on Nothing and the
    ''' exception leaves the handler.
    ''' </summary>
    Private Sub UpdateAccountData(ByVal oMessage As CMessageC_EMail)
        Dim oaccount As IAccount
        Dim oInfo As Globalization.CultureInfo = System.Globalization.CultureInfo.GetCultureInfo("en-US")
        Dim oXMLDoc As System.Xml.XmlDocument
        Dim oXMLAccountNode As System.Xml.XmlNode
        Dim sAccountID As String
        Dim oNotify As IAccountEventsNotify

        oXMLDoc = New System.Xml.XmlDocument
        ' With XmlResolver set to Nothing, external references in the document are not resolved.
        oXMLDoc.XmlResolver = Nothing
        oXMLDoc.LoadXml(oMessage.Data)
        oXMLAccountNode = oXMLDoc.SelectSingleNode("Account")

        If Not oXMLAccountNode Is Nothing Then
            sAccountID = oXMLAccountNode.SelectSingleNode("AccountID").InnerText
            If Not mcolAccounts Is Nothing Then oaccount = mcolAccounts.Account(sAccountID)
            If Not oaccount Is Nothing Then
                oaccount.MorningBP = Double.Parse(oXMLAccountNode.SelectSingleNode("BuyingPowerDayTradingBeginning").InnerText, oInfo)
                oaccount.CurrentBP = Double.Parse(oXMLAccountNode.SelectSingleNode("BuyingPowerDayTradingCurrent").InnerText, oInfo)
                oaccount.CurrentCash = Double.Parse(oXMLAccountNode.SelectSingleNode("CurrentCash").InnerText, oInfo)
                oaccount.CurrentEquity = Double.Parse(oXMLAccountNode.SelectSingleNode("TotalEquity").InnerText, oInfo)
                oaccount.TotalPositionsValue = Double.Parse(oXMLAccountNode.SelectSingleNode("TotalPositionValue").InnerText, oInfo)
                oaccount.LongPositionsValue = Double.Parse(oXMLAccountNode.SelectSingleNode("TotalLongPositionValue").InnerText, oInfo)
                oaccount.ShortPositionsValue = Double.Parse(oXMLAccountNode.SelectSingleNode("TotalShortPositionValue").InnerText, oInfo)
                oaccount.RealizedPL = Double.Parse(oXMLAccountNode.SelectSingleNode("RealizedProfitLoss").InnerText, oInfo)
                oaccount.UnrealizedPL = Double.Parse(oXMLAccountNode.SelectSingleNode("UnrealizedProfitLoss").InnerText, oInfo)

                ' Only the window is told about the change; the notification manager's sinks are
                ' not.
                oNotify = moNSManager
                If Not oNotify Is Nothing Then oNotify.AccountUpdated(oaccount)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates only LastPrice for each Order child whose OrderID is open, and only when the
    ''' message's AccountID is known. The window is then told through OrderSubmitted.
    ''' </summary>
    Private Sub UpdateOrderData(ByVal oMessage As CMessageC_EMail)
        Dim oInfo As Globalization.CultureInfo = System.Globalization.CultureInfo.GetCultureInfo("en-US")
        Dim oXMLDoc As System.Xml.XmlDocument
        Dim oXMLOrdersNode, oXMLOrderNode As System.Xml.XmlNode
        Dim oOrder As IOrder
        Dim sAccountID As String
        Dim sOrderID As String
        Dim oNotify As IOrderEventsNotify
        oXMLDoc = New System.Xml.XmlDocument
        oXMLDoc.XmlResolver = Nothing
        oXMLDoc.LoadXml(oMessage.Data)
        oXMLOrdersNode = oXMLDoc.SelectSingleNode("Orders")
        sAccountID = oXMLOrdersNode.SelectSingleNode("AccountID").InnerText
        If Not mcolAccounts Is Nothing AndAlso mcolAccounts.ContainsAccount(sAccountID) Then
            For Each oXMLOrderNode In oXMLOrdersNode.ChildNodes
                If StrComp(oXMLOrderNode.Name, "Order", CompareMethod.Text) = 0 Then
                    sOrderID = oXMLOrderNode.SelectSingleNode("OrderID").InnerText
                    If Not mcolOpenOrders Is Nothing Then
                        oOrder = mcolOpenOrders.Order(sOrderID)
                        If Not oOrder Is Nothing Then
                            oOrder.LastPrice = Double.Parse(oXMLOrderNode.SelectSingleNode("LastPrice").InnerText, oInfo)
                            oNotify = moNSManager
                            If Not oNotify Is Nothing Then oNotify.OrderSubmitted(oOrder)
                        End If
                    End If
                End If
            Next oXMLOrderNode
        End If
    End Sub

    ''' <summary>
    ''' Updates the last price and unrealized P/L of known legs from a Positions XML element. Each
    ''' symbol is mapped to its underlyer key the same way PositionGXTToNS does, so the lookup finds
    ''' the manager that the snapshot built.
    ''' </summary>
    Private Sub UpdatePositionData(ByVal oMessage As CMessageC_EMail)
        Dim oInfo As Globalization.CultureInfo = System.Globalization.CultureInfo.GetCultureInfo("en-US")
        Dim oXMLDoc As System.Xml.XmlDocument
        Dim oXMLPosNode, oXMLPositionNode As System.Xml.XmlNode
        Dim oPositionManager As IPositionManager
        Dim oPosition As IPosition
        Dim oSymbolInfo As INSSymbol
        Dim sSymbol As String
        Dim sUnderlyer As String
        Dim fExpiration As DateTime
        Dim fStrikePrice As Single
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As enuSymbolType
        Dim nUnderlyerSymbolType As enuSymbolType
        Dim bCall As Boolean
        Dim sAccountID As String
        oXMLDoc = New System.Xml.XmlDocument
        oXMLDoc.XmlResolver = Nothing
        oXMLDoc.LoadXml(oMessage.Data)
        oXMLPosNode = oXMLDoc.SelectSingleNode("Positions")
        sAccountID = oXMLPosNode.SelectSingleNode("AccountID").InnerText
        If Not mcolAccounts Is Nothing AndAlso mcolAccounts.ContainsAccount(sAccountID) Then
            For Each oXMLPositionNode In oXMLPosNode.ChildNodes
                If StrComp(oXMLPositionNode.Name, "Position", CompareMethod.Text) = 0 Then
                    sSymbol = oXMLPositionNode.SelectSingleNode("Symbol").InnerText
                    ' Option symbols are split to get the underlyer; any other symbol is treated
                    ' as a stock that is its own underlyer.
                    If modOptionsUtils.ParseOptionSymbol(sSymbol, bCall, sUnderlyer, fExpiration, fStrikePrice) Then
                        nSymbolType = enuSymbolType.enuOption
                    Else
                        sUnderlyer = sSymbol
                        nSymbolType = enuSymbolType.enuStock
                    End If
                    moOTUtility.GetSymbolInfo(sUnderlyer, Country, oSymbolInfo)
                    ' The same US and NASDAQ stock fallback as PositionGXTToNS, so legs filed
                    ' under the fallback key can still be found here.
                    If oSymbolInfo Is Nothing Then
                        sCountry = "US"
                        sExchange = "NASDAQ"
                        nUnderlyerSymbolType = enuSymbolType.enuStock
                        CLogUtils.LogIt(String.Format("{1},{0}: Symbol object could not be loaded.", "UpdatePositionData", sSymbol), CLogUtils.enuLogFrequency.enuMedium)
                    Else
                        sCountry = oSymbolInfo.Country
                        sExchange = oSymbolInfo.Exchange
                        nUnderlyerSymbolType = oSymbolInfo.SymbolType
                    End If
                    If Not mcolOpenPositions Is Nothing Then
                        oPositionManager = mcolOpenPositions.Position(sAccountID, sUnderlyer, sCountry, sExchange, nUnderlyerSymbolType)
                        If Not oPositionManager Is Nothing Then
                            oPosition = oPositionManager.Position(sSymbol, nSymbolType)
                            If Not oPosition Is Nothing Then
                                oPosition.LastPrice = Double.Parse(oXMLPositionNode.SelectSingleNode("LastPrice").InnerText, oInfo)
                                oPosition.CurrentPL = Double.Parse(oXMLPositionNode.SelectSingleNode("UnrealizedProfitLoss").InnerText, oInfo)
                                moNotifyManager.NotifyPositionEvent(Name, CNotificationManager.enuPositionEvent.enuUpdated, oPosition)
                            End If
                        End If
                    End If
                End If
            Next oXMLPositionNode
        End If
    End Sub

    ''' <summary>
    ''' Replaces the easy-to-borrow list with the comma-separated data and completes the login. An
    ''' empty body empties the list but still marks the session as logged in; a reply that arrives
    ''' after teardown does nothing.
    ''' </summary>
    Private Sub UpdateEasyToBorrowList(ByVal oMessage As CMessageC_EMail)
        If mlistEasyToBorrow Is Nothing Then Exit Sub

        mlistEasyToBorrow.Clear()

        If oMessage.Data.Length > 0 Then
            mlistEasyToBorrow.AddRange(Split(oMessage.Data, ","))
        End If
        mbLoggedIn = True
    End Sub

    ''' <summary>
    ''' Shows the server's welcome text in an alert and skips empty messages.
    ''' </summary>
    Private Sub ShowWelcomeMessage(ByVal sMessage As String)
        If sMessage Is Nothing OrElse sMessage.Length <= 0 Then Exit Sub
        Dim oFrmAlert As New frmAlert

        oFrmAlert.ShowMessage(VCheck.modLocalize.TL("GXTrader Welcome Message"), sMessage)
    End Sub
#End Region

    ''' <summary>
    ''' Converts a server account into the application's account. Its name and number both come from
    ''' the server account number. Margin is the reciprocal of the day-trade multiplier; for
    ''' example, a multiplier of 4 gives 0.25. Position values and P/L are rounded to two decimals.
    ''' </summary>
    Private Function AccountGXTToNS(ByVal oGXTAccount As CGXTAccount) As IAccount
        Dim oaccount As IAccount
        oaccount = New CAccount
        oaccount.AccountName = oGXTAccount.AccountNumber
        oaccount.AccountNumber = oGXTAccount.AccountNumber
        oaccount.TaxType = IAccount.enuTaxType.enuTaxable

        oaccount.Margin = 1 / oGXTAccount.DayTradeMultiplier

        oaccount.CurrentEquity = oGXTAccount.TotalEquity
        oaccount.MorningBP = oGXTAccount.BuyingPowerDayTradingBeginning
        oaccount.CurrentBP = oGXTAccount.BuyingPowerDayTradingCurrent
        oaccount.CurrentCash = oGXTAccount.CurrentCash
        oaccount.LongPositionsValue = Math.Round(oGXTAccount.TotalLongPositionValue(True), 2)
        oaccount.ShortPositionsValue = Math.Round(oGXTAccount.TotalShortPositionValue(True), 2)
        oaccount.RealizedPL = Math.Round(oGXTAccount.RealizedProfitLossCalculated(), 2)
        oaccount.UnrealizedPL = Math.Round(oGXTAccount.UnrealizedProfitLossCalculated(True), 2)
        Return oaccount
    End Function

    ''' <summary>
    ''' Converts a server position into a leg. Option symbols are parsed into a contract whose unit
    ''' is the position's multiplier. Symbol details come from a lookup of the underlyer, or from a
    ''' US/NASDAQ stock fallback, and transactions are rebuilt from the execution reports of filled
    ''' orders.
    ''' </summary>
    Private Function PositionGXTToNS(ByVal oGXTPosition As CGXTPosition) As IPosition
        Dim oPosition As IPosition
        Dim oOptionContract As IOption
        Dim sSymbol As String
        Dim sUnderlyer As String
        Dim nSymbolType As enuSymbolType
        Dim oGXTOrder As CGXTOrder
        Dim oOrder As IOrder
        Dim oSymbolInfo As INSSymbol
        Dim dTransAmount As Double
        Dim dTransDate As Date
        Dim dTransPrice As Double
        Dim fTransQuantity As Single
        Dim nTransIndex As Integer
        Dim dTransCommission As Double
        Dim dTransFees As Double

        oPosition = New CPosition

        nSymbolType = CTranscendUtils.SymbolTypeFromString(oGXTPosition.SecurityType)
        If nSymbolType = enuSymbolType.enuOption Then
            oOptionContract = New COption
            oOptionContract.Symbol = oGXTPosition.Symbol
            ' The contract unit is the position's own multiplier, whereas OrderGXTToNS always uses
            ' 100.
            oOptionContract.Unit = oGXTPosition.Multiplier()

            With oOptionContract
                modOptionsUtils.ParseOptionSymbol(oGXTPosition.Symbol, .Call, .UnderlyingSymbol, .ExpirationDate, .StrikePrice)
            End With
            sSymbol = oOptionContract.Symbol
            sUnderlyer = oOptionContract.UnderlyingSymbol
        Else
            sSymbol = oGXTPosition.Symbol
            sUnderlyer = oGXTPosition.Symbol
        End If
        If Not moOTUtility Is Nothing Then moOTUtility.GetSymbolInfo(sUnderlyer, Country, oSymbolInfo)
        If oSymbolInfo Is Nothing Then
            oPosition.Country = "US"
            oPosition.Exchange = "NASDAQ"
            oPosition.Margin = 0
            oPosition.PriceFactor = 1
            oPosition.UnderlyerSymbol = sUnderlyer
            oPosition.UnderlyerCountry = oPosition.Country
            oPosition.UnderlyerExchange = oPosition.Exchange
            oPosition.UnderlyerSymbolType = enuSymbolType.enuStock
            CLogUtils.LogIt(String.Format("{1},{0}: Symbol object could not be loaded.", "PositionGXTToNS", oGXTPosition.Symbol), CLogUtils.enuLogFrequency.enuMedium)
        Else
            oPosition.Country = oSymbolInfo.Country
            oPosition.Exchange = oSymbolInfo.Exchange
            oPosition.Margin = oSymbolInfo.Margin
            oPosition.PriceFactor = oSymbolInfo.PriceFactor
            oPosition.UnderlyerSymbol = oSymbolInfo.Symbol
            oPosition.UnderlyerCountry = oSymbolInfo.Country
            oPosition.UnderlyerExchange = oSymbolInfo.Exchange
            oPosition.UnderlyerSymbolType = oSymbolInfo.SymbolType
        End If
        oPosition.AccountName = oGXTPosition.Account
        oPosition.Symbol = sSymbol
        oPosition.SymbolType = nSymbolType
        oPosition.OptionContract = oOptionContract
        oPosition.Periodicity = enuPeriodicity.enuDay
        oPosition.Compression = 1
        ' Aggregate and closeable quantity both take the server quantity, so any non-zero position
        ' counts as fully closeable.
        oPosition.AggregateQuantity = oGXTPosition.Quantity
        oPosition.CloseableQuantity = oGXTPosition.Quantity
        oPosition.CurrentPL = oGXTPosition.UnrealizedProfitLoss(True)
        oPosition.EntryDate = oGXTPosition.EntryDate
        oPosition.EntryPrice = oGXTPosition.EntryPrice
        oPosition.ExitDate = oGXTPosition.ExitDate
        oPosition.ExitPrice = oGXTPosition.ExitPrice
        oPosition.PendingBuyQuantity = oGXTPosition.PendingBuyQuantity
        oPosition.PendingSellQuantity = oGXTPosition.PendingSellQuantity
        oPosition.RealizedPL = oGXTPosition.RealizedPL(True)
        oPosition.LastPrice = oGXTPosition.LastPriceRT
        ' HistoricalID becomes the ManagerID that keys the historical managers and the history
        ' duplicate checks.
        oPosition.ManagerID = oGXTPosition.HistoricalID

        ' Transactions are skipped only when the quantity is zero while buy or sell quantities are
        ' still pending.
        If oPosition.CloseableQuantity <> 0 OrElse (oPosition.PendingBuyQuantity = 0 AndAlso oPosition.PendingSellQuantity = 0) Then
            For Each oGXTOrder In oGXTPosition.Orders.Values
                oOrder = OrderGXTToNS(oGXTOrder)
                If Not oOrder Is Nothing Then
                    ' Only fills of orders belonging to this position's HistoricalID count. Each
                    ' execution report becomes one transaction.
                    If StrComp(oGXTOrder.PositionHistoricalID, oGXTPosition.HistoricalID, CompareMethod.Text) = 0 AndAlso oOrder.OrderEvent = IOrder.enuOrderEvent.enuFilled Then
                        For nTransIndex = 0 To oGXTOrder.NumExecutionReports - 1
                            dTransDate = oGXTOrder.ExecutionReportDateUTC(nTransIndex)
                            dTransPrice = oGXTOrder.ExecutionReportPrice(nTransIndex)
                            fTransQuantity = oGXTOrder.ExecutionReportQuantity(nTransIndex)
                            dTransCommission = oGXTOrder.ExecutionReportCommissions(nTransIndex)
                            dTransFees = oGXTOrder.ExecutionReportFees(nTransIndex)
                            ' Buys cost cash and sells bring it in. For example, 2 contracts
                            ' bought at 3.50 with multiplier 100 give -700, and a sale of 2 at the
                            ' same price gives +700.
                            If fTransQuantity > 0 Then
                                dTransAmount = (-(fTransQuantity * dTransPrice)) * (oGXTPosition.Multiplier())
                            Else
                                dTransAmount = (Math.Abs(fTransQuantity) * dTransPrice) * (oGXTPosition.Multiplier())
                            End If

                            With oOrder
                                oPosition.AddTransaction(.OrderNumber, dTransDate, .OrderAction, .OrderType, fTransQuantity, dTransPrice, _
                                                         dTransCommission, dTransFees, dTransAmount)
                            End With
                        Next nTransIndex
                    End If
                End If
            Next oGXTOrder
        End If

        Return oPosition
    End Function

    ''' <summary>
    ''' Converts a server order into the application's order. Option contracts get a fixed unit of
    ''' 100, the symbol lookup has the same US/NASDAQ fallback as positions, and the token is the
    ''' part of OrderID before the first hyphen. Execution and last price come from the latest
    ''' execution report, when there is one.
    ''' </summary>
    Private Function OrderGXTToNS(ByVal oGXTOrder As CGXTOrder) As IOrder
        Dim oOrder As IOrder
        Dim oOption As IOption
        Dim nSymbolType As enuSymbolType
        Dim oSymbolInfo As INSSymbol
        Dim sSymbol As String
        Dim sUnderlyer As String

        oOrder = New COrder
        nSymbolType = CTranscendUtils.SymbolTypeFromString(oGXTOrder.SecurityType)
        If nSymbolType = enuSymbolType.enuOption Then
            oOption = New COption
            oOption.Symbol = oGXTOrder.Symbol
            oOption.Unit = 100
            With oOption
                modOptionsUtils.ParseOptionSymbol(oGXTOrder.Symbol, .Call, .UnderlyingSymbol, .ExpirationDate, .StrikePrice)
            End With
            sSymbol = oOption.Symbol
            sUnderlyer = oOption.UnderlyingSymbol
        Else
            sSymbol = oGXTOrder.Symbol
            sUnderlyer = oGXTOrder.Symbol
        End If
        If Not moOTUtility Is Nothing Then moOTUtility.GetSymbolInfo(sUnderlyer, Country, oSymbolInfo)
        If oSymbolInfo Is Nothing Then
            oOrder.Country = "US"
            oOrder.Exchange = "NASDAQ"
            oOrder.UnderlyerSymbol = sUnderlyer
            oOrder.UnderlyerCountry = oOrder.Country
            oOrder.UnderlyerExchange = oOrder.Exchange
            oOrder.UnderlyerSymbolType = enuSymbolType.enuStock
            oOrder.Margin = 0
            oOrder.PriceFactor = 1
            CLogUtils.LogIt(String.Format("{1},{0}: Symbol object could not be loaded.", "OrderGXTToNS", oGXTOrder.Symbol), CLogUtils.enuLogFrequency.enuMedium)
        Else
            oOrder.Country = oSymbolInfo.Country
            oOrder.Exchange = oSymbolInfo.Exchange
            oOrder.UnderlyerSymbol = oSymbolInfo.Symbol
            oOrder.UnderlyerCountry = oSymbolInfo.Country
            oOrder.UnderlyerExchange = oSymbolInfo.Exchange
            oOrder.UnderlyerSymbolType = oSymbolInfo.SymbolType
            oOrder.Margin = oSymbolInfo.Margin
            oOrder.PriceFactor = oSymbolInfo.PriceFactor
        End If
        oOrder.AccountName = oGXTOrder.AccountNumber
        oOrder.Symbol = sSymbol
        oOrder.SymbolType = nSymbolType
        oOrder.OptionContract = oOption
        oOrder.Periodicity = enuPeriodicity.enuDay
        oOrder.Compression = 1
        oOrder.Commission = oGXTOrder.Commission
        oOrder.ExecutionDate = oGXTOrder.ExecutionDate
        oOrder.LimitPrice = oGXTOrder.LimitPrice
        oOrder.OrderAction = CTranscendUtils.OrderActionFromString(oGXTOrder.OrderDirection)
        ' The server's UTC transaction time becomes OrderDate, which MessageAccounts compares when
        ' deciding which of two same-token orders to keep.
        oOrder.OrderDate = oGXTOrder.UTCTransactionTimeToDate()

        'Determine Order Status
        oOrder.OrderEvent = CTranscendUtils.OrderEventFromString(oGXTOrder.OrderStatus)
        oOrder.OrderNumber = oGXTOrder.OrderID
        ' For example, an OrderID of "abc123-<guid>" gives the token "abc123"; an ID without a
        ' hyphen is its own token.
        oOrder.Token = Split(oGXTOrder.OrderID, "-")(0)
        oOrder.OrderType = CTranscendUtils.OrderTypeFromChar(oGXTOrder.OrderType)
        oOrder.Quantity = CSng(oGXTOrder.Quantity)
        oOrder.StopPrice = oGXTOrder.StopPrice
        oOrder.TimeInForce = CTranscendUtils.OrderTIFFromChar(oGXTOrder.TIF)
        oOrder.Message = oGXTOrder.OrderMsg
        If oGXTOrder.NumExecutionReports > 0 Then
            oOrder.ExecutionPrice = oGXTOrder.ExecutionReportPrice(oGXTOrder.NumExecutionReports - 1)
            oOrder.LastPrice = oGXTOrder.ExecutionReportPrice(oGXTOrder.NumExecutionReports - 1)
        End If
        Return oOrder
    End Function

    ''' <summary>
    ''' Tears the session down. mbLoggedIn is cleared first, so that waits and public calls see the
    ''' session as disconnected. Then the session is shut down and the worker stopped, allowing 5
    ''' seconds before it is aborted. The monitor is disposed of only when bDisableTimer is True,
    ''' and finally the window, trade plan manager, collections and advise handles are released.
    ''' </summary>
    Private Sub DisconnectInternal(ByVal bDisableTimer As Boolean)
        'Set Login Status to False
        mbLoggedIn = False

        ' The session goes first so that the worker's next swap sees Nothing and stops pulling
        ' messages.
        If Not moFixServer Is Nothing Then
            moFixServer.Shutdown(True)
            moFixServer = Nothing
        End If
        If Not moMessageThread Is Nothing Then
            ' Only a thread that is running or waiting is signalled; the 10 ms WaitOne in its loop
            ' then sees the event and ends the loop.
            If moMessageThread.ThreadState = System.Threading.ThreadState.Running OrElse moMessageThread.ThreadState = System.Threading.ThreadState.WaitSleepJoin Then
                moEventTerminate.Set()
                If Not moMessageThread.Join(5000) Then
                    modOTError.Log("CTranscendClient_MessageThread couldn't be terminated gracefully. Aborting it...")
                    moMessageThread.Abort()
                    modOTError.Log("CTranscendClient_MessageThread aborted.")
                End If
            End If
        End If
        ' Cleared in all cases, so the next Connect always starts a new thread and queue.
        moMessageThread = Nothing
        moEventTerminate = Nothing
        mqueMessagesToProcess = Nothing

        ' Connect and MessageLogout pass False so that reconnection attempts continue; Disconnect
        ' and Dispose pass True.
        If bDisableTimer Then
            If Not moTimerMonitor Is Nothing Then
                moTimerMonitor.Dispose()
                moTimerMonitor = Nothing
            End If
        End If

        ' The window's Shutdown runs its own Unadvise routines, and the trade plan manager is
        ' disposed of before the reference to it is dropped.
        If Not moNSManager Is Nothing Then moNSManager.Shutdown() 'Will Call all the Required Unadvise Routines
        If Not moTradePlanManager Is Nothing Then moTradePlanManager.Dispose()

        mdelMessageLogout = Nothing
        mdelMessageLogon = Nothing
        mdelMessageReject = Nothing
        mdelMessageRoutes = Nothing
        mdelMessageAccounts = Nothing
        mdelMessagePositionUpdate = Nothing
        mdelMessageOrder = Nothing
        mdelMessageOrderExecutionReport = Nothing
        mdelMessageOrderCancelReject = Nothing
        mcolAccounts = Nothing
        mcolOpenPositions = Nothing
        mcolHistPositions = Nothing
        mcolOpenOrders = Nothing
        mcolHistOrders = Nothing
        mcolStockRoutes = Nothing
        mcolOptionRoutes = Nothing
        mlistEasyToBorrow = Nothing
        moTradePlanManager = Nothing
        moNSManager = Nothing
        ' Uses the handles that Connect received when advising the window.
        If Not moNotifyManager Is Nothing Then
            moNotifyManager.UnadviseAccountEvents(Broker, msAccountHandle)
            moNotifyManager.UnadviseOrderEvents(Broker, msOrderHandle)
            moNotifyManager.UnadvisePositionEvents(Broker, msPositionHandle)
        End If
    End Sub

    ''' <summary>
    ''' Polls until bSignal turns True, which gives True; the session disappears or a server error
    ''' arrives, which gives False; or nTimeout passes, which also gives False. bSignal is a field
    ''' passed ByRef, so the loop sees the handlers' changes. Each pass calls goProcess.DoEvents and
    ''' sleeps 10 ms. Without a process object the loop exits and the default False is returned.
    ''' </summary>
    Private Function WaitSignal(ByVal nTimeout As TimeSpan, ByRef bSignal As Boolean) As Boolean
        Dim nStartTime As DateTime
        Try
            nStartTime = DateTime.Now
            While True
                If moFixServer Is Nothing Then
                    Return False
                End If
                ' This is checked before the signal, so a Reject wins even when the flag is also
                ' set.
                If msServerError.Length > 0 Then
                    Return False
                End If
                If bSignal Then Return True
                ' For example, with a 30-second timeout, a call started at 10:00:00 gives up on
                ' the first check after 10:00:30.
                If nTimeout < (DateTime.Now.Subtract(nStartTime)) Then Return False

                If modMain.goProcess Is Nothing Then Exit While
                modMain.goProcess.DoEvents(True)
                Thread.Sleep(10)
            End While
        Catch ex As System.Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns True once neither the old nor the new order number is open, and False on timeout or
    ''' when the collection has been cleared by a disconnect. It polls in the same DoEvents and 10
    ''' ms pattern as WaitSignal.
    ''' </summary>
    Private Function WaitForOrderCancellation(ByVal sPriorOrderNumber As String, ByVal sNewOrderNumber As String, ByVal nTimeout As TimeSpan) As Boolean
        Dim nStartTime As DateTime
        Try
            nStartTime = DateTime.Now
            While True
                If mcolOpenOrders Is Nothing Then
                    Return False
                End If
                If Not mcolOpenOrders.ContainsOrder(sPriorOrderNumber) AndAlso Not mcolOpenOrders.ContainsOrder(sNewOrderNumber) Then Return True
                If nTimeout < (DateTime.Now.Subtract(nStartTime)) Then Return False

                If modMain.goProcess Is Nothing Then Exit While
                modMain.goProcess.DoEvents(True)
                Thread.Sleep(10)
            End While
        Catch ex As System.Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Adds up the value of every position manager in the account, letting each manager price its
    ''' legs through the utility and data services.
    ''' </summary>
    Private Function AllPositionsValue(ByVal sAccountName As String) As Double
        Dim oPositionManager As VTBase80.IPositionManager
        For Each oPositionManager In mcolOpenPositions.PositionsByAccount(sAccountName)
            AllPositionsValue = AllPositionsValue + oPositionManager.AllPositionsValue(moOTUtility, moDataManager)
        Next oPositionManager
    End Function

    ''' <summary>
    ''' Timer callback, run every 5 seconds on a timer thread. Without saved credentials it disposes
    ''' of the timer; otherwise, while not logged in, it queues MonitorReconnect through the
    ''' synchronization object instead of reconnecting directly on this thread.
    ''' </summary>
    Private Overloads Sub MonitorConnection(ByVal oState As Object)
        ' A tick that arrives while the previous one is still inside this method returns at once.
        If mbMonitorBusy Then Exit Sub
        mbMonitorBusy = True
        Try
            If moThreadSynch Is Nothing Then
                Exit Sub
            End If
            If mdelMonitorReconnect Is Nothing Then
                Exit Sub
            End If

            If Not msUserID Is Nothing AndAlso msUserID.Length > 0 AndAlso _
               Not msPassword Is Nothing AndAlso msPassword.Length > 0 Then
            Else
                'Stop monitoring if there are no credentials found
                If Not moTimerMonitor Is Nothing Then
                    moTimerMonitor.Dispose()
                    moTimerMonitor = Nothing
                End If
                Exit Sub
            End If

            'If the Client is disconnected, attempt to reconnect
            If Not mbLoggedIn Then
                ' BeginInvoke does not wait, so the timer thread returns right away; the reconnect
                ' itself is limited to one at a time by the mbConnecting guard in Connect.
                moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelMonitorReconnect)
            End If
        Finally
            mbMonitorBusy = False
        End Try
    End Sub
    ''' <summary>
    ''' Reconnects with the saved settings, passing empty or zero values for the arguments Connect
    ''' ignores; the login check is repeated because the session may have come back after the tick
    ''' was queued.
    ''' </summary>
    Private Overloads Sub MonitorReconnect()
        If Not mbLoggedIn Then
            Connect(msUserID, msPassword, msAccountName, "", 0, 0, mnTimeout, mfMaxLeverage, "", "", "")
        End If
    End Sub

    ''' <summary>
    ''' Worker loop. It swaps in the session's received queue under the write lock, dequeues every
    ''' message and posts each to its typed handler through the synchronization object, then waits
    ''' 10 ms for the terminate event. Exceptions are logged and the loop carries on.
    ''' </summary>
    Private Overloads Sub MessageProcessingThread(ByVal oData As Object)
        Dim oMessage As CMessage
        Dim oTmpQueue As Queue(Of CMessage)

        Do
            Try
                If Not moFixServer Is Nothing Then
                    ' moFixServer is checked again inside the lock because DisconnectInternal may
                    ' set it to Nothing between the first check and the lock.
                    moFixServer.RcvdLock.EnterWriteLock()
                    Try
                        If Not moFixServer Is Nothing Then
                            ' For example, if the session has three messages queued, the swap
                            ' hands those three to this thread and gives the session the drained
                            ' queue from the previous pass.
                            oTmpQueue = moFixServer.RcvdQueue
                            moFixServer.RcvdQueue = mqueMessagesToProcess
                            mqueMessagesToProcess = oTmpQueue
                        End If
                    Finally
                        moFixServer.RcvdLock.ExitWriteLock()
                    End Try
                End If

                Do While Not mqueMessagesToProcess Is Nothing AndAlso mqueMessagesToProcess.Count > 0
                    oMessage = mqueMessagesToProcess.Dequeue
                    ' The order of the TypeOf cases decides which handler is chosen. Message types
                    ' without a case, and any message posted after its delegate was cleared, are
                    ' not handled.
                    Select Case True
                        Case TypeOf oMessage Is CMessageA_Logon
                            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelMessageLogon, oMessage)
                        Case TypeOf oMessage Is CMessageC_EMail
                            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelMessageEMail, oMessage)
                        Case TypeOf oMessage Is CMessageXc_PositionUpdate
                            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelMessagePositionUpdate, oMessage)
                        Case TypeOf oMessage Is CMessageXe_Order
                            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelMessageOrder, oMessage)
                        Case TypeOf oMessage Is CMessage8_ExecutionReport
                            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelMessageOrderExecutionReport, oMessage)
                        Case TypeOf oMessage Is CMessage3_Reject
                            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelMessageReject, oMessage)
                        Case TypeOf oMessage Is CMessage9_OrderCancelReject
                            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelMessageOrderCancelReject, oMessage)
                        Case TypeOf oMessage Is CMessageXd_AccountUpdate
                            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelMessageAccountUpdate, oMessage)
                        Case TypeOf oMessage Is CMessageXa_Routes
                            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelMessageRoutes, oMessage)
                        Case TypeOf oMessage Is CMessageXb_Accounts
                            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelMessageAccounts, oMessage)
                        Case TypeOf oMessage Is CMessage5_Logout
                            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelMessageLogout, oMessage)
                    End Select
                Loop

                ' The thread stops when the terminate event is set or has been cleared, which is
                ' how DisconnectInternal ends it.
                If Not moEventTerminate Is Nothing Then
                    If moEventTerminate.WaitOne(10, True) Then Exit Do
                Else : Exit Do
                End If
            Catch ex As System.Exception
                ' An exception in one pass is logged and the loop goes on, so one bad message does
                ' not stop the thread.
                modOTError.LogException(ex, True)
            End Try
        Loop
    End Sub

    '-----------------------------------
    'Declare Client Callback Delegates
    '-----------------------------------
    Private Delegate Sub del_MessageLogout(ByVal oMessage As CMessage5_Logout)
    ''' <summary>
    ''' Each delegate matches one handler's signature, so BeginInvoke can carry the concrete message
    ''' type through to that handler.
    ''' </summary>
    Private Delegate Sub del_MessageLogon(ByVal oMessage As CMessageA_Logon)
    Private Delegate Sub del_MessageReject(ByVal oMessage As CMessage3_Reject)
    Private Delegate Sub del_MessageRoutes(ByVal oMessage As CMessageXa_Routes)
    Private Delegate Sub del_MessageAccounts(ByVal oMessage As CMessageXb_Accounts)
    Private Delegate Sub del_MessageAccountUpdate(ByVal oMessage As CMessageXd_AccountUpdate)
    Private Delegate Sub del_MessagePositionUpdate(ByVal oMessage As CMessageXc_PositionUpdate)
    Private Delegate Sub del_MessageOrder(ByVal oMessage As CMessageXe_Order)
    Private Delegate Sub del_MessageOrderExecutionReport(ByVal oMessage As CMessage8_ExecutionReport)
    Private Delegate Sub del_MessageOrderCancelReject(ByVal oMessage As CMessage9_OrderCancelReject)
    Private Delegate Sub del_MessageEMail(ByVal oMessage As CMessageC_EMail)
    ''' <summary>
    ''' Takes no arguments, because MonitorReconnect reads the saved credentials and settings from
    ''' fields.
    ''' </summary>
    Private Delegate Sub del_MonitorReconnect()
End Class
