' Connects the program's broker interface, IBrokerClient, to the broker's COM components. Connect
' logs in, pumps UI messages until both the quote and order servers report logon, checks the
' routes, then builds the trade plan manager and starts a five-second connection monitor. Broker
' events arrive in the moMB* handlers, which queue them with BeginInvoke onto moThreadSynch, so
' the On* methods that change accounts, orders and positions run one at a time on that control's
' thread. Those collections are recreated on every order-server logon and set to Nothing by
' TerminateGlobals, so each reader has to allow for Nothing. The flags mbQuotesLoggedIn,
' mbOrdersLoggedIn, mbConnected and mbDisconnecting carry connection state between the event
' handlers, the wait loops and the monitor.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports VTBase80
Imports VTBrokerageUtility80
Imports VTTradePlanEngine80
Imports VTUtility80

Partial Public Class CMBClient
    Implements IBrokerClient
    Implements IDisposable

    'Constants
    Private Const REQUIRED_VERSION As String = "11.8.0.43"

    Private Const FOREX_RECON_BEGIN As Date = #11:45:00 PM#
    Private Const FOREX_RECON_END As Date = #12:15:00 AM#
    Private Const EQUITIES_RECON_BEGIN As Date = #11:00:00 PM#
    Private Const EQUITIES_RECON_END As Date = #7:30:00 AM#

    ''' <summary>
    ''' DEFAULT_MB_ROUTE_AB and DEFAULT_MB_ROUTE_C are the route names LoadRoutes treats as default
    ''' routes. They are matched case-insensitively and stored under COrderUtils.DefaultRoute, so
    ''' callers see only that common name. PlaceOrder compares the real name against
    ''' DEFAULT_MB_ROUTE_AB to decide whether a Day order must be sent as RightNow.
    ''' </summary>
    Private Const DEFAULT_MB_ROUTE_AB As String = "MBTX"
    Private Const DEFAULT_MB_ROUTE_C As String = "MBTR"
    ''' <summary>
    ''' Passed as the timeout argument to GetSingleQuote in InitOrderPrices, so each order placement
    ''' or replacement can wait on this value while it fetches a quote.
    ''' </summary>
    Private Const QUOTE_TIMEOUT As Integer = 10000
    ''' <summary>
    ''' Period of moTimerMonitor in milliseconds. MonitorConnection runs once immediately after a
    ''' successful Connect and then every five seconds until Disconnect disposes the timer.
    ''' </summary>
    Private Const MONITOR_DELAY_PERIOD As Long = 5000

    'Private Dims
    Private WithEvents moMBCommManager As TelleRo.MiroliaComMgr
    Private WithEvents moMBOrderClient As TordeRex.MiroliaOrderClient
    Private WithEvents moMBQuotesClient As MBTQUOTELib.MiroliaQuotes
    Private WithEvents moMIROLIAManager As frmMBManager
    ''' <summary>
    ''' Holds the latest connection state for each server index, written by OnHealthUpdate.
    ''' WaitDisconnect treats a Nothing list as already disconnected.
    ''' </summary>
    Private mcolServerStatus As SortedList
    Private mcolAccounts As IAccountCollection
    Private mcolOpenOrders As IOrderCollection
    Private mcolOpenPositions As IPositionCollection
    Private mcolHistPositions As IPositionHistCollection
    Private mcolRoutes As IRouteCollection
    Private moSWLiveTradeServer As CSWLiveTradeServerAPI
    Private moDataManager As IDataManager
    Private moAnalyzeManager As IAnalyzeManager
    Private moTradePlanManager As ITradePlanManager
    Private moOTUtility As IOTUtility
    Private moBrokerageDB As dao.Database
    Private moNotifyManager As CNotificationManager
    Private moVendorUtils As CVendorUtils
    ''' <summary>
    ''' Real name of the broker's default route as found by LoadRoutes. PlaceOrder sends this name
    ''' whenever the caller chose the common default route.
    ''' </summary>
    Private msDefaultRoute As String
    ''' <summary>
    ''' True only while Disconnect runs. Connect, InitGlobals and the connect, logon, account, order
    ''' and position COM handlers return early on it, and MonitorConnection queues MonitorDisconnect
    ''' instead of a reconnect.
    ''' </summary>
    Private mbDisconnecting As Boolean
    ''' <summary>
    ''' Only OnAccountLoaded can set this True, and only when every broker account is enabled.
    ''' Disconnect and OnOrderServerClose clear it. WaitOrderServerConnect, Connect, InitGlobals and
    ''' MonitorReconnect all read it.
    ''' </summary>
    Private mbOrdersLoggedIn As Boolean
    ''' <summary>
    ''' Set True by OnQuotesServerLogonSucceed and cleared by Disconnect and OnQuotesServerClose.
    ''' WaitQuoteServerConnect polls it while Connect waits.
    ''' </summary>
    Private mbQuotesLoggedIn As Boolean
    ''' <summary>
    ''' True only after InitGlobals succeeded with both servers logged in. The close handlers clear
    ''' it when a server drops, and MonitorReconnect can set it again without a new Connect.
    ''' </summary>
    Private mbConnected As Boolean
    ''' <summary>
    ''' Copied from the broker's default account each time OnAccountLoaded runs, and reset to False
    ''' at the start of every Connect.
    ''' </summary>
    Private mbPermedForForex As Boolean
    Private msAccountName As String
    Private msUserID As String
    Private msPassword As String
    ''' <summary>
    ''' Timeout in seconds. Both logon waits and every CancelOrder wait turn it into a TimeSpan with
    ''' FromSeconds.
    ''' </summary>
    Private mnTimeout As Integer
    Private mfMaxLeverage As Single
    Private msForexSpotCode As String
    Private msForexContributor As String
    ''' <summary>
    ''' These delegates are what the moMB* event handlers queue with BeginInvoke. Each delegate's
    ''' signature has to match the Object array its handler builds, because the arguments are bound
    ''' at run time.
    ''' </summary>
    Private mdelOnHealthUpdate As del_OnHealthUpdate
    Private mdelOnCriticalShutdown As del_OnCriticalShutdown
    Private mdelOnQuoteServerConnect As del_OnQuoteServerConnect
    Private mdelOnQuoteServerClose As del_OnQuoteServerClose
    Private mdelOnQuoteServerLogonSucceed As del_OnQuoteServerLogonSucceed
    Private mdelOnOrderServerConnect As del_OnOrderServerConnect
    Private mdelOnOrderServerClose As del_OnOrderServerClose
    Private mdelOnOrderServerLogonSucceed As del_OnOrderServerLogonSucceed
    Private mdelOnAccountLoaded As del_OnAccountLoaded
    Private mdelOnBalanceUpdate As del_OnBalanceUpdate
    Private mdelOnDefaultAccountChanged As del_OnDefaultAccountChanged
    Private mdelOnSubmit As del_OnSubmit
    Private mdelOnAcknowledge As del_OnAcknowledge
    ''' <summary>
    ''' Declared as del_OnAcknowledge, which has the same single MiroliaOpenOrder parameter that
    ''' OnExecute takes.
    ''' </summary>
    Private mdelOnExecute As del_OnAcknowledge
    Private mdelOnReplacePlaced As del_OnReplacedPlaced
    Private mdelOnReplaceRejected As del_OnReplaceRejected
    Private mdelOnRemove As del_OnRemove
    Private mdelOnHistoryAdded As del_OnHistoryAdded
    Private mdelOnPositionAdded As del_OnPositionAdded
    Private mdelOnPositionUpdated As del_OnPositionUpdated
    ''' <summary>
    ''' The monitor delegates are queued by MonitorConnection from the timer thread, not by a broker
    ''' event.
    ''' </summary>
    Private mdelMonitorReconnect As del_MonitorReconnect
    Private mdelMonitorDisconnect As del_MonitorDisconnect
    ''' <summary>
    ''' Thread-pool timer that calls MonitorConnection. It is created only by a successful Connect
    ''' and is disposed early in Disconnect.
    ''' </summary>
    Private moTimerMonitor As System.Threading.Timer
    ''' <summary>
    ''' Every BeginInvoke goes to its ctlThreadSynchronization control, so all On* handlers,
    ''' MonitorReconnect and MonitorDisconnect run on that control's thread. While it is Nothing,
    ''' the COM handlers drop their events.
    ''' </summary>
    Private moThreadSynch As VTUtility80.frmThreadSynch

#Region " IDisposable Support "

    ''' <summary>
    ''' Disconnect runs first, so the timer, globals and broker objects are torn down while the
    ''' collaborators they call still exist. Only after that are the vendor utilities disposed and
    ''' the references dropped.
    ''' </summary>
    Private Sub Dispose() Implements IDisposable.Dispose

        Disconnect()

        If moVendorUtils IsNot Nothing Then
            moVendorUtils.Dispose()
        End If

        moDataManager = Nothing
        moAnalyzeManager = Nothing
        moOTUtility = Nothing
        moNotifyManager = Nothing
        moBrokerageDB = Nothing
        moThreadSynch = Nothing
        moVendorUtils = Nothing

        ' Tells the runtime not to finalize this instance after explicit disposal.
        GC.SuppressFinalize(Me)

    End Sub

#End Region

#Region " IBrokerClient Connection Members "

    ''' <summary>
    ''' Logs in and waits for both servers, then returns mbConnected. On failure, sError receives a
    ''' translated message. Each failure after InitMBObjects is followed by Disconnect, so a later
    ''' call starts from an empty state. A call made while Connect or Disconnect is already running
    ''' returns False at once.
    ''' </summary>
    Private Function Connect(
        ByVal sUserID As String,
        ByVal sPassword As String,
        ByVal sAccountName As String,
        ByVal sHost As String,
        ByVal nPort As Integer,
        ByVal nClientID As Integer,
        ByVal nTimeout As Integer,
        ByVal fMaxLeverage As Single,
        ByVal sForexSpotCode As String,
        ByVal sForexContributor As String,
        ByRef sError As String) As Boolean Implements IBrokerClient.Connect

        ' A Static local in an instance method is kept per instance, so this flag blocks re-entry
        ' only on this client. Re-entry is possible because the wait loops pump messages through
        ' goProcess.DoEvents while Connect is still running.
        Static bInside As Boolean

        'Don't allow for this function to reenter...
        If bInside Then Exit Function
        ' A Connect requested while Disconnect is tearing down returns False instead of rebuilding
        ' objects that are being released.
        If mbDisconnecting Then Exit Function
        bInside = True

        Try
            'Disconnect if we already have a connection to MB Trading...
            If moMBCommManager IsNot Nothing Then Disconnect()

            'Initialize the passed in values for the connection...
            msAccountName = sAccountName
            msUserID = sUserID
            msPassword = sPassword
            ' mnTimeout is kept for the whole session. It limits the logon waits below and every
            ' later CancelOrder wait.
            mnTimeout = nTimeout
            mfMaxLeverage = fMaxLeverage
            msForexSpotCode = sForexSpotCode
            msForexContributor = sForexContributor
            mbPermedForForex = False ' Important: Initialize this value before you connect as it is used in the code...

            'Initialize MB Trading's objects...
            If InitMBObjects(sError) = False Then
                ' When InitMBObjects fails, Disconnect clears whatever was partly built before
                ' False is returned with InitMBObjects' message in sError.
                Disconnect()
                Return False
            End If

            ' Login goes ahead only when no earlier instance is reported for msUserID.
            ' moOTUtility's open positions are reset before DoLogin, so positions are loaded again
            ' for this session.
            If moMBCommManager.IsPreviousInstanceDetected(msUserID) = False Then
                moOTUtility.ResetOpenPositions()
                ' The first argument to DoLogin is a fixed value, passed as is. A True result is
                ' not taken as being connected: the code then waits for the logon handlers to set
                ' mbQuotesLoggedIn and mbOrdersLoggedIn.
                If moMBCommManager.DoLogin(1027, msUserID, msPassword, "") = True Then
                    goProcess.ProcessMajor = TL("Connecting to '%1'", Broker)
                    CLogUtils.LogIt(String.Format("Connecting to '{0}'", Broker))
                    ' The two waits run one after the other, and each gets the full timeout. With
                    ' mnTimeout = 30 and a quote logon after 12 s, the order wait still allows
                    ' another 30 s, so Connect can block for about 60 s in the worst case.
                    WaitQuoteServerConnect(TimeSpan.FromSeconds(mnTimeout))
                    WaitOrderServerConnect(TimeSpan.FromSeconds(mnTimeout))
                Else
                    ' This is the only failure that writes sError before the checks below. Because
                    ' it is already set, the timeout messages further down do not replace it.
                    sError = TL("Login failure, invalid User ID and/or Password given or connection could not be established.")
                End If

                ' Both servers must have logged on. After a failed DoLogin both flags are still
                ' False, so control goes straight to the error handling.
                If mbQuotesLoggedIn And mbOrdersLoggedIn Then
                    ' Routes come from LoadRoutes during the order-server logon. An account with
                    ' no routes, or with neither default route name, is refused even though both
                    ' servers accepted the login.
                    If mcolRoutes Is Nothing OrElse mcolRoutes.NumRoutes() = 0 Then
                        sError = TL("Account failure, no routes could be loaded for your account please contact MB Trading.")
                    ElseIf mcolRoutes.DefaultRoute Is Nothing Then
                        sError = TL("Account failure, no default route (MBTX, MBTR) could be loaded for your account please contact MB Trading.")
                    Else
                        ' InitGlobals creates the trade plan manager and announces the connection,
                        ' and its result becomes mbConnected.
                        mbConnected = InitGlobals(sError)
                    End If
                End If

                ' The manager window and the monitor timer exist only for a connected session.
                ' This is why the Show methods and IBrokerClient_CloseManagers test
                ' moMIROLIAManager for Nothing.
                If mbConnected Then
                    moMIROLIAManager = New frmMBManager
                    AddHandler moMIROLIAManager.OnSavePrefs, AddressOf moMIROLIAManager_OnSavePrefs
                    ' A due time of 0 makes the first MonitorConnection call immediate. Later
                    ' calls follow every MONITOR_DELAY_PERIOD milliseconds on thread-pool threads.
                    moTimerMonitor = New Threading.Timer(AddressOf MonitorConnection, Nothing, 0, MONITOR_DELAY_PERIOD)
                Else
                    ' A message set earlier (login failure, route failure, or one from
                    ' InitGlobals) is kept. Only an empty sError gets a timeout message: the quote
                    ' server is named when it never logged on, and the order server otherwise.
                    If sError Is Nothing OrElse sError.Length = 0 Then
                        If mbQuotesLoggedIn = False Then
                            sError = TL("Connection timed out connecting to MB Trading quotes server.")
                        Else
                            sError = TL("Connection timed out connecting to MB Trading order server.")
                        End If
                    End If
                    ' Clears flags, globals and broker objects so a later Connect starts from
                    ' nothing.
                    Disconnect()
                End If
            Else
                ' The desktop logs the previous instance off when it reports it; start over, past the
                ' re-entry guard, which would otherwise return False at once.
                bInside = False
                Return Connect(sUserID, sPassword, sAccountName, sHost, nPort, nClientID, nTimeout, fMaxLeverage, sForexSpotCode, sForexContributor, sError)
            End If

            ' Reached only on the login path. The previous-instance branch has already returned
            ' the result of its own Connect call.
            Return mbConnected
        Finally
            ' Runs on every exit, including an exception, so the guard is never left set.
            bInside = False
        End Try
    End Function

    ''' <summary>
    ''' Tears down in a fixed order. The flags go first, so handlers and the monitor already see a
    ''' disconnected state. The timer follows, so no new monitor ticks start. TerminateGlobals runs
    ''' while the broker objects still exist, then TerminateMBObjects, and finally the Disconnect
    ''' notification. A nested call returns Nothing, which as a Boolean is False.
    ''' </summary>
    Private Function Disconnect() As Boolean Implements IBrokerClient.Disconnect

        Static bInside As Boolean

        If bInside Then Return Nothing
        bInside = True
        ' Raised before anything is released, so connect, logon and order events that arrive
        ' during teardown return early and Connect refuses to start.
        mbDisconnecting = True

        Try
            'Set the connection flag = False...
            mbConnected = False
            mbOrdersLoggedIn = False
            mbQuotesLoggedIn = False

            ' Disposing the timer stops further MonitorConnection calls for this session.
            If moTimerMonitor IsNot Nothing Then
                moTimerMonitor.Dispose()
                moTimerMonitor = Nothing
            End If

            'TERMINATE THE GLOBALS...
            TerminateGlobals()

            'TERMINATE THE MB TRADING OBJECTS...
            TerminateMBObjects()

            'Notify all who are listening that we are disconnecting...
            If moNotifyManager IsNot Nothing Then
                ' Sent on every Disconnect, including those from Connect's failure paths, so
                ' listeners may see a Disconnect without an earlier Connect.
                moNotifyManager.NotifyBrokerEvent(Broker, Name, CNotificationManager.enuBrokerEvent.Disconnect, True)
            End If

            Return True
        Finally
            bInside = False
            ' Cleared in Finally, so Connect can run again even if the teardown threw.
            mbDisconnecting = False
        End Try

    End Function

#End Region

#Region " IBrokerClient Informational Member Functions "

    ''' <summary>
    ''' Hides rather than closes the window, so the same instance can be shown again by any of the
    ''' Show methods.
    ''' </summary>
    Private Sub IBrokerClient_CloseManagers() Implements IBrokerClient.CloseManagers
        If moMIROLIAManager IsNot Nothing Then
            moMIROLIAManager.Hide()
        End If
    End Sub

    ''' <summary>
    ''' All four Show methods open the same manager window. moMIROLIAManager exists only after a
    ''' successful Connect.
    ''' </summary>
    Private Sub IBrokerClient_ShowAccountInfo() Implements IBrokerClient.ShowAccountInfo
        ' WindowState is set to Normal first so a minimized manager is restored. MainWindowDetails
        ' fills oMainWindowDetails by reference, and that value is passed with moOTUtility.Mode to
        ' ShowManager before the window is brought to front.
        Dim oMainWindowDetails As IWindowInfo
        If moMIROLIAManager IsNot Nothing Then
            moMIROLIAManager.WindowState = FormWindowState.Normal
            moOTUtility.MainWindowDetails(oMainWindowDetails)
            moMIROLIAManager.ShowManager(moOTUtility.Mode, oMainWindowDetails)
            moMIROLIAManager.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Same steps as IBrokerClient_ShowAccountInfo.
    ''' </summary>
    Private Sub IBrokerClient_ShowPositionInfo() Implements IBrokerClient.ShowPositionInfo
        Dim oMainWindowDetails As IWindowInfo
        If moMIROLIAManager IsNot Nothing Then
            moMIROLIAManager.WindowState = FormWindowState.Normal
            moOTUtility.MainWindowDetails(oMainWindowDetails)
            moMIROLIAManager.ShowManager(moOTUtility.Mode, oMainWindowDetails)
            moMIROLIAManager.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Same steps as IBrokerClient_ShowAccountInfo.
    ''' </summary>
    Private Sub IBrokerClient_ShowOrderInfo() Implements IBrokerClient.ShowOrderInfo
        Dim oMainWindowDetails As IWindowInfo

        If moMIROLIAManager IsNot Nothing Then
            moMIROLIAManager.WindowState = FormWindowState.Normal
            moOTUtility.MainWindowDetails(oMainWindowDetails)
            moMIROLIAManager.ShowManager(moOTUtility.Mode, oMainWindowDetails)
            moMIROLIAManager.BringToFront()
        End If

    End Sub

    ''' <summary>
    ''' Same steps as IBrokerClient_ShowAccountInfo.
    ''' </summary>
    Private Sub IBrokerClient_ShowNotifications() Implements IBrokerClient.ShowNotifications
        Dim oMainWindowDetails As IWindowInfo

        If moMIROLIAManager IsNot Nothing Then
            moMIROLIAManager.WindowState = FormWindowState.Normal
            moOTUtility.MainWindowDetails(oMainWindowDetails)
            moMIROLIAManager.ShowManager(moOTUtility.Mode, oMainWindowDetails)
            moMIROLIAManager.BringToFront()
        End If

    End Sub

    Private Function IBrokerClient_EditSettings() As Boolean Implements IBrokerClient.EditSettings
        Return False 'Unsupported
    End Function

#End Region

#Region " IBrokerClient Supported Order Type Member Functions "

    ''' <summary>
    ''' Builds a fresh COrderSupport that describes what this broker accepts. It holds one account
    ''' entry per loaded account, the list of route names, and a table of symbol type by order type
    ''' with the allowed time-in-force values. Every order type is offered with the same four
    ''' actions and the same route list. When not connected, mcolAccounts and mcolRoutes are
    ''' Nothing, so the result lists no accounts and sRoutes stays Nothing.
    ''' </summary>
    Private Function IBrokerClient_OrderSupport() As IOrderSupport Implements IBrokerClient.OrderSupport
        Dim nActions() As IOrder.enuOrderAction
        Dim sRoutes() As String = Nothing
        Dim dblOpenPositionsValue As Double
        Dim nIndex As Integer
        Dim oAccount As IAccount
        Dim oOrderSupport As IOrderSupport = New COrderSupport(Broker)
        Dim oRoute As IRoute

        'Add account support details...
        If mcolAccounts IsNot Nothing Then
            ' Each account supplies its margin, equity, buying power and open positions value.
            ' Equity is passed in two of the argument positions.
            For Each oAccount In mcolAccounts.Accounts
                dblOpenPositionsValue = oAccount.TotalPositionsValue
                oOrderSupport.AddAccountSupport(oAccount.AccountName, oAccount.Margin, oAccount.CurrentEquity, oAccount.CurrentBP, oAccount.CurrentEquity, dblOpenPositionsValue)
            Next
        End If

        'Create the route list...
        If mcolRoutes IsNot Nothing Then
            ' ReDim Preserve grows sRoutes by one slot per route, in collection order. With two
            ' routes the array ends with indexes 0 and 1. Default routes appear under the common
            ' name because LoadRoutes renamed them.
            nIndex = 0
            For Each oRoute In mcolRoutes.Routes
                'Expand the list...
                ReDim Preserve sRoutes(nIndex)
                sRoutes(nIndex) = oRoute.Name
                nIndex = nIndex + 1
            Next
        End If

        ' The default offered is the common name, not msDefaultRoute. PlaceOrder maps it back to
        ' the real route.
        oOrderSupport.DefaultRoute = COrderUtils.DefaultRoute

        ' The same four actions are allowed for every order type listed below.
        nActions = New IOrder.enuOrderAction() {IOrder.enuOrderAction.Buy,
                                                IOrder.enuOrderAction.Sell,
                                                IOrder.enuOrderAction.SellShort,
                                                IOrder.enuOrderAction.BuyToCover}

        'Market orders...
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Stock,
                                          IOrder.enuOrderType.Market,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.FillOrKill},
                                          False)

        ' Market orders allow FillOrKill only, for Stock, EquityOption, Futures, FuturesOption and
        ' Forex alike. Index has no market entry.
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.EquityOption,
                                          IOrder.enuOrderType.Market,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.FillOrKill},
                                          False)

        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Futures,
                                          IOrder.enuOrderType.Market,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.FillOrKill},
                                          False)

        oOrderSupport.AddOrderTypeSupport(enuSymbolType.FuturesOption,
                                          IOrder.enuOrderType.Market,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.FillOrKill},
                                          False)

        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Forex,
                                          IOrder.enuOrderType.Market,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.FillOrKill},
                                          False)

        'Limit orders...
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Forex,
                                          IOrder.enuOrderType.Limit,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.FillOrKill,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          False)

        ' Limit orders exist for Forex, Stock and Futures only. Stock is the one entry with all
        ' four TIFs; Futures lacks FillOrKill, and Forex offers just FillOrKill and
        ' GoodTillCancel.
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Stock,
                                          IOrder.enuOrderType.Limit,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.FillOrKill,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          True)

        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Futures,
                                          IOrder.enuOrderType.Limit,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          True)

        'Stop orders...
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Stock,
                                          IOrder.enuOrderType.Stop,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          False)

        ' Stop orders are offered for Stock and Futures only, each with RightNow, Day and
        ' GoodTillCancel.
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Futures,
                                          IOrder.enuOrderType.Stop,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          False)

        'Market close orders...
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Forex,
                                          IOrder.enuOrderType.MarketClose,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.FillOrKill,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          False)

        ' MarketClose is the order type CloseSubPosition sends. That method picks FillOrKill for
        ' forex, RightNow for Futures and Day otherwise, and these entries and the Forex one above
        ' list those choices for the symbol types they cover.
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Index,
                                          IOrder.enuOrderType.MarketClose,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          True)

        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Stock,
                                          IOrder.enuOrderType.MarketClose,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          True)

        oOrderSupport.AddOrderTypeSupport(enuSymbolType.EquityOption,
                                          IOrder.enuOrderType.MarketClose,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          True)

        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Futures,
                                          IOrder.enuOrderType.MarketClose,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          True)

        oOrderSupport.AddOrderTypeSupport(enuSymbolType.FuturesOption,
                                          IOrder.enuOrderType.MarketClose,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          True)

        'Stop limit orders...
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Stock,
                                          IOrder.enuOrderType.StopLimit,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          False)

        ' Stop-limit adds the two option types that the plain stop entries leave out. All four
        ' entries use RightNow, Day and GoodTillCancel.
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.EquityOption,
                                          IOrder.enuOrderType.StopLimit,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          False)

        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Futures,
                                          IOrder.enuOrderType.StopLimit,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          False)

        oOrderSupport.AddOrderTypeSupport(enuSymbolType.FuturesOption,
                                          IOrder.enuOrderType.StopLimit,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          False)

        'Market on close orders...
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Stock,
                                          IOrder.enuOrderType.MarketOnClose,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow},
                                          False)

        ' MarketOnClose entries allow RightNow only, for the equity and futures types and their
        ' options.
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.EquityOption,
                                          IOrder.enuOrderType.MarketOnClose,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow},
                                          False)

        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Futures,
                                          IOrder.enuOrderType.MarketOnClose,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow},
                                          False)

        oOrderSupport.AddOrderTypeSupport(enuSymbolType.FuturesOption,
                                          IOrder.enuOrderType.MarketOnClose,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow},
                                          False)

        'Relative market orders...
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Forex,
                                          IOrder.enuOrderType.RelativeMarket,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.FillOrKill,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          False)

        ' RelativeMarket follows the limit pattern: Stock with four TIFs, Futures without
        ' FillOrKill, and Forex with FillOrKill and GoodTillCancel.
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Stock,
                                          IOrder.enuOrderType.RelativeMarket,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.FillOrKill,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          True)

        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Futures,
                                          IOrder.enuOrderType.RelativeMarket,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          True)

        'Percent trailing stop orders...
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Forex,
                                          IOrder.enuOrderType.PercentTrailingStop,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.FillOrKill,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          False)

        ' PercentTrailingStop follows the same three-way pattern as RelativeMarket.
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Stock,
                                          IOrder.enuOrderType.PercentTrailingStop,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.FillOrKill,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          True)

        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Futures,
                                          IOrder.enuOrderType.PercentTrailingStop,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          True)

        'Trailing stop limit orders...
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Stock,
                                          IOrder.enuOrderType.TrailingStopLimit,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.FillOrKill,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          False)

        ' TrailingStopLimit has no Forex entry. Stock keeps FillOrKill and Futures does not.
        oOrderSupport.AddOrderTypeSupport(enuSymbolType.Futures,
                                          IOrder.enuOrderType.TrailingStopLimit,
                                          nActions,
                                          sRoutes,
                                          New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.RightNow,
                                                                       IOrder.enuTimeInForce.Day,
                                                                       IOrder.enuTimeInForce.GoodTillCancel},
                                          False)

        'Initialize MaxLeverage and related Margin Properties...
        oOrderSupport.MaxLeverage = mfMaxLeverage
        ' Leverage comes from the fMaxLeverage passed to Connect, so it is 0 before the first
        ' Connect.
        oOrderSupport.AllorNone = False

        Return oOrderSupport
    End Function

#End Region

#Region " IBrokerClient Cancel/Close Member Functions "

    ''' <summary>
    ''' Cancels each open order for the symbol whose event is at or before AckReceived, which
    ''' depends on enuOrderEvent listing earlier states with lower values. CancelOrder waits for
    ''' each removal in turn, so the call can take up to mnTimeout seconds per order. It stops at
    ''' the first failure, leaving earlier cancellations in place and sError set by that failure.
    ''' </summary>
    Private Function CancelOrders(
        ByVal sAccountName As String,
        ByVal sSymbol As String,
        ByVal sCountry As String,
        ByVal sExchange As String,
        ByVal nSymbolType As enuSymbolType,
        ByRef sError As String) As Boolean Implements IBrokerClient.CancelOrders

        Dim bSuccess As Boolean = True

        'Attempt to cancel all orders for a given account/symbol combo...
        For Each oOrder As IOrder In mcolOpenOrders.OrdersBySymbol(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
            If oOrder.OrderEvent <= IOrder.enuOrderEvent.AckReceived Then
                bSuccess = bSuccess And CancelOrder(oOrder.OrderNumber, sError)
                If bSuccess = False Then Return False
            End If
        Next

        Return bSuccess
    End Function

    ''' <summary>
    ''' Same loop as the overload above, but OrdersBySymbol gets only account, symbol and country,
    ''' without the exchange and symbol type filters.
    ''' </summary>
    Private Function CancelOrders(
        ByVal sAccountName As String,
        ByVal sSymbol As String,
        ByVal sCountry As String,
        ByRef sError As String) As Boolean Implements IBrokerClient.CancelOrders

        'NOTE: You should NEVER call this function...It was added to retain backwards compatablilty
        '_only. All classes should be passing a symbol type with their symbol when cancelling orders.
        Dim bSuccess As Boolean = True

        'Attempt to cancel all orders for a given account/symbol combo...
        For Each oOrder As IOrder In mcolOpenOrders.OrdersBySymbol(sAccountName, sSymbol, sCountry)
            If oOrder.OrderEvent <= IOrder.enuOrderEvent.AckReceived Then
                bSuccess = bSuccess And CancelOrder(oOrder.OrderNumber, sError)
                If bSuccess = False Then Return False
            End If
        Next

        Return bSuccess
    End Function

    ''' <summary>
    ''' Unlike CancelOrders, this also cancels orders that are partly filled, so no further fills
    ''' reach a position being closed. Orders are selected by underlyer through OrdersByUnderlyer.
    ''' The first failed cancel ends the loop.
    ''' </summary>
    Private Function CancelOrdersByUnderlyer(
        ByVal sAccountName As String,
        ByVal sSymbol As String,
        ByVal sCountry As String,
        ByVal sExchange As String,
        ByVal nSymbolType As enuSymbolType,
        ByRef sError As String) As Boolean Implements IBrokerClient.CancelOrdersByUnderlyer

        Dim bSuccess As Boolean = True

        'Attempt to cancel all orders for a given account/symbol combo...
        For Each oOrder As IOrder In mcolOpenOrders.OrdersByUnderlyer(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
            If oOrder.OrderEvent <= IOrder.enuOrderEvent.AckReceived OrElse oOrder.OrderEvent = IOrder.enuOrderEvent.ExecReceivedPartialyFilled Then
                bSuccess = bSuccess And CancelOrder(oOrder.OrderNumber, sError)
                If bSuccess = False Then Return False
            End If
        Next

        Return bSuccess
    End Function

    ''' <summary>
    ''' Same rule as CancelOrders: orders up to AckReceived are cancelled one by one, and the loop
    ''' stops at the first failure.
    ''' </summary>
    Private Function IBrokerClient_CancelAllOrdersInAccount(
        ByVal sAccountName As String,
        ByRef sError As String) As Boolean Implements IBrokerClient.CancelAllOrdersInAccount

        Dim bSuccess As Boolean = True

        'Attempt to cancel all orders in the account...
        For Each oOrder As IOrder In mcolOpenOrders.OrdersByAccount(sAccountName)
            If oOrder.OrderEvent <= IOrder.enuOrderEvent.AckReceived Then
                bSuccess = bSuccess And CancelOrder(oOrder.OrderNumber, sError)
                If bSuccess = False Then Return False
            End If
        Next

        Return bSuccess
    End Function

    ''' <summary>
    ''' Sends a cancel and then blocks until the order leaves mcolOpenOrders, which happens when
    ''' OnRemove processes it. Success is judged only by that removal, within mnTimeout seconds. Any
    ''' text the broker call writes into sError is kept as the failure reason. An unknown order
    ''' number returns False with a not-found message.
    ''' </summary>
    Private Function CancelOrder(
        ByVal sOrderNumber As String,
        ByRef sError As String) As Boolean Implements IBrokerClient.CancelOrder

        Dim bSuccess As Boolean
        Dim oOrder As IOrder

        If mcolOpenOrders.ContainsOrder(sOrderNumber) Then
            oOrder = mcolOpenOrders.Order(sOrderNumber)

            goProcess.ProcessMajor = TL("Cancelling order: '%1'.", sOrderNumber)
            CLogUtils.LogIt(String.Format("{0}, {1}: MB Trading cancelling order (Order Number: {2}).", oOrder.Symbol, oOrder.Exchange, sOrderNumber))

            ' Cancel can write a reason into sError. A timeout message is put there only when
            ' sError is still empty.
            moMBOrderClient.Cancel(sOrderNumber, sError)

            ' With mnTimeout = 15, the wait polls every 10 ms for up to 15 s. It also returns
            ' False at once if TerminateGlobals clears the collection meanwhile.
            bSuccess = WaitForOrderCancellation(sOrderNumber, TimeSpan.FromSeconds(mnTimeout))
            If bSuccess Then
                CLogUtils.LogIt(String.Format("{0}, {1}: MB Trading order cancelled (Order Number: {2}).", oOrder.Symbol, oOrder.Exchange, sOrderNumber))
            Else
                If sError Is Nothing OrElse sError.Length <= 0 Then
                    sError = TL("Attempting to cancel order#: '%1' has timed out.  Please try again later.", sOrderNumber)
                End If
                CLogUtils.LogIt(String.Format("{0}, {1}: MB Trading order cancellation failed (Order Number: {2}, Reason: {3}).", oOrder.Symbol, oOrder.Exchange, sOrderNumber, sError))
            End If

            ' The status line is cleared after both success and timeout.
            goProcess.ProcessMajor = ""

            Return bSuccess
        Else
            sError = TL("The given order number '%1' does not exist!", sOrderNumber)
            CLogUtils.LogIt(String.Format("MB Trading order cancellation failed (Order Number: {0}, Reason: {1}).", sOrderNumber, sError))
            Return False
        End If
    End Function

    ''' <summary>
    ''' Closes every sub-position under one underlyer in one account. The trade plan is unapplied
    ''' first, then working and partly filled orders are cancelled, then each sub-position gets its
    ''' closing order from CloseSubPosition. A failed unapply aborts with its error. A failed cancel
    ''' is only logged, and the closes go ahead.
    ''' </summary>
    Private Function IBrokerClient_CloseEntirePosition(
        ByVal sAccountName As String,
        ByVal sUnderlyer As String,
        ByVal sCountry As String,
        ByVal sExchange As String,
        ByVal nSymbolType As enuSymbolType,
        ByVal bConfirmValues As Boolean,
        ByRef sError As String) As Boolean Implements IBrokerClient.CloseEntirePosition

        Dim bSuccess As Boolean = True
        Dim oPosition As IPositionManager
        Dim oSubPosition As IPosition
        ' Cancel errors go into their own variable, so sError carries only unapply, account or
        ' close failures back to the caller.
        Dim sCancelError As String

        'If the trade plan manager is setup then unapply the trade plan...
        If moTradePlanManager IsNot Nothing Then
            If moTradePlanManager.UnapplyTradePlan(sUnderlyer, sCountry, sExchange, nSymbolType, sError) = False Then Return False
        End If

        'Cancel all orders first...
        If CancelOrdersByUnderlyer(sAccountName, sUnderlyer, sCountry, sExchange, nSymbolType, sCancelError) = False Then
            CLogUtils.LogIt(String.Format("{0}: Failed to cancel orders for symbol during position closure. Error: {1}", sUnderlyer, sCancelError))
        End If

        ' An unknown account is rejected only here, after the trade plan has been unapplied and
        ' the orders cancelled.
        If mcolAccounts.ContainsAccount(sAccountName) Then
            oPosition = mcolOpenPositions.Position(sAccountName, sUnderlyer, sCountry, sExchange, nSymbolType)
            If oPosition IsNot Nothing Then
                'Close any subposition that is non zero...
                If oPosition.NumPositions > 0 Then
                    For Each oSubPosition In oPosition.Positions
                        'Attempt to close the sub positions...
                        bSuccess = (bSuccess AndAlso CloseSubPosition(oSubPosition, sError))
                        If bSuccess = False Then Exit For
                    Next
                Else
                    mcolOpenPositions.RemovePosition(oPosition)
                End If
            End If
        Else
            sError = TL("The account given does not exist: '%1'", sAccountName)
            Return False
        End If

        'Return TRUE if no errors happend. False if there was errors when attempting to close the positions/sub positions...
        Return bSuccess

    End Function

    ''' <summary>
    ''' Closes one sub-position. The orders on its own symbol are cancelled whatever the result, and
    ''' the underlyer's trade plan is unapplied. Then a flat sub-position is removed locally, or a
    ''' MarketClose order is placed for the closeable quantity. A filtered exception is logged, and
    ''' the function returns its default False.
    ''' </summary>
    Public Function CloseSubPosition(
        ByVal oSubPosition As IPosition,
        ByRef sError As String) As Boolean Implements IBrokerClient.CloseSubPosition

        Dim oPosition As IPositionManager
        Dim oOrderDetails As VTBase80.IBrokerClient.TypePlaceOrderDetails
        Dim sOrderToken As String
        Dim sNativeError As String = String.Empty

        Try
            With oSubPosition
                'Cancel all orders...
                CancelOrders(.AccountName, .Symbol, .Country, .Exchange, .SymbolType, sError)

                'If the trade plan manager is setup then unapply the trade plan...
                If moTradePlanManager IsNot Nothing Then
                    If moTradePlanManager.UnapplyTradePlan(.UnderlyerSymbol, .UnderlyerCountry, .UnderlyerExchange, .UnderlyerSymbolType, sError) = False Then Return False
                End If

                ' The position manager is keyed on the underlyer, while sub-positions inside it
                ' are keyed on their own symbol.
                oPosition = mcolOpenPositions.Position(.AccountName, .UnderlyerSymbol, .UnderlyerCountry, .UnderlyerExchange, .UnderlyerSymbolType)
            End With

            If oPosition IsNot Nothing Then
                ' A closeable quantity of zero means there is nothing to sell or cover. The
                ' sub-position is removed without an order, and so is its manager once it is
                ' empty.
                If oSubPosition.CloseableQuantity = 0 Then
                    oPosition.RemovePosition(oSubPosition)
                    moNotifyManager.NotifyPositionEvent(Name, CNotificationManager.enuPositionEvent.PositionClosed, oSubPosition)
                    If oPosition.NumPositions = 0 Then
                        mcolOpenPositions.RemovePosition(oPosition)
                    End If
                Else
                    With oOrderDetails
                        .sAccountName = oSubPosition.AccountName
                        .sSymbol = oSubPosition.Symbol
                        .nPeriodicity = oSubPosition.Periodicity
                        .nCompression = oSubPosition.Compression
                        ' The sign decides the side: CloseableQuantity 200 gives Sell 200, and
                        ' -150 gives BuyToCover 150, because the quantity is made positive below.
                        If oSubPosition.CloseableQuantity > 0 Then
                            .nOrderAction = IOrder.enuOrderAction.Sell
                        Else
                            .nOrderAction = IOrder.enuOrderAction.BuyToCover
                        End If
                        .nOrderType = IOrder.enuOrderType.MarketClose
                        ' Forex and ForexCrossRate use FillOrKill, Futures uses RightNow, and
                        ' every other type uses Day. These match the MarketClose entries built in
                        ' IBrokerClient_OrderSupport.
                        If oSubPosition.SymbolType = enuSymbolType.Forex Or oSubPosition.SymbolType = enuSymbolType.ForexCrossRate Then
                            .nOrderTIF = IOrder.enuTimeInForce.FillOrKill
                        ElseIf oSubPosition.SymbolType = enuSymbolType.Futures Then
                            .nOrderTIF = IOrder.enuTimeInForce.RightNow
                        Else
                            .nOrderTIF = IOrder.enuTimeInForce.Day
                        End If
                        ' The common default route name is passed here, and PlaceOrder swaps in
                        ' msDefaultRoute before sending.
                        .sOrderRoute = COrderUtils.DefaultRoute
                        .fQuantity = Math.Abs(oSubPosition.CloseableQuantity)
                    End With

                    ' PlaceOrder writes its failure text into the token argument, so that text is
                    ' what the caller receives in sError.
                    If PlaceOrder(oOrderDetails, sOrderToken) = False Then
                        sError = sOrderToken
                        Return False
                    End If
                End If
            End If

            Return True
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Function

    ''' <summary>
    ''' An unknown account leaves the result False with a message. Otherwise every sub-position of
    ''' every position in the account is closed. Exit For leaves only the inner loop, so later
    ''' positions are still visited, and the result stays False once any close has failed.
    ''' </summary>
    Private Function IBrokerClient_CloseAllPositionsInAccount(
        ByVal sAccountName As String,
        ByRef sError As String) As Boolean Implements IBrokerClient.CloseAllPositionsInAccount

        Dim bSuccess As Boolean
        Dim oPositions As List(Of IPositionManager)
        Dim oPosition As IPositionManager

        If mcolAccounts.ContainsAccount(sAccountName) Then
            oPositions = mcolOpenPositions.PositionsByAccount(sAccountName)

            bSuccess = True
            For Each oPosition In oPositions
                For Each oSubPosition As IPosition In oPosition.Positions
                    bSuccess = bSuccess And CloseSubPosition(oSubPosition, sError)
                    If bSuccess = False Then Exit For
                Next
            Next
        Else
            sError = TL("The account does not exist: '%1'", sAccountName)
        End If

        Return bSuccess
    End Function

    ''' <summary>
    ''' Walks every open position across all accounts and closes only sub-positions whose
    ''' AggregateQuantity is above zero. The same inner-loop Exit For rule applies as in
    ''' IBrokerClient_CloseAllPositionsInAccount.
    ''' </summary>
    Private Function IBrokerClient_CloseLongPositions(ByRef sError As String) As Boolean Implements IBrokerClient.CloseLongPositions

        Dim bSuccess As Boolean
        Dim oPosition As IPositionManager

        'Close all long positions...
        bSuccess = True
        For Each oPosition In mcolOpenPositions.Positions
            For Each oSubPosition As IPosition In oPosition.Positions
                If oSubPosition.AggregateQuantity > 0 Then
                    bSuccess = bSuccess And CloseSubPosition(oSubPosition, sError)
                    If bSuccess = False Then Exit For
                End If
            Next
        Next

        Return bSuccess
    End Function

    ''' <summary>
    ''' Mirror of IBrokerClient_CloseLongPositions for sub-positions whose AggregateQuantity is
    ''' below zero.
    ''' </summary>
    Private Function IBrokerClient_CloseShortPositions(ByRef sError As String) As Boolean Implements IBrokerClient.CloseShortPositions

        Dim bSuccess As Boolean
        Dim oPosition As IPositionManager

        'Close all Short positions...
        bSuccess = True
        For Each oPosition In mcolOpenPositions.Positions
            For Each oSubPosition As IPosition In oPosition.Positions
                If oSubPosition.AggregateQuantity < 0 Then
                    bSuccess = bSuccess And CloseSubPosition(oSubPosition, sError)
                    If bSuccess = False Then Exit For
                End If
            Next
        Next

        Return bSuccess
    End Function

    ''' <summary>
    ''' Closes every sub-position of every open position for this broker, with the same loop and
    ''' result rules as the long and short variants.
    ''' </summary>
    Private Function IBrokerClient_CloseAllPositions(ByRef sError As String) As Boolean Implements IBrokerClient.CloseAllPositions

        Dim bSuccess As Boolean
        Dim oPosition As IPositionManager

        'Close all positions for this broker...
        bSuccess = True
        For Each oPosition In mcolOpenPositions.Positions
            For Each oSubPosition As IPosition In oPosition.Positions
                bSuccess = bSuccess And CloseSubPosition(oSubPosition, sError)
                If bSuccess = False Then Exit For
            Next
        Next

        Return bSuccess
    End Function

#End Region

#Region " IBrokerClient Account Maintenance Member Functions "

    Private Function IBrokerclient_AddAccount(
        ByVal sAccountNumber As String,
        ByVal sAccountName As String,
        ByVal dCash As Double,
        ByRef oCommissions As ICommissions,
        ByVal dMargin As Double,
        ByVal bDefaultAccount As Boolean,
        ByRef sError As String) As Boolean Implements IBrokerClient.AddAccount

        ' Accounts come only from the broker logon, so adding one always fails with this message.
        sError = TL("Adding an account is not supported in MB Trading")
        Return False

    End Function

    Private Function IBrokerClient_ResetAccount(
        ByVal sAccountName As String,
        ByRef sError As String) As Boolean Implements IBrokerClient.ResetAccount

        sError = TL("Resetting an account is not supported in MB Trading!")
        Return False

    End Function

    ''' <summary>
    ''' Changes the default on the broker side first, finding the broker account by account number,
    ''' and only then in mcolAccounts. Any failed lookup or refusal falls through to the function's
    ''' default False.
    ''' </summary>
    Private Function IBrokerClient_SetDefaultAccount(ByVal sAccountName As String) As Boolean Implements IBrokerClient.SetDefaultAccount

        Dim oAccount As IAccount
        Dim oMBAccount As TordeRex.MiroliaAccount

        If mcolAccounts.ContainsAccount(sAccountName) Then
            oAccount = mcolAccounts.Account(sAccountName)
            ' FindBySemiDelimited is given the local account's AccountNumber, not its name.
            oMBAccount = CType(moMBOrderClient.Accounts, TordeRex.IMiroliaAccounts).FindBySemiDelimited(oAccount.AccountNumber)

            If oMBAccount IsNot Nothing Then
                CType(moMBOrderClient.Accounts, TordeRex.IMiroliaAccounts).DefaultAccount = oMBAccount
                If mcolAccounts.SetDefaultAccount(sAccountName) Then
                    Return True
                End If
            End If
        End If

    End Function

    Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements IBrokerClient.DeleteAccount

        Dim sNativeError As String = String.Empty

        Try
            ' Always sets the message and returns False; the Try only logs filtered exceptions.
            sError = TL("Account deletion is not supported in MB Trading.")
            Return False
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try

    End Function

    Function DeleteAllAccounts(ByRef sError As String) As Boolean Implements IBrokerClient.DeleteAllAccounts

        Dim sNativeError As String = String.Empty

        Try
            ' Same as DeleteAccount: always refused with a message.
            sError = TL("Account deletion is not supported in MB Trading.")
            Return False
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try

    End Function

#End Region

#Region " IBrokerClient Order Member Functions "

    ''' <summary>
    ''' Validates and submits one order. The checks run in this order: required fields, symbol
    ''' lookup, supported symbol type, known account and route, forex symbol form, account
    ''' permission, prices, and route capabilities. The first failure returns False, with the reason
    ''' in sOrderToken for every check except the first three and the account and route check. On
    ''' success, Submit's result is returned and sOrderToken is passed as its last argument.
    ''' </summary>
    Private Function PlaceOrder(
        ByVal tOrderDetails As IBrokerClient.TypePlaceOrderDetails,
        ByRef sOrderToken As String) As Boolean Implements IBrokerClient.PlaceOrder

        ' A missing or empty symbol, or a missing route or account name, returns False before any
        ' lookup.
        If tOrderDetails.sSymbol Is Nothing OrElse tOrderDetails.sSymbol.Length = 0 Then Return False
        If tOrderDetails.sOrderRoute Is Nothing Then Return False
        If tOrderDetails.sAccountName Is Nothing Then Return False

        Dim dblLimitPrice As Double
        Dim dblTrailOffset As Double
        Dim dblLastPrice As Double
        Dim dTimeTrigger As Date
        Dim nOrderAction As Integer
        Dim nOrderType As Integer
        Dim nOrderTIF As Integer
        Dim nVolType As Integer
        Dim oMBTradingAcct As TordeRex.MiroliaAccount
        Dim oRoute As IRoute
        Dim oSymbol As INSSymbol

        'Get the symbol object...
        moOTUtility.GetSymbolInfo(tOrderDetails.sSymbol, Country, oSymbol)

        Dim sSymbol As String

        ' oSymbol stays Nothing when moOTUtility does not know the symbol. That case skips the
        ' whole block and ends at the message after it.
        If oSymbol IsNot Nothing Then
            CLogUtils.LogIt(String.Format("{0}, {1}: MB Trading Place Order (Order Type: {2}).", oSymbol.Symbol, oSymbol.Exchange, COrderUtils.OrderTypeToString(tOrderDetails.nOrderType)))

            'Make sure the symbol type is supported
            If oSymbol.SymbolType <> enuSymbolType.Stock And
               oSymbol.SymbolType <> enuSymbolType.EquityOption And
               oSymbol.SymbolType <> enuSymbolType.Futures And
               oSymbol.SymbolType <> enuSymbolType.FuturesOption And
               oSymbol.SymbolType <> enuSymbolType.Forex And
               oSymbol.SymbolType <> enuSymbolType.ForexCrossRate Then
                sOrderToken = TL("The symbol type for symbol '%1' is not supported by MB Trading.", oSymbol.Symbol)
                Return False
            End If

            'We need to look up the symbol (dependent upon security type)...
            If mcolAccounts.ContainsAccount(tOrderDetails.sAccountName) = False Or mcolRoutes.ContainsRoute(tOrderDetails.sOrderRoute) = False Then
                Return False
            End If

            ' The broker account is found through the local account's AccountNumber. VendorSymbol
            ' then converts the internal symbol to the broker's form using the futures and index
            ' translation IDs.
            oMBTradingAcct = CType(moMBOrderClient.Accounts, TordeRex.IMiroliaAccounts).FindBySemiDelimited(mcolAccounts.Account(tOrderDetails.sAccountName).AccountNumber)
            sSymbol = moVendorUtils.VendorSymbol(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType, CMBUtils.FuturesTranslationID, CMBUtils.IndexTranslationID)

            'If we are trying to trade forex and the symbol is not in the form XXX/XXX then we need to terminate the
            'order process...
            If (oSymbol.SymbolType = enuSymbolType.Forex Or oSymbol.SymbolType = enuSymbolType.ForexCrossRate) AndAlso InStr(sSymbol, "/", CompareMethod.Text) = 0 Then
                ' A forex symbol counts as translated only when the vendor form contains a slash.
                ' Any other result is refused here rather than submitted.
                sOrderToken = TL("The given Forex symbol '%1' is not supported by MB Trading.", sSymbol)
                Return False
            End If
            ' Each asset class needs the matching permission flag on the chosen broker account:
            ' Stock and EquityOption check PermedForEquities, the futures pair checks
            ' PermedForFutures, and the forex pair checks PermedForForex.
            If (oSymbol.SymbolType = enuSymbolType.Stock Or oSymbol.SymbolType = enuSymbolType.EquityOption) And Not oMBTradingAcct.PermedForEquities Then
                sOrderToken = TL("You cannot trade equities with this account ('%1') please use a different account.", oMBTradingAcct.Account)
                Return False
            End If
            If (oSymbol.SymbolType = enuSymbolType.Futures Or oSymbol.SymbolType = enuSymbolType.FuturesOption) And Not oMBTradingAcct.PermedForFutures Then
                sOrderToken = TL("You cannot trade futures with this account ('%1') please use a different account.", oMBTradingAcct.Account)
                Return False
            End If
            If (oSymbol.SymbolType = enuSymbolType.Forex Or oSymbol.SymbolType = enuSymbolType.ForexCrossRate) And Not oMBTradingAcct.PermedForForex Then
                sOrderToken = TL("You cannot trade the forex with this account ('%1') please use a different account.", oMBTradingAcct.Account)
                Return False
            End If

            'Initialize the order prices...
            If InitOrderPrices(tOrderDetails.nOrderAction, tOrderDetails.nOrderType, sSymbol, oSymbol.SymbolType, tOrderDetails.dLimitPrice, tOrderDetails.dTrailOffset, tOrderDetails.dLastPrice, dblLimitPrice, tOrderDetails.dStopPrice, dblTrailOffset, dblLastPrice) = False Then
                ' InitOrderPrices returns False only for a limit type without a positive limit
                ' price, so this message covers that case.
                sOrderToken = TL("Invalid order price(s) given or obtained for order.")
                Return False
            End If

            'Make sure the route and time in force are supported ----- NOTE: Here we only check DEFAULT routes for which we use the MBTX...
            oRoute = mcolRoutes.Route(tOrderDetails.sOrderRoute)

            ' The route is looked up under the name the caller used; for a default route that is
            ' COrderUtils.DefaultRoute. The real name from msDefaultRoute is what gets sent, while
            ' oRoute keeps the common entry for the capability checks below.
            If oRoute.DefaultRoute Then tOrderDetails.sOrderRoute = msDefaultRoute

            'Hack to convert day tif to rightnow to send to a default route...
            If StrComp(tOrderDetails.sOrderRoute, DEFAULT_MB_ROUTE_AB, CompareMethod.Text) = 0 And tOrderDetails.nOrderTIF = IOrder.enuTimeInForce.Day Then
                ' A Day order to a default route whose real name is DEFAULT_MB_ROUTE_AB is sent as
                ' RightNow, and the change happens before the TIF check, so the route must allow
                ' RightNow. With DEFAULT_MB_ROUTE_C as the real name, no change is made.
                tOrderDetails.nOrderTIF = IOrder.enuTimeInForce.RightNow
            End If

            ' Capability checks use the route entry that LoadRoutes filled through
            ' CMBUtils.SetRouteDetails.
            If oRoute.IsAllowableOrderType(tOrderDetails.nOrderType) = False Then
                sOrderToken = TL("Route does not support given order type!")
                Return False
            End If
            ' The TIF checked here is the one after the Day-to-RightNow conversion above.
            If oRoute.IsAllowableTIF(tOrderDetails.nOrderTIF) = False Then
                sOrderToken = TL("Route does not support given order TIF!")
                Return False
            End If

            'Set the order action type...
            nOrderAction = CMBUtils.GetMBOrderAction(tOrderDetails.nOrderAction)

            'Set the order TIF type...
            nOrderTIF = CMBUtils.GetMBTimeInForce(tOrderDetails.nOrderTIF)

            'Set the order order type...
            nOrderType = CMBUtils.GetMBOrderType(tOrderDetails.nOrderType)

            'Set the order volume type...
            nVolType = CMBUtils.GetMBVolumeType()

            'Set the time trigger if in the future...
            If tOrderDetails.bTimeTrigger Then
                'Trigger time transformed needs to be UTC...
                tOrderDetails.dTriggerTime = DateAndTime.Now.Date.AddHours(tOrderDetails.dTriggerTime.Hour).AddMinutes(tOrderDetails.dTriggerTime.Minute)
                ' The line above keeps only the hour and minute of the requested time and places
                ' them on today's date in system time; this line converts that to UTC. A 14:30
                ' trigger therefore becomes today at 14:30 local, expressed in UTC. A time already
                ' past today is not moved to the next day.
                tOrderDetails.dTriggerTime = goTradePeriodMgr.TimeZoneMgr.ConvertDateToUTC(tOrderDetails.dTriggerTime, enuNSTimeZone.enuTZSystem, True)
            Else
                ' Without a time trigger, the trigger time goes out as the default Date. The
                ' quantity below is sent as CInt(fQuantity), which rounds half to even, so 100.5
                ' becomes 100.
                tOrderDetails.dTriggerTime = Nothing
            End If

            'Submit the order...
            Return moMBOrderClient.Submit(nOrderAction,
                                          CInt(tOrderDetails.fQuantity),
                                          sSymbol,
                                          dblLimitPrice,
                                          tOrderDetails.dStopPrice,
                                          nOrderTIF,
                                          10020,
                                          nOrderType,
                                          nVolType,
                                          0,
                                          oMBTradingAcct,
                                          tOrderDetails.sOrderRoute,
                                          "",
                                          dblTrailOffset,
                                          dblLastPrice,
                                          tOrderDetails.dTriggerTime,
                                          dTimeTrigger,
                                          0,
                                          0,
                                          0.0#,
                                          "",
                                          0,
                                          0.0#,
                                          0,
                                          "",
                                          True,
                                          sOrderToken)
        End If

        ' Reached only when the symbol lookup returned Nothing, because every path inside the
        ' block returns.
        sOrderToken = TL("The symbol information for '%1' could not be loaded.", tOrderDetails.sSymbol)
        Return False

    End Function

    ''' <summary>
    ''' Replaces a tracked open order with new prices, order type and TIF. The quantity sent is the
    ''' open order's current Quantity, and prices are worked out for tOrderDetails.sSymbol. An
    ''' unknown order number returns False with a message. An unknown symbol falls through to the
    ''' default False, with sError unchanged.
    ''' </summary>
    Private Function IBrokerClient_ReplaceOrder(
        ByVal sOrderNumber As String,
        ByVal tOrderDetails As IBrokerClient.TypePlaceOrderDetails,
        ByRef sError As String) As Boolean Implements IBrokerClient.ReplaceOrder

        Dim dblLimitPrice As Double
        Dim dblTrailOffset As Double
        Dim dblLastPrice As Double
        Dim oSymbol As INSSymbol
        Dim oOrder As IOrder
        Dim nOrderTif As Integer
        Dim bSuccess As Boolean
        Dim nMBOrderType As Integer
        Dim dblStopValue As Double
        Dim sMBSymbol As String

        'Get the order...
        If mcolOpenOrders.ContainsOrder(sOrderNumber) Then
            oOrder = mcolOpenOrders.Order(sOrderNumber)
        Else
            sError = TL("Order number '%1' cannot be found!", sOrderNumber)
            Return False
        End If

        'Get the symbol...
        moOTUtility.GetSymbolInfo(tOrderDetails.sSymbol, Country, oSymbol)

        If oSymbol IsNot Nothing Then
            sMBSymbol = moVendorUtils.VendorSymbol(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType, CMBUtils.FuturesTranslationID, CMBUtils.IndexTranslationID)

            'Initialize the order prices...
            If InitOrderPrices(tOrderDetails.nOrderAction, tOrderDetails.nOrderType, sMBSymbol, oSymbol.SymbolType, tOrderDetails.dLimitPrice, tOrderDetails.dTrailOffset, tOrderDetails.dLastPrice, dblLimitPrice, tOrderDetails.dStopPrice, dblTrailOffset, dblLastPrice) = False Then
                sError = TL("Invalid order price(s) given or obtained for order.")
                Return False
            End If

            'Set the order TIF type...
            nOrderTif = CMBUtils.GetMBTimeInForce(tOrderDetails.nOrderTIF)

            'Set order type
            nMBOrderType = CMBUtils.GetMBOrderType(tOrderDetails.nOrderType)

            ' For trailing types the stop argument carries the trail offset, which is also sent in
            ' its own argument. Other types send the caller's stop price.
            If COrderUtils.IsTrailingOrder(tOrderDetails.nOrderType) Then
                dblStopValue = dblTrailOffset
            Else
                dblStopValue = tOrderDetails.dStopPrice
            End If

            'Replace the order...
            CLogUtils.LogIt(String.Format("{0}, {1}: MB Trading replacing order (Order Type: {2}).", oOrder.Symbol, oOrder.Exchange, COrderUtils.OrderTypeToString(tOrderDetails.nOrderType)))
            goProcess.ProcessMajor = TL("Replacing '%1' order for '%2'.", COrderUtils.OrderTypeToString(tOrderDetails.nOrderType), tOrderDetails.sSymbol)

            ' The fixed arguments around the prices are passed as they stand. Replace's Boolean
            ' result is returned, and any broker error text arrives in sError.
            bSuccess = moMBOrderClient.Replace(sOrderNumber, CInt(oOrder.Quantity), 0, nMBOrderType, nOrderTif, dblLimitPrice, dblStopValue, dblTrailOffset, dblLastPrice, -1, 0, True, sError)

            goProcess.ProcessMajor = TL("")

            Return bSuccess

        End If

    End Function

#End Region

#Region " IBrokerClient Event Member Functions "

    ''' <summary>
    ''' Each Advise and Unadvise pair forwards to moNotifyManager under the Broker name. The handle
    ''' filled by an Advise call is the one its Unadvise expects.
    ''' </summary>
    Private Sub IBrokerClient_AdviseBrokerEvents(
        ByVal oNotify As IBrokerEventsNotify,
        ByRef sHandle As String) Implements IBrokerClient.AdviseBrokerEvents

        moNotifyManager.AdviseBrokerEvents(Broker, oNotify, sHandle)

    End Sub

    Private Sub IBrokerClient_UnadviseBrokerEvents(ByVal sHandle As String) Implements IBrokerClient.UnadviseBrokerEvents

        moNotifyManager.UnadviseBrokerEvents(Broker, sHandle)

    End Sub

    Private Sub IBrokerClient_AdviseAccountEvents(
        ByVal oNotify As IAccountEventsNotify,
        ByRef sHandle As String) Implements IBrokerClient.AdviseAccountEvents

        moNotifyManager.AdviseAccountEvents(Broker, oNotify, sHandle)

    End Sub

    Private Sub IBrokerClient_UnadviseAccountEvents(ByVal sHandle As String) Implements IBrokerClient.UnadviseAccountEvents

        moNotifyManager.UnadviseAccountEvents(Broker, sHandle)

    End Sub

    Private Sub IBrokerClient_AdviseOrderEvents(
        ByVal oNotify As IOrderEventsNotify,
        ByRef sHandle As String) Implements IBrokerClient.AdviseOrderEvents

        moNotifyManager.AdviseOrderEvents(Broker, oNotify, sHandle)

    End Sub

    Private Sub IBrokerClient_UnadviseOrderEvents(ByVal sHandle As String) Implements IBrokerClient.UnadviseOrderEvents

        moNotifyManager.UnadviseOrderEvents(Broker, sHandle)

    End Sub

    Private Sub IBrokerClient_AdviseOrderNotificationEvents(
        ByVal oNotify As IOrderNotificationEventsNotify,
        ByRef sHandle As String) Implements IBrokerClient.AdviseOrderNotificationEvents

        moNotifyManager.AdviseOrderNotificationEvents(Broker, oNotify, sHandle)

    End Sub


    Private Sub IBrokerClient_UnadviseOrderNotificationEvents(ByVal sHandle As String) Implements IBrokerClient.UnadviseOrderNotificationEvents

        moNotifyManager.UnadviseOrderNotificationEvents(Broker, sHandle)

    End Sub

    Private Sub IBrokerClient_AdvisePositionEvents(
        ByVal oNotify As IPositionEventsNotify,
        ByRef sHandle As String) Implements IBrokerClient.AdvisePositionEvents

        moNotifyManager.AdvisePositionEvents(Broker, oNotify, sHandle)

    End Sub

    Private Sub IBrokerClient_UnadvisePositionEvents(ByVal sHandle As String) Implements IBrokerClient.UnadvisePositionEvents

        moNotifyManager.UnadvisePositionEvents(Broker, sHandle)

    End Sub

#End Region

#Region " IBrokerClient Miscellaneous Member Functions "

    Private Sub IBrokerClient_ImportPortfolio(ByVal sDBPath As String) Implements IBrokerClient.ImportPortfolio
        'Not supported in MB Trading...
        Exit Sub
    End Sub

    Private Function IBrokerClient_SupportedMode(ByVal nMode As enuMode) As Boolean Implements IBrokerClient.SupportedMode
        ' Live, Simulator and DailySimulator are accepted; any other mode is refused.
        Return nMode = enuMode.Live Or nMode = enuMode.Simulator Or nMode = enuMode.DailySimulator
    End Function

    Private Sub IBrokerClient_AddOpenNotification(ByVal oNotification As IOrderNotification) Implements IBrokerClient.AddOpenNotification
        'Not Supported...
        Exit Sub
    End Sub

    Private Sub IBrokerClient_ClearOpenNotifications(
        ByVal sAccountName As String,
        ByVal sSymbol As String,
        ByVal sCountry As String,
        ByVal sExchange As String,
        ByVal nSymbolType As enuSymbolType) Implements IBrokerClient.ClearOpenNotifications
        'Not Supported...
        Exit Sub
    End Sub

    Private Function IBrokerClient_ValidateTradePlan(
        ByVal oTradePlan As ITradePlan,
        ByRef sError As String) As Boolean Implements IBrokerClient.ValidateTradePlan
        ' Every trade plan is accepted; no broker-specific checks are made.
        Return True
    End Function

#End Region

#Region " IBrokerClient Symbol/Forex Info Member Functions "

    Private Sub IBrokerClient_ProcessSymbolPortfolio(
        ByVal sSymbol As String,
        ByVal sCountry As String,
        ByVal sExchange As String,
        ByVal nSymbolType As enuSymbolType,
        ByVal nPeriodicity As enuPeriodicity,
        ByVal nCompression As Short) Implements IBrokerClient.ProcessSymbolPortfolio

        'Not Supported...
        Exit Sub

    End Sub

    Public Sub ProcessEntirePortfolio(
        ByVal nPeriodicity As enuPeriodicity,
        ByVal nCompression As Short) Implements IBrokerClient.ProcessEntirePortfolio

        Dim sNativeError As String = String.Empty

        Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True unless an active position for the symbol exists and the current time is outside
    ''' its trading session. The first position matching symbol, country, exchange and type,
    ''' compared case-insensitively, decides. When none matches, or the match has no active
    ''' sub-positions, the session check is skipped.
    ''' </summary>
    Private Function IBrokerClient_SafeToClosePosition(
        ByVal sSymbol As String,
        ByVal sCountry As String,
        ByVal sExchange As String,
        ByVal nSymbolType As enuSymbolType,
        ByVal nPeriodicity As enuPeriodicity,
        ByVal nCompression As Short,
        ByRef sError As String) As Boolean Implements IBrokerClient.SafeToClosePosition

        Dim bSafeToClose As Boolean
        Dim oPosition As IPositionManager
        Dim oTradePeriod As INSTradePeriodPC

        'Find the position in question...
        For Each oPosition In mcolOpenPositions.Positions

            With oPosition
                If StrComp(.Symbol, sSymbol, CompareMethod.Text) = 0 And
                   StrComp(.Country, sCountry, CompareMethod.Text) = 0 And
                   StrComp(.Exchange, sExchange, CompareMethod.Text) = 0 And
                   .SymbolType = nSymbolType Then
                    ' NumActive above zero marks the position as having something to close. The
                    ' search stops at the first match even if that match is inactive.
                    bSafeToClose = (.NumActive() > 0)
                    Exit For
                End If
            End With

        Next

        If bSafeToClose Then
            'Check if we are inside the trading session...
            oTradePeriod = goTradePeriodMgr.GetReference(sSymbol, sCountry, sExchange, enuPeriodicity.Tick, 1, Nothing, Nothing)

            ' The session comes from a tick trade period with compression 1. Outside that session
            ' the close is refused with this message.
            If oTradePeriod.InSession(DateAndTime.Now) = False Then
                sError = TL("You cannot close a position outside of regular trading hours." & vbCrLf & "MB Trading does not have Market GTC support.")
                Return False
            End If
        End If

        Return True
    End Function

    Private Function IBrokerClient_GetBrokerSymbol(
        ByVal sSymbol As String,
        ByVal sCountry As String,
        ByVal sExchange As String,
        ByVal nSymbolType As enuSymbolType) As String Implements IBrokerClient.GetBrokerSymbol

        ' Uses the same translation as PlaceOrder, so callers see the exact symbol that would be
        ' sent to the broker.
        Return moVendorUtils.VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType, CMBUtils.FuturesTranslationID, CMBUtils.IndexTranslationID)

    End Function

#End Region

#Region " IBrokerClient Informational Properties "

    Private ReadOnly Property Name() As String Implements IBrokerClient.Name
        Get
            ' The account name given to Connect. NotifyBrokerEvent receives it as the client name
            ' alongside Broker.
            Return msAccountName
        End Get
    End Property

    Private ReadOnly Property Broker() As String Implements IBrokerClient.Broker
        Get
            Return "MB Trading"
        End Get
    End Property

    Private ReadOnly Property PaperBased() As Boolean Implements IBrokerClient.PaperBased
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property AllowNaked() As Boolean Implements IBrokerClient.AllowNaked
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property Connected() As Boolean Implements IBrokerClient.Connected
        Get
            Return mbConnected
        End Get
    End Property

#End Region

#Region " IBrokerClient Account Member Properties "

    Private ReadOnly Property DefaultAccount() As IAccount Implements IBrokerClient.DefaultAccount
        Get
            If mcolAccounts IsNot Nothing Then Return mcolAccounts.DefaultAccount
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property AccountCollection() As IAccountCollection Implements IBrokerClient.AccountCollection
        Get
            Return mcolAccounts
        End Get
    End Property

    Private ReadOnly Property OpenConfirmationCollection() As IOrderCollection Implements IBrokerClient.OpenConfirmationCollection
        Get
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property OpenOrderCollection() As IOrderCollection Implements IBrokerClient.OpenOrderCollection
        Get
            Return mcolOpenOrders
        End Get
    End Property

    Private ReadOnly Property HistConfirmationCollection() As IOrderCollection Implements IBrokerClient.HistConfirmationCollection
        Get
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property HistOrderCollection() As IOrderCollection Implements IBrokerClient.HistOrderCollection
        Get
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property OpenPositionCollection() As IPositionCollection Implements IBrokerClient.OpenPositionCollection
        Get
            Return mcolOpenPositions
        End Get
    End Property

    Private ReadOnly Property HistPositionCollection() As IPositionHistCollection Implements IBrokerClient.HistPositionCollection
        Get
            Return mcolHistPositions
        End Get
    End Property

    Private ReadOnly Property TradePlanManager() As ITradePlanManager Implements IBrokerClient.TradePlanManager
        Get
            Return moTradePlanManager
        End Get
    End Property

    Private ReadOnly Property Country() As String Implements IBrokerClient.Country
        Get
            ' Fixed at US, and passed to every GetSymbolInfo and NirvSymbol call in this class.
            Return "US"
        End Get
    End Property

#End Region

#Region " IBrokerClient Connection Member Properties "

    Private ReadOnly Property UserID() As String Implements IBrokerClient.UserID
        Get
            Return msUserID
        End Get
    End Property

    Private ReadOnly Property Password() As String Implements IBrokerClient.Password
        Get
            Return msPassword
        End Get
    End Property

    Private ReadOnly Property Timeout() As Integer Implements IBrokerClient.Timeout
        Get
            Return mnTimeout
        End Get
    End Property

    Private ReadOnly Property Host() As String Implements IBrokerClient.Host
        Get
            Return ""
        End Get
    End Property

    Private ReadOnly Property Port() As Integer Implements IBrokerClient.Port
        Get
            Return 0 'Not supported...
        End Get
    End Property

    Private ReadOnly Property ClientID() As Integer Implements IBrokerClient.ClientID
        Get
            Return 0 'Not supported...
        End Get
    End Property

    Private ReadOnly Property UsesSeperateHost() As Boolean Implements IBrokerClient.UsesSeperateHost
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property UsesForexTranslation() As Boolean Implements IBrokerClient.UsesForexTranslation
        Get
            Return True
        End Get
    End Property

#End Region

#Region " IBrokerClient Leverage Member Properties "

    Private ReadOnly Property MaxLeverage() As Single Implements IBrokerClient.MaxLeverage
        Get
            Return mfMaxLeverage
        End Get
    End Property

#End Region

#Region " IBrokerClient Forex Member Properties "

    Private ReadOnly Property ForexSpotCode() As String Implements IBrokerClient.ForexSpotCode
        Get
            Return msForexSpotCode
        End Get
    End Property

    Private ReadOnly Property ForexContributor() As String Implements IBrokerClient.ForexContributor
        Get
            Return msForexContributor
        End Get
    End Property

#End Region

#Region " MB Trading Event Handlers "

#Region " MIROLIA COM Manager Events "

    ''' <summary>
    ''' The COM handlers in this region do no work themselves. Each one queues its arguments with
    ''' BeginInvoke onto moThreadSynch and returns, so the matching On* method runs later on that
    ''' control's thread. Exceptions that FilterNativeException does not accept propagate to whoever
    ''' raised the event.
    ''' </summary>
    Private Sub moMBCommManager_OnHealthUpdate(ByVal nIndex As TelleRo.enumServerIndex, ByVal nState As MBTQUOTELib.enumConnectionState) Handles moMBCommManager.OnHealthUpdate
        Dim sNativeError As String = String.Empty

        Try
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnHealthUpdate, New Object() {nIndex, nState})
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

    ''' <summary>
    ''' A critical shutdown is queued even while disconnecting. OnCriticalShutdown then calls
    ''' Disconnect, whose own guard makes a nested call do nothing.
    ''' </summary>
    Private Sub moMBCommManager_OnCriticalShutdown() Handles moMBCommManager.OnCriticalShutdown
        Dim sNativeError As String = String.Empty

        Try
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnCriticalShutdown)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

#End Region

#Region " MIROLIA Quotes Client Events "

    ''' <summary>
    ''' Connect and logon events are dropped while disconnecting, so a closing session cannot mark
    ''' itself logged in again.
    ''' </summary>
    Private Sub moMBQuotesClient_OnConnect(ByVal lErrorCode As Integer) Handles moMBQuotesClient.OnConnect
        Dim sNativeError As String = String.Empty

        Try
            If mbDisconnecting Then Return
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnQuoteServerConnect, New Object() {lErrorCode})
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the connect and logon handlers, the close handlers do not check mbDisconnecting, so
    ''' closes raised during teardown are still delivered to OnQuotesServerClose.
    ''' </summary>
    Private Sub moMBQuotesClient_OnClose(ByVal lErrorCode As Integer) Handles moMBQuotesClient.OnClose
        Dim sNativeError As String = String.Empty

        Try
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnQuoteServerClose, New Object() {lErrorCode})
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

    Private Sub moMBQuotesClient_OnLogonSucceed() Handles moMBQuotesClient.OnLogonSucceed
        Dim sNativeError As String = String.Empty

        Try
            If mbDisconnecting Then Return
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnQuoteServerLogonSucceed)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

#End Region

#Region " MIROLIA Order Client Events "

    Private Sub moMBOrderClient_OnConnect(ByVal lErrorCode As Integer) Handles moMBOrderClient.OnConnect
        Dim sNativeError As String = String.Empty

        Try
            If mbDisconnecting Then Return
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnOrderServerConnect, New Object() {lErrorCode})
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

    ''' <summary>
    ''' Also queued during teardown. OnOrderServerClose ignores it when mbOrdersLoggedIn is already
    ''' False.
    ''' </summary>
    Private Sub moMBOrderClient_OnClose(ByVal lErrorCode As Integer) Handles moMBOrderClient.OnClose
        Dim sNativeError As String = String.Empty

        Try
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnOrderServerClose, New Object() {lErrorCode})
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

    Private Sub moMBOrderClient_OnLogonSucceed() Handles moMBOrderClient.OnLogonSucceed
        Dim sNativeError As String = String.Empty

        Try
            If mbDisconnecting Then Return
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnOrderServerLogonSucceed)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

    ''' <summary>
    ''' Account, balance and default-account events pass the broker's account object unchanged to
    ''' their handlers.
    ''' </summary>
    Private Sub moMBOrderClient_OnAccountLoaded(ByVal oMBAccount As TordeRex.MiroliaAccount) Handles moMBOrderClient.OnAccountLoaded
        Dim sNativeError As String = String.Empty

        Try
            If mbDisconnecting Then Return
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnAccountLoaded, New Object() {oMBAccount})
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

    Private Sub moMBOrderClient_OnBalanceUpdate(ByVal oMBAccount As TordeRex.MiroliaAccount) Handles moMBOrderClient.OnBalanceUpdate
        Dim sNativeError As String = String.Empty

        Try
            If mbDisconnecting Then Return
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnBalanceUpdate, New Object() {oMBAccount})
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

    Private Sub moMBOrderClient_OnDefaultAccountChanged(ByVal oMBAccount As TordeRex.MiroliaAccount) Handles moMBOrderClient.OnDefaultAccountChanged
        Dim sNativeError As String = String.Empty

        Try
            If mbDisconnecting Then Return
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnDefaultAccountChanged, New Object() {oMBAccount})
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

    ''' <summary>
    ''' The order events (submit, acknowledge, execute, replace, remove and history) are all
    ''' marshaled the same way, so their handlers run one at a time and in the order they were
    ''' queued.
    ''' </summary>
    Private Sub moMBOrderClient_OnSubmit(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder) Handles moMBOrderClient.OnSubmit
        Dim sNativeError As String = String.Empty

        Try
            If mbDisconnecting Then Return
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnSubmit, New Object() {oMBOpenOrder})
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

    Private Sub moMBOrderClient_OnAcknowledge(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder) Handles moMBOrderClient.OnAcknowledge
        Dim sNativeError As String = String.Empty

        Try
            If mbDisconnecting Then Return
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnAcknowledge, New Object() {oMBOpenOrder})
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

    Private Sub moMBOrderClient_OnExecute(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder) Handles moMBOrderClient.OnExecute
        Dim sNativeError As String = String.Empty

        Try
            If mbDisconnecting Then Return
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnExecute, New Object() {oMBOpenOrder})
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

    Private Sub moMBOrderClient_OnReplacePlaced(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder) Handles moMBOrderClient.OnReplacePlaced
        Dim sNativeError As String = String.Empty

        Try
            If mbDisconnecting Then Return
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnReplacePlaced, New Object() {oMBOpenOrder})
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

    Private Sub moMBOrderClient_OnReplaceRejected(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder) Handles moMBOrderClient.OnReplaceRejected
        Dim sNativeError As String = String.Empty

        Try
            If mbDisconnecting Then Return
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnReplaceRejected, New Object() {oMBOpenOrder})
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

    Private Sub moMBOrderClient_OnRemove(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder) Handles moMBOrderClient.OnRemove
        Dim sNativeError As String = String.Empty

        Try
            If mbDisconnecting Then Return
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnRemove, New Object() {oMBOpenOrder})
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

    ''' <summary>
    ''' History entries are what drive fills and rejections in OnHistoryAdded.
    ''' </summary>
    Private Sub moMBOrderClient_OnHistoryAdded(ByVal oMBHistOrder As TordeRex.MiroliaOrderHistory) Handles moMBOrderClient.OnHistoryAdded
        Dim sNativeError As String = String.Empty

        Try
            If mbDisconnecting Then Return
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnHistoryAdded, New Object() {oMBHistOrder})
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

    Private Sub moMBOrderClient_OnPositionAdded(ByVal oMBPosition As TordeRex.MiroliaPosition) Handles moMBOrderClient.OnPositionAdded
        Dim sNativeError As String = String.Empty

        Try
            If mbDisconnecting Then Return
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnPositionAdded, New Object() {oMBPosition})
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

    Private Sub moMBOrderClient_OnPositionUpdated(ByVal oMBPosition As TordeRex.MiroliaPosition) Handles moMBOrderClient.OnPositionUpdated
        Dim sNativeError As String = String.Empty

        Try
            If mbDisconnecting Then Return
            If moThreadSynch Is Nothing Then Return
            moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelOnPositionUpdated, New Object() {oMBPosition})
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

#End Region

#Region " VTBrokerageToolkit Event Handlers "

    ''' <summary>
    ''' Records the state for each server index in mcolServerStatus. Assigning through the
    ''' SortedList indexer adds a new key or overwrites the old state, so one entry per server is
    ''' kept.
    ''' </summary>
    Private Sub OnHealthUpdate(ByVal nIndex As TelleRo.enumServerIndex, ByVal nState As MBTQUOTELib.enumConnectionState)
        'Log it for info purposes...
        Dim sNativeError As String = String.Empty

        Try
            mcolServerStatus(nIndex) = nState

            CLogUtils.LogIt("MB Trading Health Update Event (Server Index: " & nIndex.ToString & ", State: " & nState.ToString & ")")
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Disconnect clears all state and disposes the monitor timer, so no automatic reconnect
    ''' follows a critical shutdown.
    ''' </summary>
    Private Sub OnCriticalShutdown()
        Dim sNativeError As String = String.Empty
        Try
            CLogUtils.LogIt("MB Trading critical shutdown has occurred!")

            'Force a disconnect...
            Disconnect()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    Private Sub OnQuotesServerConnect(ByVal lErrorCode As Integer)
        Dim sNativeError As String = String.Empty
        Try
            ' An error code of 0 is treated as success. Any other code sends no notification.
            If lErrorCode = 0 Then
                moNotifyManager.NotifyBrokerEvent(Broker, Name, CNotificationManager.enuBrokerEvent.QuoteServerConnected, True)
            End If

            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Handles loss of the quote server without clearing the collections: accounts, orders and
    ''' positions survive. Only the trade plan manager is disposed, and the connection is relayed as
    ''' down unless a Disconnect is running. MonitorConnection then sees mbConnected False, and once
    ''' both logon flags are True again, MonitorReconnect builds a new trade plan manager.
    ''' </summary>
    Private Sub OnQuotesServerClose(ByVal lErrorCode As Integer)
        Dim sNativeError As String = String.Empty
        Try
            'Set the flags...
            mbConnected = False
            mbQuotesLoggedIn = False

            'TERMINATE THE GLOBALS RELATED TO OUR BROKER CONNECTION...
            If moTradePlanManager IsNot Nothing Then
                moTradePlanManager.Dispose()
                moTradePlanManager = Nothing
            End If

            ' And evaluates both operands. The relay is skipped during Disconnect because
            ' TerminateGlobals relays the same state there.
            If moOTUtility IsNot Nothing And mbDisconnecting = False Then moOTUtility.RelayBrokerConnection(False)

            If moNotifyManager IsNot Nothing Then
                moNotifyManager.NotifyBrokerEvent(Broker, Name, CNotificationManager.enuBrokerEvent.QuoteServerDisconnected, True)
            End If

            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    Private Sub OnQuotesServerLogonSucceed()
        Dim sNativeError As String = String.Empty
        Try
            ' Only the flag is set here. InitGlobals runs from Connect or MonitorReconnect once
            ' the order side is ready as well.
            mbQuotesLoggedIn = True
            moNotifyManager.NotifyBrokerEvent(Broker, Name, CNotificationManager.enuBrokerEvent.QuoteServerLogonSucceed, True)
            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    Private Sub OnOrderServerConnect(ByVal lErrorCode As Integer)
        Dim sNativeError As String = String.Empty
        Try
            ' As with the quote server, only code 0 sends OrderServerConnected.
            If lErrorCode = 0 Then
                moNotifyManager.NotifyBrokerEvent(Broker, Name, CNotificationManager.enuBrokerEvent.OrderServerConnected, True)
            End If

            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' The mbOrdersLoggedIn guard skips this when the order server is already closed or Disconnect
    ''' ran; it still runs after a quote close has cleared mbConnected. Unlike a quote close, it clears
    ''' all collections through TerminateGlobals, so later order and position handlers find Nothing
    ''' until the next order logon rebuilds them. The monitor timer keeps running.
    ''' </summary>
    Private Sub OnOrderServerClose(ByVal lErrorCode As Integer)
        Dim sNativeError As String = String.Empty
        Try
            'Dont attempt to disconnect twice...
            If mbOrdersLoggedIn = False Then Exit Sub

            'Set the flags...
            mbConnected = False
            mbOrdersLoggedIn = False

            'TERMINATE THE GLOBALS RELATED TO OUR BROKER CONNECTION...
            TerminateGlobals()

            If moNotifyManager IsNot Nothing Then
                moNotifyManager.NotifyBrokerEvent(Broker, Name, CNotificationManager.enuBrokerEvent.Disconnect, True)
            End If

            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Each order-server logon starts from new, empty collections, which discards state left from a
    ''' previous session or a dropped connection. Routes are loaded here. Accounts are only asked to
    ''' load: mcolAccounts is filled in OnAccountLoaded, which is also where mbOrdersLoggedIn turns
    ''' True. So the routes already exist by the time Connect checks them.
    ''' </summary>
    Private Sub OnOrderServerLogonSucceed()
        Dim sNativeError As String = String.Empty
        Try
            'Initialize the account/position/order collections...
            mcolAccounts = New VTBrokerageUtility80.CAccountCollection
            mcolOpenOrders = New VTBrokerageUtility80.COrderCollection
            mcolOpenPositions = New VTBrokerageUtility80.CPositionCollection
            mcolHistPositions = New VTBrokerageUtility80.CPositionHistCollection
            mcolRoutes = New VTBrokerageUtility80.CRouteCollection

            'Load the Accounts...
            LoadAccounts()

            'Load the routes...
            LoadRoutes()

            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the local account for one broker account and marks it default when its Account
    ''' matches the broker's default, compared case-insensitively. It then loads that account's open
    ''' orders and positions. mbPermedForForex follows the broker's default account on every call.
    ''' </summary>
    Private Sub OnAccountLoaded(ByVal oMBAccount As TordeRex.MiroliaAccount)
        Dim sNativeError As String = String.Empty
        Dim bLoggedIn As Boolean
        Dim oAccount As IAccount
        Dim oMBDefAccount As TordeRex.MiroliaAccount
        Dim oMBAccountSkim As TordeRex.MiroliaAccount
        Try
            oMBDefAccount = CType(moMBOrderClient.Accounts, TordeRex.IMiroliaAccounts).DefaultAccount
            mbPermedForForex = oMBDefAccount.PermedForForex
            oAccount = New CAccount
            oAccount.DefaultAccount = StrComp(oMBDefAccount.Account, oMBAccount.Account, CompareMethod.Text) = 0
            CMBUtils.SetAccountDetails(oAccount, oMBAccount)
            ' Keyed by AccountName as set by SetAccountDetails. The collection exists because
            ' OnOrderServerLogonSucceed created it before asking the accounts to load.
            mcolAccounts.AddAccount(oAccount.AccountName, oAccount)

            goProcess.ProcessMajor = TL("Loading account: '%1'", oAccount.AccountName)
            CLogUtils.LogIt(String.Format("Loading account '{0}'", oAccount.AccountName))

            LoadOrders(oMBAccount)
            LoadPositions(oMBAccount)

            goProcess.ProcessMajor = TL("'%1' account '%2' loaded.", Broker, oMBAccount.Account)
            CLogUtils.LogIt(String.Format("'{0}' account '{1}' loaded.", Broker, oMBAccount.Account))

            ' mbOrdersLoggedIn becomes True only when every MB account reports MIROLIA_ACCT_ENABLED,
            ' and it is rechecked on each account load. With three accounts and one not yet
            ' enabled it stays False, and WaitOrderServerConnect keeps waiting.
            bLoggedIn = True
            For Each oMBAccountSkim In CType(moMBOrderClient.Accounts, TordeRex.IMiroliaAccounts)
                bLoggedIn = bLoggedIn And (oMBAccountSkim.State = TordeRex.enumAcctState.MIROLIA_ACCT_ENABLED)
            Next
            mbOrdersLoggedIn = bLoggedIn

            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes a known account in place and announces the change. Updates for accounts not in
    ''' mcolAccounts, or arriving after TerminateGlobals, are dropped.
    ''' </summary>
    Private Sub OnBalanceUpdate(ByVal oMBAccount As TordeRex.MiroliaAccount)
        Dim sNativeError As String = String.Empty

        Dim oAccount As IAccount
        Try
            If mcolAccounts Is Nothing Then Exit Sub
            If mcolAccounts.ContainsAccount(oMBAccount.Account) Then
                'Update the account information...
                oAccount = mcolAccounts.Account(oMBAccount.Account)
                CMBUtils.SetAccountDetails(oAccount, oMBAccount)

                moNotifyManager.NotifyAccountEvent(Broker, CNotificationManager.enuAccountEvent.AccountUpdated, oAccount)
            End If

            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' The old default flag is cleared before the new one is set. The new account is looked up with
    ''' the broker's Account string as key, and nothing happens while no accounts are loaded.
    ''' </summary>
    Private Sub OnDefaultAccountChanged(ByVal oMBAccount As TordeRex.MiroliaAccount)
        Dim sNativeError As String = String.Empty
        Try
            If mcolAccounts Is Nothing Then Exit Sub
            If mcolAccounts.NumAccounts > 0 Then
                If mcolAccounts.DefaultAccount IsNot Nothing Then mcolAccounts.DefaultAccount.DefaultAccount = False
                mcolAccounts.Account(oMBAccount.Account).DefaultAccount = True
                moNotifyManager.NotifyAccountEvent(Broker, CNotificationManager.enuAccountEvent.AccountDefault, mcolAccounts.Account(oMBAccount.Account))
            End If
            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Turns a new broker order into a COrder in mcolOpenOrders. The broker symbol is mapped back
    ''' to the internal symbol with NirvSymbol and then resolved through GetSymbolInfo. An order
    ''' whose symbol cannot be resolved is never tracked, so later events for its order number are
    ''' ignored.
    ''' </summary>
    Private Sub OnSubmit(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder)
        Dim sNativeError As String = String.Empty
        Dim nSymbolType As enuSymbolType
        Dim oOrder As IOrder
        Dim oSymbol As INSSymbol
        Try
            If mcolOpenOrders Is Nothing Then Exit Sub

            'Get the proper symbol type...
            nSymbolType = CMBUtils.GetSymbolType(oMBOpenOrder.Account, oMBOpenOrder.Symbol)

            ' NirvSymbol receives the forex spot code and contributor given to Connect, so broker
            ' forex pairs map back to the internal forex symbols.
            Dim sSymbol As String = moVendorUtils.NirvSymbol(CMBUtils.FuturesTranslationID, oMBOpenOrder.Symbol, Country, nSymbolType, msForexSpotCode, msForexContributor)

            CLogUtils.LogIt(String.Format("{0}: MB Trading OnSubmit event fired.", sSymbol))

            'Find a symbol object for this order...
            moOTUtility.GetSymbolInfo(sSymbol, Country, oSymbol)

            If oSymbol IsNot Nothing Then
                CLogUtils.LogIt(String.Format("{0}, {1}: MB Trading OnSubmit event obtained symbol object.", oSymbol.Symbol, oSymbol.Exchange))

                oOrder = New COrder

                'Init the prelim. order properties...
                oOrder.AccountName = oMBOpenOrder.Account.Account
                oOrder.Symbol = oSymbol.Symbol
                oOrder.Country = oSymbol.Country
                oOrder.Exchange = oSymbol.Exchange
                oOrder.SymbolType = oSymbol.SymbolType
                ' An order is its own underlyer here. CloseSubPosition and OnHistoryAdded find
                ' positions through these underlyer fields.
                oOrder.UnderlyerSymbol = oOrder.Symbol
                oOrder.UnderlyerCountry = oOrder.Country
                oOrder.UnderlyerExchange = oOrder.Exchange
                oOrder.UnderlyerSymbolType = oOrder.SymbolType
                ' Minute periodicity with compression 1 is the fixed setting for orders arriving
                ' from the broker. LoadOrders does not set these fields.
                oOrder.Periodicity = enuPeriodicity.Minute
                oOrder.Compression = 1S

                'Get the order details...
                CMBUtils.SetOpenOrderDetails(oOrder, oMBOpenOrder)

                'Add the order to the open collection...
                mcolOpenOrders.AddOrder(oOrder.OrderNumber, oOrder)

                'Notify the ticket of our new order...
                If oOrder.OrderEvent <> IOrder.enuOrderEvent.ExecReceivedRejected Then
                    ' A rejected order is still added to the collection but is not announced as
                    ' opened. OnHistoryAdded removes it, with OrderClosed, when the rejection
                    ' arrives in history.
                    moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.OrderOpened, oOrder)
                End If
            End If
            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    Private Sub OnAcknowledge(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder)
        Dim sNativeError As String = String.Empty
        Dim oOrder As IOrder
        Try
            If mcolOpenOrders Is Nothing Then Exit Sub

            ' Order numbers not in the collection are ignored, which includes orders whose symbol
            ' OnSubmit could not resolve.
            If mcolOpenOrders.ContainsOrder(oMBOpenOrder.OrderNumber) Then
                oOrder = mcolOpenOrders.Order(oMBOpenOrder.OrderNumber)

                CMBUtils.SetOpenOrderDetails(oOrder, oMBOpenOrder)

                moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.OrderAcked, oOrder)
            End If
            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    Private Sub OnExecute(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder)
        Dim sNativeError As String = String.Empty
        Dim oOrder As IOrder
        Try
            If mcolOpenOrders Is Nothing Then Exit Sub

            ' No notification is sent here. Listeners hear of the fill only from OnHistoryAdded.
            If mcolOpenOrders.ContainsOrder(oMBOpenOrder.OrderNumber) Then
                'Update the order object...
                oOrder = mcolOpenOrders.Order(oMBOpenOrder.OrderNumber)

                'Load the order information trade from MB Trading...
                CMBUtils.SetOpenOrderDetails(oOrder, oMBOpenOrder)

                'If the open order's state was just marked as executed set the state to pending and wait for the OnHistoryAdded event to mark it as filled...
                oOrder.OrderEvent = IOrder.enuOrderEvent.ExecReceivedPending
            End If
            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    Private Sub OnReplacePlaced(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder)
        Dim sNativeError As String = String.Empty
        Dim oOrder As IOrder
        Try
            If mcolOpenOrders Is Nothing Then Exit Sub

            ' Replace outcomes update the same COrder in place, keyed by order number, and only
            ' the notification differs between placed and rejected.
            If mcolOpenOrders.ContainsOrder(oMBOpenOrder.OrderNumber) Then
                oOrder = mcolOpenOrders.Order(oMBOpenOrder.OrderNumber)

                CMBUtils.SetOpenOrderDetails(oOrder, oMBOpenOrder)

                moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.OrderReplaced, oOrder)
            End If
            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    Private Sub OnReplaceRejected(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder)
        Dim sNativeError As String = String.Empty
        Dim oOrder As IOrder
        Try
            If mcolOpenOrders Is Nothing Then Exit Sub

            If mcolOpenOrders.ContainsOrder(oMBOpenOrder.OrderNumber) Then
                oOrder = mcolOpenOrders.Order(oMBOpenOrder.OrderNumber)

                CMBUtils.SetOpenOrderDetails(oOrder, oMBOpenOrder)

                moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.OrderReplaceRejected, oOrder)
            End If
            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Drops a tracked order and sends OrderClosed, which is the removal WaitForOrderCancellation
    ''' polls for. Orders whose refreshed event is Filled or Rejected are left for OnHistoryAdded,
    ''' which removes them with OrderFilled or OrderClosed.
    ''' </summary>
    Private Sub OnRemove(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder)
        Dim sNativeError As String = String.Empty
        Dim oOrder As IOrder
        Try
            If mcolOpenOrders Is Nothing Then Exit Sub

            If mcolOpenOrders.ContainsOrder(oMBOpenOrder.OrderNumber) Then
                oOrder = mcolOpenOrders.Order(oMBOpenOrder.OrderNumber)

                'Populate the order object...
                CMBUtils.SetOpenOrderDetails(oOrder, oMBOpenOrder)

                ' And evaluates both comparisons. Any event other than Filled or Rejected counts
                ' as closed.
                If oOrder.OrderEvent <> IOrder.enuOrderEvent.ExecReceivedFilled And oOrder.OrderEvent <> IOrder.enuOrderEvent.ExecReceivedRejected Then
                    mcolOpenOrders.RemoveOrder(oOrder.OrderNumber)
                    moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.OrderClosed, oOrder)
                End If
            End If
            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Processes one history entry for a tracked order. A complete fill updates the position's
    ''' entry or exit data and its transactions, moves a closed position to mcolHistPositions, and
    ''' removes the order with OrderFilled. A partial fill marks the order pending. A rejection
    ''' removes the order with OrderClosed. Entries for untracked order numbers are ignored.
    ''' </summary>
    Private Sub OnHistoryAdded(ByVal oMBHistOrder As TordeRex.MiroliaOrderHistory)
        Dim sNativeError As String = String.Empty
        Dim oOpenOrder As IOrder
        Dim oPosition As IPositionManager
        Dim oSubPosition As IPosition
        Dim sSymbol As String
        Try
            'MIROLIA uses 0 in order to denote a cancel action...
            If oMBHistOrder.BuySell = 0 Then Exit Sub

            'We skip any order events with empty price details...
            If CMBUtils.GetNSOrderEvent(oMBHistOrder.Event) = IOrder.enuOrderEvent.ExecReceivedFilled AndAlso oMBHistOrder.Price <= 0 Then Exit Sub

            CLogUtils.LogIt(String.Format("{0}: MB Trading OnHistoryAdded event fired.", sSymbol))

            If mcolOpenOrders.ContainsOrder(oMBHistOrder.OrderNumber) Then
                oOpenOrder = mcolOpenOrders.Order(oMBHistOrder.OrderNumber)

                'Set all the order details...
                CMBUtils.SetHistOrderDetails(oOpenOrder, oMBHistOrder)

                ' The branch reads OrderEvent after SetHistOrderDetails has copied this history
                ' entry onto the order.
                If oOpenOrder.OrderEvent = IOrder.enuOrderEvent.ExecReceivedFilled Then
                    ' A 300-share order filled 100, 100 and 100 takes the pending branch for the
                    ' first two entries and gets past the check below only on the third, when
                    ' Quantity minus QuantityFilled is 0.
                    CLogUtils.LogIt(String.Format("{0}, {1}, {2}, {3}: MB Trading OnHistoryAdded event executed.", oOpenOrder.Symbol, oOpenOrder.Exchange, oMBHistOrder.Quantity, oMBHistOrder.SharesFilled))

                    'HACK: To prevent offline feed sourced historical trades from throwing off positions in MB Trading, we
                    'check for whether or not the share filled = the quantity as this is the last trade in an order...
                    If oOpenOrder.Quantity - oOpenOrder.QuantityFilled = 0 Then
                        'Attempt to add sub position to position...
                        oPosition = mcolOpenPositions.Position(oOpenOrder.AccountName, oOpenOrder.UnderlyerSymbol, oOpenOrder.UnderlyerCountry, oOpenOrder.UnderlyerExchange, oOpenOrder.UnderlyerSymbolType)

                        ' Without a position under the underlyer there is nothing to update, but
                        ' the order is still removed and announced as filled below. Positions are
                        ' created only by LoadPositions, OnPositionAdded and OnPositionUpdated.
                        If oPosition IsNot Nothing Then
                            oSubPosition = oPosition.Position(oOpenOrder.Symbol, oOpenOrder.SymbolType)

                            'Set the entry price/date to first order's execution price/time for the subposition...
                            If CBrokerUtils.IsSubPositionActive(oSubPosition) AndAlso oSubPosition.EntryPrice <= 0.0# Then
                                ' An active sub-position without an entry price takes this fill as
                                ' its entry; otherwise the fill is recorded as an exit. For
                                ' example, a buy fill at 25.10 on an active sub-position with
                                ' EntryPrice 0 sets EntryPrice to 25.10. The date is the local
                                ' time of processing, not the broker's execution time.
                                oSubPosition.EntryDate = Now
                                oSubPosition.EntryPrice = oOpenOrder.ExecutionPrice
                            Else
                                oSubPosition.ExitDate = Now
                                oSubPosition.ExitPrice = oOpenOrder.ExecutionPrice
                            End If

                            'Add the transaction to the positions transaction record...
                            CBrokerUtils.AddPositionTransaction(oSubPosition, oOpenOrder)

                            'If position is closed and was taken from history, roll it over
                            'into historical collection...
                            If CBrokerUtils.IsPositionActive(oPosition) Then
                                ' While any sub-position is still active, listeners get
                                ' PositionUpdated. A fully closed position is copied to history,
                                ' removed from the open set and reported as PositionClosed.
                                moNotifyManager.NotifyPositionEvent(Broker, CNotificationManager.enuPositionEvent.PositionUpdated, oSubPosition)
                            Else
                                'Add the position to the historical collection...
                                CBrokerUtils.AddHistPosition(oPosition, mcolHistPositions, Nothing)

                                'Remove it from the open collection...
                                mcolOpenPositions.RemovePosition(oPosition)

                                'Notify the ticket of our updated/opened position...
                                moNotifyManager.NotifyPositionEvent(Broker, CNotificationManager.enuPositionEvent.PositionClosed, oSubPosition)
                            End If
                        End If

                        'Remove the order from the order manager...
                        mcolOpenOrders.RemoveOrder(oOpenOrder.OrderNumber)
                        ' The order leaves the open set only after the position work above, so
                        ' listeners see the position change before OrderFilled.
                        moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.OrderFilled, oOpenOrder)
                    Else
                        'The order is still not filled yet...we need to notify that it is pending...
                        oOpenOrder.OrderEvent = IOrder.enuOrderEvent.ExecReceivedPending

                        moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.OrderPending, oOpenOrder)
                    End If
                ElseIf oOpenOrder.OrderEvent = IOrder.enuOrderEvent.ExecReceivedRejected Then
                    ' Carries the broker's rejection text to the listeners that receive
                    ' OrderClosed.
                    oOpenOrder.Message = oMBHistOrder.Message

                    'Remove the order from the order manager...
                    mcolOpenOrders.RemoveOrder(oOpenOrder.OrderNumber)
                    moNotifyManager.NotifyOrderEvent(Broker, CNotificationManager.enuOrderEvent.OrderClosed, oOpenOrder)
                End If
            End If
            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Creates or refreshes the local position for one broker position. Entries with no aggregate,
    ''' closeable or pending quantity are ignored. The position manager and sub-position are created
    ''' when missing, then SetPositionDetails and SetFLPositionValue fill them in. PositionOpened is
    ''' sent even when both already existed.
    ''' </summary>
    Private Sub OnPositionAdded(ByVal oMBPosition As TordeRex.MiroliaPosition)
        Dim sNativeError As String = String.Empty
        Dim nSymbolType As enuSymbolType
        Dim oOpenPosition As IPositionManager
        Dim oSubPosition As IPosition
        Dim oSymbol As INSSymbol
        Try
            If mcolOpenPositions Is Nothing Then Exit Sub

            'Ignore when OnPosition is called for a flat position...
            If oMBPosition.AggregatePosition = 0 AndAlso
               oMBPosition.CloseableShares = 0 AndAlso
               oMBPosition.PendingBuyShares = 0 AndAlso
               oMBPosition.PendingSellShares = 0 Then Exit Sub

            nSymbolType = CMBUtils.GetSymbolType(oMBPosition.Account, oMBPosition.Symbol)

            Dim sAccount As String
            ' Uses the same symbol mapping as OnSubmit. A symbol that GetSymbolInfo cannot resolve
            ' leaves the position untracked.
            Dim sSymbol As String = moVendorUtils.NirvSymbol(CMBUtils.FuturesTranslationID, oMBPosition.Symbol, Country, nSymbolType, msForexSpotCode, msForexContributor)
            CLogUtils.LogIt(String.Format("{0}: MB Trading OnPositionAdded event fired.", sSymbol))

            'Get the symbol object...
            moOTUtility.GetSymbolInfo(sSymbol, Country, oSymbol)
            If oSymbol IsNot Nothing Then
                CLogUtils.LogIt(String.Format("{0}, {1}: MB Trading OnPositionAdded event obtained symbol object.", oSymbol.Symbol, oSymbol.Exchange))

                sAccount = oMBPosition.Account.Account

                oOpenPosition = mcolOpenPositions.Position(sAccount, oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType)
                ' The position manager is keyed by account and the resolved symbol, so one manager
                ' is shared by all events for the same instrument.
                If oOpenPosition Is Nothing Then
                    oOpenPosition = CBrokerUtils.CreatePosition(sAccount, oSymbol)
                    mcolOpenPositions.AddPosition(oOpenPosition)
                End If

                'Attempt to find the correct subposition for this position...
                oSubPosition = oOpenPosition.Position(oSymbol.Symbol, oSymbol.SymbolType)

                'See if we need to add a new position...
                If oSubPosition Is Nothing Then
                    oSubPosition = CBrokerUtils.CreateSubPosition(oOpenPosition, oSymbol)
                    oOpenPosition.AddPosition(oSubPosition)
                End If

                'Update the position class with the appropriate information from MB Trading...
                CMBUtils.SetPositionDetails(oSubPosition, oMBPosition)

                'Init the FL Position value...
                moOTUtility.SetFLPositionValue(oSubPosition)

                moNotifyManager.NotifyPositionEvent(Broker, CNotificationManager.enuPositionEvent.PositionOpened, oSubPosition)

            End If
            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Updates an existing position. A new sub-position under an existing manager is announced as
    ''' PositionOpened before the PositionUpdated further down. When no manager exists, the work is
    ''' handed to OnPositionAdded, which repeats the symbol lookup and applies the flat-position
    ''' filter that this method does not.
    ''' </summary>
    Private Sub OnPositionUpdated(ByVal oMBPosition As TordeRex.MiroliaPosition)
        Dim sNativeError As String = String.Empty
        Dim nSymbolType As enuSymbolType
        Dim oOpenPosition As IPositionManager
        Dim oSubPosition As IPosition
        Dim oSymbol As INSSymbol
        Try
            If mcolOpenPositions Is Nothing Then Exit Sub

            'Get the proper symbol type...
            nSymbolType = CMBUtils.GetSymbolType(oMBPosition.Account, oMBPosition.Symbol)

            Dim sAccount As String
            Dim sSymbol As String = moVendorUtils.NirvSymbol(CMBUtils.FuturesTranslationID, oMBPosition.Symbol, Country, nSymbolType, msForexSpotCode, msForexContributor)
            CLogUtils.LogIt(String.Format("{0}: MB Trading OnPositionUpdated event fired.", sSymbol))

            'Get the symbol object...
            moOTUtility.GetSymbolInfo(sSymbol, Country, oSymbol)

            If oSymbol IsNot Nothing Then
                CLogUtils.LogIt(String.Format("{0}, {1}: MB Trading OnPositionUpdated event obtained symbol object.", oSymbol.Symbol, oSymbol.Exchange))

                'Get the account name...
                sAccount = oMBPosition.Account.Account

                'Attempt to get the appropriate subposition for this position...
                oOpenPosition = mcolOpenPositions.Position(sAccount, oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType)

                If oOpenPosition IsNot Nothing Then
                    'Attempt to find the correct subposition for this position...
                    oSubPosition = oOpenPosition.Position(oSymbol.Symbol, oSymbol.SymbolType)

                    'See if we need to add a new position...
                    If oSubPosition Is Nothing Then
                        oSubPosition = CBrokerUtils.CreateSubPosition(oOpenPosition, oSymbol)
                        oOpenPosition.AddPosition(oSubPosition)
                        moNotifyManager.NotifyPositionEvent(Broker, CNotificationManager.enuPositionEvent.PositionOpened, oSubPosition)
                    End If

                    'Update the position class with the appropriate information from MB Trading...
                    CMBUtils.SetPositionDetails(oSubPosition, oMBPosition)

                    'Init the FL Position value...
                    moOTUtility.SetFLPositionValue(oSubPosition)

                    moNotifyManager.NotifyPositionEvent(Broker, CNotificationManager.enuPositionEvent.PositionUpdated, oSubPosition)
                Else
                    'If the open position doesn't exist we need to add it...
                    OnPositionAdded(oMBPosition)
                End If
            End If

            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' The inner Finally sets the status line to Done even when Serialize throws, and the outer
    ''' filter then logs the exception.
    ''' </summary>
    Private Sub moMIROLIAManager_OnSavePrefs()
        Dim sNativeError As String = String.Empty

        Try
            goProcess.ProcessMajor = TL("Saving MB Trading Manager preferences.")
            Try
                moMBCommManager.Prefs.Serialize(True, True)
            Finally
                goProcess.ProcessMajor = TL("Done.")
            End Try
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Sub

#End Region

#End Region

#Region " MB Trading Login Functionality "

    ''' <summary>
    ''' Creates the trade plan manager over this client and the shared managers, relays the
    ''' connection as up and sends Connect. Returns True only when both logon flags are set. In any
    ''' other case, including while disconnecting, it falls through to the default False and leaves
    ''' sError unchanged.
    ''' </summary>
    Private Function InitGlobals(ByRef sError As String) As Boolean
        If mbDisconnecting Then Exit Function

        If mbOrdersLoggedIn AndAlso mbQuotesLoggedIn Then
            ' A new manager is created on every successful call. OnQuotesServerClose and
            ' TerminateGlobals dispose the previous one when the connection drops.
            moTradePlanManager = New CTradePlanManager(Me, moDataManager, moAnalyzeManager, moOTUtility, moSWLiveTradeServer, moThreadSynch, moBrokerageDB)
            moOTUtility.RelayBrokerConnection(True)

            moNotifyManager.NotifyBrokerEvent(Broker, Name, CNotificationManager.enuBrokerEvent.Connect, True)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Disposes the trade plan manager and relays the connection as down before dropping the
    ''' collections. Any handler or wait that runs afterwards finds Nothing and stops;
    ''' WaitForOrderCancellation returns False in that case.
    ''' </summary>
    Private Sub TerminateGlobals()
        'TERMINATE THE GLOBALS RELATED TO OUR BROKER CONNECTION...
        If moTradePlanManager IsNot Nothing Then moTradePlanManager.Dispose()
        If moOTUtility IsNot Nothing Then moOTUtility.RelayBrokerConnection(False)

        'CLEAR THE COLLECTIONS...
        mcolAccounts = Nothing
        mcolOpenPositions = Nothing
        mcolHistPositions = Nothing
        mcolOpenOrders = Nothing
        mcolRoutes = Nothing

        'UNINIT VARIABLES
        moTradePlanManager = Nothing
    End Sub

#End Region

#Region " IBrokerClient MB Trading Loaders "

    ''' <summary>
    ''' Asks every broker account to load. The local accounts are created in OnAccountLoaded, not
    ''' here, and nothing is done when mcolAccounts is Nothing.
    ''' </summary>
    Private Sub LoadAccounts()
        If mcolAccounts Is Nothing Then Exit Sub

        Dim oMBAccount As TordeRex.MiroliaAccount

        'Load the accounts...
        For Each oMBAccount In CType(moMBOrderClient.Accounts, TordeRex.IMiroliaAccounts)
            oMBAccount.Load()
        Next
    End Sub

    ''' <summary>
    ''' Copies each broker route into a CMBRoute. Routes named DEFAULT_MB_ROUTE_AB or
    ''' DEFAULT_MB_ROUTE_C are flagged as default, their real name is saved in msDefaultRoute, and
    ''' they are stored under COrderUtils.DefaultRoute. Because the match ignores case, a lower-case
    ''' spelling also counts. If both names exist, msDefaultRoute keeps whichever comes last.
    ''' </summary>
    Private Sub LoadRoutes()
        Dim oMBRoute As TordeRex.MiroliaRoute
        Dim oRoute As IRoute

        For Each oMBRoute In CType(moMBOrderClient.Routes, TordeRex.IMiroliaRoutes)
            oRoute = New CMBRoute

            'Get all the route information...
            CMBUtils.SetRouteDetails(oRoute, oMBRoute)

            'Set the default route flag...
            oRoute.DefaultRoute = StrComp(oRoute.Name, DEFAULT_MB_ROUTE_AB, CompareMethod.Text) = 0 Or
                                  StrComp(oRoute.Name, DEFAULT_MB_ROUTE_C, CompareMethod.Text) = 0

            'Hide the default route names behind the common default route name...
            If oRoute.DefaultRoute Then
                ' Must be saved before the rename on the next line, because the real name is lost
                ' from the route object after it.
                msDefaultRoute = oRoute.Name
                oRoute.Name = COrderUtils.DefaultRoute
            End If

            'Add the route to the collection...
            mcolRoutes.AddRoute(oRoute.Name, oRoute)
        Next
    End Sub

    ''' <summary>
    ''' Adds the broker's open orders that belong to one account, matched case-insensitively by
    ''' account string. Orders whose symbol does not resolve are skipped. Unlike OnSubmit, no
    ''' periodicity or compression is set and no notification is sent.
    ''' </summary>
    Private Sub LoadOrders(ByVal oMBAccount As TordeRex.MiroliaAccount)
        goProcess.ProcessMajor = TL("Loading orders.")
        CLogUtils.LogIt(String.Format("Loading orders."))

        ' First load open orders...
        Dim nSymbolType As enuSymbolType
        Dim oMBOpenOrder As TordeRex.MiroliaOpenOrder
        Dim oOrder As IOrder
        Dim oSymbol As INSSymbol
        Dim sSymbol As String

        For Each oMBOpenOrder In CType(moMBOrderClient.OpenOrders, TordeRex.IMiroliaOpenOrders)
            ' Add orders to the mcolOpenOrders collection.

            'Only get open orders for our account being loaded...
            If StrComp(oMBAccount.Account, oMBOpenOrder.Account.Account, CompareMethod.Text) = 0 Then

                'Get the proper symbol type...
                nSymbolType = CMBUtils.GetSymbolType(oMBOpenOrder.Account, oMBOpenOrder.Symbol)

                sSymbol = moVendorUtils.NirvSymbol(CMBUtils.FuturesTranslationID, oMBOpenOrder.Symbol, Country, nSymbolType, msForexSpotCode, msForexContributor)

                'Get a symbol object for this order...
                moOTUtility.GetSymbolInfo(sSymbol, Country, oSymbol)

                ' Each tracked order is keyed by the order number that SetOpenOrderDetails copies
                ' from the broker order.
                If oSymbol IsNot Nothing Then
                    'Create  a new order object but update the token number...
                    oOrder = New COrder

                    'Init the prelim. order properties...
                    oOrder.AccountName = oMBOpenOrder.Account.Account
                    oOrder.Symbol = oSymbol.Symbol
                    oOrder.Country = oSymbol.Country
                    oOrder.Exchange = oSymbol.Exchange
                    oOrder.SymbolType = oSymbol.SymbolType
                    oOrder.UnderlyerSymbol = oOrder.Symbol
                    oOrder.UnderlyerCountry = oOrder.Country
                    oOrder.UnderlyerExchange = oOrder.Exchange
                    oOrder.UnderlyerSymbolType = oOrder.SymbolType

                    'Get the order details...
                    CMBUtils.SetOpenOrderDetails(oOrder, oMBOpenOrder)

                    'Place the order object in the open collection...
                    mcolOpenOrders.AddOrder(oOrder.OrderNumber, oOrder)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a new position manager with one sub-position for each broker position in the account.
    ''' Only sub-positions that IsSubPositionActive accepts enter mcolOpenPositions, so flat broker
    ''' records are dropped at load. No notifications are sent.
    ''' </summary>
    Private Sub LoadPositions(ByVal oMBAccount As TordeRex.MiroliaAccount)
        goProcess.ProcessMajor = TL("Loading positions.")
        CLogUtils.LogIt(String.Format("Loading positions."))

        Dim nSymbolType As enuSymbolType
        Dim oMBPosition As TordeRex.MiroliaPosition
        Dim oPosition As IPositionManager
        Dim oSubPosition As IPosition
        Dim oSymbol As INSSymbol
        Dim sSymbol As String

        For Each oMBPosition In CType(moMBOrderClient.Positions, TordeRex.IMiroliaPositions)

            'Only load positions for the account we are working with...
            If StrComp(oMBAccount.Account, oMBPosition.Account.Account, CompareMethod.Text) = 0 Then

                'Get the proper symbol type...
                nSymbolType = CMBUtils.GetSymbolType(oMBPosition.Account, oMBPosition.Symbol)

                sSymbol = moVendorUtils.NirvSymbol(CMBUtils.FuturesTranslationID, oMBPosition.Symbol, Country, nSymbolType, msForexSpotCode, msForexContributor)

                'Get the symbol object...
                moOTUtility.GetSymbolInfo(sSymbol, Country, oSymbol)

                If oSymbol IsNot Nothing Then
                    'Create master position...
                    oPosition = CBrokerUtils.CreatePosition(oMBPosition.Account.Account, oSymbol)

                    'Create subposition
                    oSubPosition = CBrokerUtils.CreateSubPosition(oPosition, oSymbol)

                    'Populate the position object...
                    CMBUtils.SetPositionDetails(oSubPosition, oMBPosition)
                    ' Replaces any entry price SetPositionDetails may have set with the broker's
                    ' AveragePrice2.
                    oSubPosition.EntryPrice = oMBPosition.AveragePrice2

                    'Add the subposition to the new master position...
                    oPosition.AddPosition(oSubPosition)

                    'If the position has not been closed out...then we add it...
                    If CBrokerUtils.IsSubPositionActive(oSubPosition) Then
                        'Add the position to the open collection...
                        mcolOpenPositions.AddPosition(oPosition)

                        'Initialize the FL Position Value...
                        moOTUtility.SetFLPositionValue(oSubPosition)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Works out the prices to send from a live quote and the caller's values. dPrice gets the last
    ''' price for market, stop and trailing types, and the limit price for limit types; trailing
    ''' types also put the trail offset in dPriceOther. When a type passes more than one test the
    ''' later assignment wins, so a limit price overrides a stop's last price. dStopPrice and
    ''' dPriceOther2 are never written.
    ''' </summary>
    Private Function InitOrderPrices(
        ByVal nOrderAction As IOrder.enuOrderAction,
        ByVal nOrderType As IOrder.enuOrderType,
        ByVal sSymbol As String,
        ByVal nSymbolType As enuSymbolType,
        ByVal dLimitPrice As Double,
        ByVal dTrailOffset As Double,
        ByVal dLastPrice As Double,
        ByRef dPrice As Double,
        ByRef dStopPrice As Double,
        ByRef dPriceOther As Double,
        ByRef dPriceOther2 As Double) As Boolean

        Dim QuoteRecord As MBTQUOTELib.QUOTERECORD

        'Get the current MB Trading quote record for the symbol...
        QuoteRecord = moMBQuotesClient.GetSingleQuote(sSymbol, QUOTE_TIMEOUT)

        ' A quote with no last price (0 or less) falls back to the caller's dLastPrice. For a
        ' market buy with a quote dLast of 0 and dLastPrice of 25.40, dPrice becomes 25.40; if
        ' both are 0, dPrice is 0 and the function still returns True.
        If COrderUtils.IsMarketOrder(nOrderType) Or COrderUtils.IsStopOrder(nOrderType) Or COrderUtils.IsTrailingOrder(nOrderType) Then
            'Always use the given last price when the vendor falls through to return a blank quote for a given symbol...
            If QuoteRecord.dLast <= 0 Then QuoteRecord.dLast = dLastPrice
        End If

        If COrderUtils.IsMarketOrder(nOrderType) Or COrderUtils.IsStopOrder(nOrderType) Then
            dPrice = QuoteRecord.dLast
        End If

        ' Limit types need a positive limit price; this is the only way the function returns
        ' False.
        If COrderUtils.IsLimitOrder(nOrderType) Then
            'Always use the desired limit price (if given) as our order price...
            If dLimitPrice > 0 Then
                dPrice = dLimitPrice
            Else
                Return False
            End If
        End If

        If COrderUtils.IsTrailingOrder(nOrderType) Then
            dPrice = QuoteRecord.dLast
            dPriceOther = dTrailOffset
        End If

        'Return Success
        Return True
    End Function

    ''' <summary>
    ''' Polls mbOrdersLoggedIn every 100 ms and pumps pending messages through goProcess.DoEvents,
    ''' which lets BeginInvoke-queued handlers such as OnAccountLoaded run when the wait is on the
    ''' synchronizing thread. A timeout returns silently, so the caller reads the flag to tell
    ''' success from failure. TimeSpan.Compare(nTimeout, elapsed) &lt; 0 means more than nTimeout
    ''' has passed; with 30 s that is about 300 passes.
    ''' </summary>
    Private Sub WaitOrderServerConnect(ByVal nTimeout As TimeSpan)
        Dim dtmStartWait As Date

        Try
            dtmStartWait = Date.Now

            Do
                'Return if we are loggedin...
                If mbOrdersLoggedIn Then Exit Sub

                'Return if we timed out...
                If TimeSpan.Compare(nTimeout, Date.Now.Subtract(dtmStartWait)) < 0 Then Exit Sub

                'Do events for x milliseconds...
                System.Threading.Thread.Sleep(100)
                goProcess.DoEvents(True)
            Loop
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Same loop as WaitOrderServerConnect, watching mbQuotesLoggedIn instead.
    ''' </summary>
    Private Sub WaitQuoteServerConnect(ByVal nTimeout As TimeSpan)
        Dim dtmStartWait As Date

        Try
            dtmStartWait = Date.Now

            Do
                'Return if we are loggedin...
                If mbQuotesLoggedIn Then Exit Sub

                'Return if we timed out...
                If TimeSpan.Compare(nTimeout, Date.Now.Subtract(dtmStartWait)) < 0 Then Exit Sub

                'Do events for x milliseconds...
                System.Threading.Thread.Sleep(100)
                goProcess.DoEvents(True)
            Loop

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Polls every 10 ms, faster than the logon waits, for the order to leave mcolOpenOrders.
    ''' Returns True on removal, and False on timeout or when the collection has been cleared.
    ''' </summary>
    Private Function WaitForOrderCancellation(ByVal sOrderNumber As String, ByVal nTimeout As TimeSpan) As Boolean
        Dim dtmStartWait As Date

        Try
            dtmStartWait = Date.Now

            Do
                'Return if the collection is gone...
                If mcolOpenOrders Is Nothing Then Return (False)

                If mcolOpenOrders.ContainsOrder(sOrderNumber) = False Then
                    Return True
                End If

                'Return if we timed out...
                If TimeSpan.Compare(nTimeout, Date.Now.Subtract(dtmStartWait)) < 0 Then
                    Return False
                End If

                'Do events for x milliseconds...
                System.Threading.Thread.Sleep(10)
                goProcess.DoEvents(True)
            Loop

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Waits until the chosen server's logon flag is False, mcolServerStatus is Nothing, or the
    ''' timeout passes. No result is returned, so callers must check the flags themselves. For any
    ''' other server index, only the timeout ends the loop.
    ''' </summary>
    Private Sub WaitDisconnect(ByVal nTimeout As TimeSpan, ByVal nServer As TelleRo.enumServerIndex)
        Dim dtmStartWait As Date

        Try
            dtmStartWait = Date.Now

            Do
                'Return if we are already disconnected...
                If mcolServerStatus Is Nothing Then Exit Sub

                'Return if we aren't connected anymore...
                Select Case nServer
                    Case TelleRo.enumServerIndex.MIROLIA_ORD_SERVER
                        If mbOrdersLoggedIn = False Then Exit Sub

                    Case TelleRo.enumServerIndex.MIROLIA_QUOTE_SERVER
                        If mbQuotesLoggedIn = False Then Exit Sub
                End Select

                'Return if we timed out...
                If TimeSpan.Compare(nTimeout, Date.Now.Subtract(dtmStartWait)) < 0 Then Exit Sub

                'Do events for x milliseconds...
                System.Threading.Thread.Sleep(100)
                goProcess.DoEvents(True)
            Loop

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Pumps messages for the whole timeout, stopping early only if goProcess becomes Nothing.
    ''' </summary>
    Private Sub WaitForUIRelease(ByVal nTimeout As TimeSpan)
        Dim dtmStartWait As Date

        Try
            dtmStartWait = Date.Now

            Do
                'Return if we timed out...
                If TimeSpan.Compare(nTimeout, Date.Now.Subtract(dtmStartWait)) < 0 Then Exit Sub

                'Do events for x milliseconds...
                System.Threading.Thread.Sleep(100)
                If goProcess Is Nothing Then Exit Sub
                goProcess.DoEvents(True)
            Loop

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region " MB Trading Startup/Shutdown Functions "

    ''' <summary>
    ''' Detects the desktop software by whether its settings key exists. Without a Windows
    ''' registry the desktop keeps that key as a settings file under the user's application data
    ''' (SOFTWARE is left out of its path). A filtered exception is logged and the result is False.
    ''' </summary>
    Public Function IsMBInstalled() As Boolean
        Dim sNativeError As String = String.Empty

        Try
            Dim sKey As String = "SOFTWARE\MBTrading\MIROLIA Desktop\SettingsGlobal"

            Return IO.File.Exists(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), sKey.Substring(sKey.IndexOf("\"c) + 1).Replace("\"c, IO.Path.DirectorySeparatorChar) & ".ini"))
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
            'Log the following error...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError)
        End Try
    End Function

#End Region

#Region " MB Trading Timer Monitor Used To Check Connection "

    ''' <summary>
    ''' Runs on a thread-pool thread and only decides what to queue for the synchronizing thread:
    ''' MonitorReconnect when the session is down and not being torn down, MonitorDisconnect while
    ''' Disconnect runs, and nothing while connected. The Static guard skips a tick that overlaps
    ''' one still running on this instance.
    ''' </summary>
    Private Sub MonitorConnection(ByVal oState As Object)
        Static bInside As Boolean

        If bInside Then Return
        bInside = True

        Try
            If moThreadSynch Is Nothing Then Return

            ' And evaluates both Booleans. A connected session that is not disconnecting matches
            ' neither branch.
            If mbConnected = False And mbDisconnecting = False Then
                moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelMonitorReconnect)
            ElseIf mbDisconnecting Then
                moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelMonitorDisconnect)
            End If
        Finally
            bInside = False
        End Try
    End Sub

    ''' <summary>
    ''' Queued every five seconds while disconnected, but it acts only once both servers have logged
    ''' in again, as signalled by the logon handlers. If OnOrderServerClose cleared the collections,
    ''' the next order logon recreates them before mbOrdersLoggedIn can become True.
    ''' </summary>
    Private Sub MonitorReconnect()
        If mbQuotesLoggedIn And mbOrdersLoggedIn Then
            mbConnected = InitGlobals("")
            If mbConnected Then moNotifyManager.NotifyBrokerEvent(Broker, Name, CNotificationManager.enuBrokerEvent.Connect, True)
        End If
    End Sub

    ''' <summary>
    ''' Queued only while mbDisconnecting is True. It drops the connected flag and clears the
    ''' globals.
    ''' </summary>
    Private Sub MonitorDisconnect()
        mbConnected = False
        TerminateGlobals()
    End Sub

#End Region

#Region " Delegates "

    ''' <summary>
    ''' One delegate type per marshaled handler. Each parameter list must match the Object array
    ''' built in its COM handler, because BeginInvoke binds the array elements to parameters at run
    ''' time.
    ''' </summary>
    Private Delegate Sub del_MonitorDisconnect()
    Private Delegate Sub del_MonitorReconnect()
    Private Delegate Sub del_OnAccountLoaded(ByVal oMBAccount As TordeRex.MiroliaAccount)
    Private Delegate Sub del_OnAcknowledge(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder)
    Private Delegate Sub del_OnBalanceUpdate(ByVal oMBAccount As TordeRex.MiroliaAccount)
    Private Delegate Sub del_OnCriticalShutdown()
    Private Delegate Sub del_OnDefaultAccountChanged(ByVal oMBAccount As TordeRex.MiroliaAccount)
    Private Delegate Sub del_OnExecute(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder)
    Private Delegate Sub del_OnHealthUpdate(ByVal nIndex As TelleRo.enumServerIndex, ByVal nState As MBTQUOTELib.enumConnectionState)
    Private Delegate Sub del_OnHistoryAdded(ByVal oMBHistOrder As TordeRex.MiroliaOrderHistory)
    Private Delegate Sub del_OnOrderServerClose(ByVal lErrorCode As Integer)
    Private Delegate Sub del_OnOrderServerConnect(ByVal lErrorCode As Integer)
    Private Delegate Sub del_OnOrderServerLogonSucceed()
    Private Delegate Sub del_OnPositionAdded(ByVal oMBPosition As TordeRex.MiroliaPosition)
    Private Delegate Sub del_OnPositionUpdated(ByVal oMBPosition As TordeRex.MiroliaPosition)
    Private Delegate Sub del_OnQuoteServerClose(ByVal lErrorCode As Integer)
    Private Delegate Sub del_OnQuoteServerConnect(ByVal lErrorCode As Integer)
    Private Delegate Sub del_OnQuoteServerLogonSucceed()
    Private Delegate Sub del_OnRemove(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder)
    Private Delegate Sub del_OnReplaceRejected(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder)
    Private Delegate Sub del_OnReplacedPlaced(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder)
    Private Delegate Sub del_OnSubmit(ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder)

#End Region

End Class
