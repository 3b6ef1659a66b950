' Coordinates the program's brokerage side. Initialize opens the brokerage database and builds the
' data, analysis, alert and trade-plan managers. It registers a fixed set of paper clients plus
' the broker clients the licence allows, then connects one of them as the default client that
' normal-mode calls go to. Nearly every member assumes Initialize has set its fields, and Dispose
' (also reached through Shutdown) tears them down and sets mbDisposed. In game or lab mode,
' DefaultBroker and CurrentTradePlanManager send calls to that mode's control client instead of
' moDefaultClient. The class also logs its clients' broker, account, order and position events,
' passes connection changes to moOTUtility, and keeps the live trade server in step through
' UpdateEliteConnection; Option Compare Text makes plain string comparisons and InStr calls here
' case-insensitive.
Option Compare Text

#Region " Imports "

Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports System.Runtime.InteropServices  ' For Marshal.GetExceptionPointers
Imports VTBase80
Imports VTBase80.modMain
Imports VCheck.modLocalize
Imports VTBase80.modOTError
Imports VTUtility80
Imports VTUtility80.modAppUtils
Imports VTUtility80.modUtilityMain
Imports VTBrokerageUtility80
Imports VTTradePlanEngine80
Imports VTTradePlanEngine80.modTradePlanEngine
Imports VTReportingEngine80
Imports DraneTo
Imports IxteNix
Imports VTMBTrading80
Imports VTInteractiveBrokers80

#End Region ' Imports

''' <summary>
''' Every interface member is implemented as Private, so callers reach these members only through
''' IBrokerManager and the notify interfaces. Initialize hands Me to each registered client as the
''' listener for its broker, account, order and position events.
''' </summary>
Public Class CBrokerManager
    Implements IBrokerManager, IBrokerEventsNotify, IAccountEventsNotify, IOrderEventsNotify, IPositionEventsNotify, IOTVBAScriptNotify

#Region " Declarations "

#Region " Constants "

    ''' <summary>
    ''' UpdatePortfolio stamps the time of its last run under this section and key in the brokerage
    ''' database's INI table, and PortfolioDateUpdated reads the stamp back.
    ''' </summary>
    Private Const INI_SECTION_LOG As String = "Brokerage Log"
    Private Const INI_ITEM_PORTFOLIO_UPDATED As String = "Portfolio Updated"

    ''' <summary>
    ''' Both paths are relative to AppPath, and Initialize passes them to ImportPortfolio.
    ''' ImportPortfolio imports only when the portfolio file exists and then deletes it, so a given
    ''' file is imported once.
    ''' </summary>
    Private Const OLD_PORTFOLIO_PATH As String = "\Brokerage\portfoli.otd"
    Private Const OLD_OTDB_PATH As String = "\Brokerage\OT.otd"

    Private Const CHECK_TIMEOUT As Integer = 5000

#End Region ' Constants

#Region " Member Variables "

    ''' <summary>
    ''' Broker clients keyed by registration name: "Paper", "Simulation", "SimulationMode",
    ''' "Paper-GameMode" and the licensed ones. Initialize fills it and ReInitSecurity can add to
    ''' it. The lab and game controls and several methods below fetch clients from it by these keys.
    ''' </summary>
    Private mcolBrokers As IBrokerClientCollection
    ''' <summary>
    ''' The client that normal-mode calls are routed to. Only SetDefaultBrokerInternal assigns it,
    ''' and it clears the field to Nothing before each switch, so the field stays Nothing after a
    ''' failed connection attempt.
    ''' </summary>
    Private moDefaultClient As IBrokerClient

    ''' <summary>
    ''' Opened in Initialize from CDBUtils.BrokerageDBPath and handed to the clients, trade plan
    ''' manager and controls built there. Dispose closes it after all of those have been disposed.
    ''' </summary>
    Private moBrokerageDB As DAO.Database
    Private moNotifyManager As CNotificationManager
    Private moDataManager As IDataManager
    Private moAnalyzeManager As IAnalyzeManager
    Private moOTUtility As IOTUtility

    Private moAlertManager As IAlertManager
    Private moDefaultTradePlanMgr As ITradePlanManager

    Private moGameControl As IGameControl
    Private moLabControl As ILabControl

    ''' <summary>
    ''' Per-client handles for the four event subscriptions. Initialize looks them up by each
    ''' client's Broker value when advising; Dispose looks them up by the client's Name when
    ''' unadvising.
    ''' </summary>
    Private mcolBrokerEventHandles As NameValueCollection
    Private mcolAccountEventHandles As NameValueCollection
    Private mcolOrderEventHandles As NameValueCollection
    Private mcolPositionEventHandles As NameValueCollection

    ''' <summary>
    ''' Connection to the live trade server. It is created in Initialize and passed to the "Paper"
    ''' client and the licensed clients. UpdateEliteConnection connects or disconnects it to match
    ''' the accounts enabled on the default client.
    ''' </summary>
    Private moSWLiveTradeServer As CSWLiveTradeServerAPI

    ''' <summary>
    ''' Friend so other code in this assembly can reach the same thread-synchronisation form that
    ''' Initialize passes to every client, to the trade plan manager and to the trade server.
    ''' </summary>
    Friend moThreadSynch As frmThreadSynch

    ''' <summary>
    ''' Set at the end of Dispose. CurrentTradePlanManager checks it, so chart and mouse callbacks
    ''' that arrive after teardown find no manager and do nothing.
    ''' </summary>
    Private mbDisposed As Boolean = False

    ' This is used to implement a unique counter for registering
    ' with the VBA Script Manager for adding this object for notifications.
    Private mnVBAScriptUniqueID As Integer

#End Region

#End Region ' Declarations		

    ''' <summary>
    ''' The program makes the brokerage engine at its start (by its name, into goBrokerManager)
    ''' and then calls Initialize. The licence object is made and checked first, because the
    ''' clients Initialize adds depend on it.
    ''' </summary>
    Public Sub New()
        mcolBrokers = New CBrokerClientCollection
        InitializeSecurity()
    End Sub

#Region " Interface VTBase80.IBrokerManager "

    ''' <summary>
    ''' Expects Initialize to have run, and must run only once: it iterates mcolBrokers and the
    ''' handle collections with no null checks and sets them to Nothing at the end. The default
    ''' client is disconnected first. Then each client is unsubscribed from this object's events and
    ''' disposed, followed by the trade server, the controls, the managers, the trade plan manager
    ''' and the database. The log is terminated last.
    ''' </summary>
    Private Sub Dispose() _
     Implements IDisposable.Dispose

        Dim oClient As IBrokerClient

        If moDefaultClient IsNot Nothing Then
            If moDefaultClient.Connected Then
                moDefaultClient.Disconnect()
            End If
        End If

        ' Each client is unsubscribed before it is disposed, so it stops delivering events to this
        ' object first.
        For Each oClient In mcolBrokers.Clients

            oClient.UnadviseBrokerEvents(mcolBrokerEventHandles.Item(oClient.Name))
            oClient.UnadviseAccountEvents(mcolAccountEventHandles.Item(oClient.Name))
            oClient.UnadviseOrderEvents(mcolOrderEventHandles.Item(oClient.Name))
            oClient.UnadvisePositionEvents(mcolPositionEventHandles.Item(oClient.Name))

            oClient.Dispose()

        Next

        ' The field is cleared after disposal, so EliteConnected reports False from then on.
        If moSWLiveTradeServer IsNot Nothing Then
            moSWLiveTradeServer.Disconnect()
            moSWLiveTradeServer.Dispose()
            moSWLiveTradeServer = Nothing
        End If

        ' The controls and managers are disposed only when Initialize got far enough to create
        ' them, hence the individual null checks.
        If moAlertManager IsNot Nothing Then moAlertManager.Dispose()
        If moGameControl IsNot Nothing Then moGameControl.Dispose()
        If moLabControl IsNot Nothing Then moLabControl.Dispose()

        If moNotifyManager IsNot Nothing Then
            moNotifyManager.Dispose()
        End If

        If moDataManager IsNot Nothing Then moDataManager.Dispose()
        If moAnalyzeManager IsNot Nothing Then moAnalyzeManager.Dispose()

        If moOTUtility IsNot Nothing Then
            moOTUtility.Dispose()
        End If

        ' ClearVBAFolder runs again before the trade plan manager is disposed; Initialize also
        ' calls it, there to create the user's folder.
        If moDefaultTradePlanMgr IsNot Nothing Then
            moDefaultTradePlanMgr.ClearVBAFolder()
            moDefaultTradePlanMgr.Dispose()
        End If

        ' The shared database closes only after every client and manager that was given it has
        ' been disposed.
        If moBrokerageDB IsNot Nothing Then
            moBrokerageDB.Close()
        End If

        ' Logging is shut down only after every component above.
        CLogUtils.Terminate()

        mcolBrokers = Nothing

        moDataManager = Nothing
        moAnalyzeManager = Nothing
        moOTUtility = Nothing
        moDefaultTradePlanMgr = Nothing
        moAlertManager = Nothing

        moBrokerageDB = Nothing

        moGameControl = Nothing
        moLabControl = Nothing

        ' Clearing the global licence object affects any other code that reads goSecurity; after
        ' this, HasGXTrader returns False.
        goSecurity = Nothing

        mcolBrokerEventHandles = Nothing
        mcolAccountEventHandles = Nothing
        mcolOrderEventHandles = Nothing
        mcolPositionEventHandles = Nothing

        mbDisposed = True
        GC.SuppressFinalize(Me)

    End Sub

    ''' <summary>
    ''' Builds the engine in a fixed order, because each step uses objects made by earlier ones. The
    ''' database and settings come first, then moOTUtility (which UpdateDB needs), then logging, the
    ''' managers, the thread-sync form and the trade server. The clients come after these because
    ''' they take them as constructor arguments, and the lab and game controls come after the
    ''' clients because they fetch two of them by key. It ends by choosing the default connection
    ''' and connecting it, asking the user first when startup connection is off and the target is
    ''' not Paper.
    ''' </summary>
    Private Sub Initialize(ByVal oSignalWatch As IOTSignalWatch, _
                           ByVal oDPMgr As IOTDPMgr, _
                           ByVal oOTAlertNotify As IAlertNotify, _
                           ByVal oOTFulcrumNotify As IFulcrumNotify, _
                           ByVal oOTOrderNotify As IOrderEventsNotify, _
                           ByVal oPositionNotify As IPositionEventsNotify, _
                           ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, _
                           ByVal oOTBrokerNotify As IBrokerEventsNotify, _
                           ByVal nCustNum As Integer) _
     Implements IBrokerManager.Initialize

        Dim oBrokerSettings As CBrokerSettings
        Dim sToBroker As String
        Dim sDefaultBroker As String

        Dim bEnableAtStartup As Boolean
        Dim bReconnect As Boolean

        Dim oResult As DialogResult
        Dim sMessage As String
        Dim sTitle As String

        Dim oDBOptions As CIni
        Dim oBroker As IBrokerClient

        ' Status text shown while the engine is built; it is cleared at the end of this method.
        goProcess.ProcessMajor = "Initializing Brokerage Engine"

        ' 1. Open brokerage db.
        moBrokerageDB = goDBEngine.OpenDatabase(CDBUtils.BrokerageDBPath)

        ' 2. Startup brokerage settings.
        oBrokerSettings = New CBrokerSettings(CDBUtils.BrokerageDBPath)

        ' 3. Setup data manager.
        moDataManager = New CDataManager(oSignalWatch, oDPMgr)
        ' COTUtility receives every notify interface passed in plus the data manager, so it must
        ' follow moDataManager. The database update in the next step needs it.
        moOTUtility = New COTUtility(oSignalWatch, oOTAlertNotify, oOTFulcrumNotify, oOTOrderNotify, oPositionNotify, oOTOrderNotificationNotify, oOTBrokerNotify, moDataManager, nCustNum)

        ' 4. Update brokerage database.
        UpdateDB(moBrokerageDB, moOTUtility)

        ' 5. Setup logging.  -- this was moved here intentionally to log events that occur immediately upon startup.
        oDBOptions = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
        ' The INI object is needed only while logging reads its options, so it is disposed right
        ' away.
        CLogUtils.Initialize(oDBOptions)
        oDBOptions.Dispose()

        ' 6. Archive log file if specified time interval has elapsed.
        CLogUtils.ArchiveLog()

        ' 7. Mark the start of the session in the log.
        CLogUtils.LogIt("********BrokerageEngine initialization (OT startup)..********", CLogUtils.enuLogFrequency.CriticalInfo)

        ' 9. Setup CNotifyManager object.
        moNotifyManager = New CNotificationManager

        ' 10. Instantiate CAnalyzeManager object.
        moAnalyzeManager = New CAnalyzeManager(moOTUtility)

        ' 11. Instantiate/initialize a local global instance of the thread synch form for brokerage clients to utilize.
        moThreadSynch = New frmThreadSynch

        ' 12. Instantiate/setup alert manager.
        moAlertManager = New CVTAlertManager(moDataManager, moAnalyzeManager, moOTUtility)

        ' 13. Instantiate/setup trade plan manager.
        moDefaultTradePlanMgr = New CTradePlanManager(Nothing, Nothing, Nothing, moOTUtility, Nothing, moThreadSynch, moBrokerageDB)

        ' 14. Instantiate/setup Live Trade Server for Elite client
        moSWLiveTradeServer = New CSWLiveTradeServerAPI(AddressOf moOTUtility.RelayEliteConnection, moThreadSynch)

        ' 15. Create folder for this user if not present.
        moDefaultTradePlanMgr.ClearVBAFolder()

        ' 16. Add brokerage clients.
        mcolBrokers.AddClient("Paper", New CPaperClient(moDataManager, moAnalyzeManager, moOTUtility, moSWLiveTradeServer, moNotifyManager, moBrokerageDB, moThreadSynch, "", enuMode.normal, False))
        ' Four paper-based clients are always registered, differing by their string argument,
        ' their mode and their final Boolean. Only the main "Paper" client is given the live trade
        ' server; the other three get Nothing in its place.
        mcolBrokers.AddClient("Simulation", New CPaperClient(moDataManager, moAnalyzeManager, moOTUtility, Nothing, moNotifyManager, moBrokerageDB, moThreadSynch, "Simulation", enuMode.normal, True))
        mcolBrokers.AddClient("SimulationMode", New CPaperClient(moDataManager, moAnalyzeManager, moOTUtility, Nothing, moNotifyManager, moBrokerageDB, moThreadSynch, "SimulationMode", enuMode.Lab, False))
        mcolBrokers.AddClient("Paper-GameMode", New CPaperClient(moDataManager, moAnalyzeManager, moOTUtility, Nothing, moNotifyManager, moBrokerageDB, moThreadSynch, "Paper-GameMode", enuMode.game, False))

        ' Determine whether to add the Elite Trader module
        If goSecurity.AuthorizedEliteTrader() Then
            ' Licensed clients are added only when goSecurity allows them. The key strings used
            ' here are the names the rest of this class looks clients up by.
            mcolBrokers.AddClient("Elite Broker", New CEliteClient(moDataManager, moAnalyzeManager, moOTUtility, moSWLiveTradeServer, moNotifyManager, moBrokerageDB, moThreadSynch))

        End If

        ' Determine whether to add the TradeStation (Transcend) module
        If goSecurity.AuthorizedBrokerage Then
            ' The CTranscendClient entry needs the brokerage licence; its key is also the one
            ' forced as default for goSecurity.AuthorizedGXTrader below.
            mcolBrokers.AddClient("GXTrader", New CTranscendClient(moDataManager, moAnalyzeManager, moOTUtility, moSWLiveTradeServer, moNotifyManager, moBrokerageDB, moThreadSynch))
        End If

        ' Determine whether to add the MB Module
        If goSecurity.AuthorizedGXTrader OrElse goSecurity.AuthorizedBrokerage Then
            ' CMBClient and CIBClient are added when either licence flag is set. ReInitSecurity
            ' adds them later under a narrower condition: the brokerage licence without the
            ' AuthorizedGXTrader flag.
            mcolBrokers.AddClient("MB Trading", New CMBClient(moDataManager, moAnalyzeManager, moOTUtility, moSWLiveTradeServer, moNotifyManager, moBrokerageDB, moThreadSynch))
            mcolBrokers.AddClient("Interactive Brokers", New CIBClient(moDataManager, moAnalyzeManager, moOTUtility, moSWLiveTradeServer, moNotifyManager, moBrokerageDB, moThreadSynch))
        End If

        ' Must follow client registration, because each control is given a client fetched from
        ' mcolBrokers by key.
        moLabControl = New CLabControl(moDataManager, moAnalyzeManager, mcolBrokers.Client("SimulationMode"), moOTUtility, moNotifyManager, moAlertManager, moBrokerageDB)
        moGameControl = New CGameControl(moDataManager, moAnalyzeManager, mcolBrokers.Client("Paper-GameMode"), moOTUtility, moNotifyManager, moBrokerageDB)

        mcolBrokerEventHandles = New NameValueCollection
        mcolAccountEventHandles = New NameValueCollection
        mcolOrderEventHandles = New NameValueCollection
        mcolPositionEventHandles = New NameValueCollection

        ' Subscribes this object to the four event streams of each client registered at this
        ' point, using the handle collections just created.
        For Each oBroker In mcolBrokers.Clients

            oBroker.AdviseBrokerEvents(Me, mcolBrokerEventHandles.Item(oBroker.Broker))
            oBroker.AdviseAccountEvents(Me, mcolAccountEventHandles.Item(oBroker.Broker))
            oBroker.AdviseOrderEvents(Me, mcolOrderEventHandles.Item(oBroker.Broker))
            oBroker.AdvisePositionEvents(Me, mcolPositionEventHandles.Item(oBroker.Broker))
        Next

        ' Runs after the "Paper" client exists, which ImportPortfolio requires. It returns at once
        ' when no legacy portfolio file is present.
        ImportPortfolio(AppPath & OLD_PORTFOLIO_PATH, AppPath & OLD_OTDB_PATH)

        ' With goSecurity.AuthorizedGXTrader the CTranscendClient key is used as the default
        ' connection name and startup connection is forced on below, so no question is asked.
        ' Otherwise the saved default connection name is used.
        If goSecurity.AuthorizedGXTrader Then
            sDefaultBroker = "GXTrader"
        Else
            sDefaultBroker = oBrokerSettings.GetDefaultBroker()
        End If
        ' sToBroker is the client key behind that connection name. Here it only decides whether to
        ' ask the user and fills the prompt.
        sToBroker = oBrokerSettings.GetBroker(sDefaultBroker)

        oBrokerSettings.GetGlobalOptions(bReconnect, bEnableAtStartup)
        oBrokerSettings.Dispose()
        bEnableAtStartup = bEnableAtStartup OrElse goSecurity.AuthorizedGXTrader
        ' Example: startup connection is off and the default name maps to the CIBClient key, so
        ' the user is asked, and answering No connects "Paper" instead. If the name maps to
        ' "Paper", no question is asked and Paper is connected either way.
        If (Not bEnableAtStartup) AndAlso _
           StrComp(sToBroker, "Paper", vbTextCompare) <> 0 Then

            sMessage = TL("Are you sure you want to connect to '%1' (%2)?", _
                                  sDefaultBroker, sToBroker)
            sTitle = TL("Connect to '%1'?", sToBroker)
            oResult = CFormUtils.TopMostMessageBox(sMessage, sTitle, MessageBoxButtons.YesNo)
            bEnableAtStartup = (oResult = Global.System.Windows.Forms.DialogResult.Yes)

        End If
        ' SetDefaultBroker falls back to Paper by itself when this connection fails, so a failed
        ' startup connection still ends on a Paper attempt.
        If bEnableAtStartup Then
            ' Reconnect to the default broker during the startup.
            ' The user cann't cancel the action if the broker requires authentication during the connection.
            SetDefaultBroker(sDefaultBroker, "")

        Else
            SetDefaultBroker("Paper", "")

        End If

        goProcess.ProcessMajor = ""

    End Sub

    ''' <summary>
    ''' Re-reads the licence and adds any client the new licence allows that is not registered yet;
    ''' the ContainsClient guards keep repeated calls from adding duplicates. It runs only when both
    ''' goSecurity and moOTUtility exist, that is, after Initialize. The broker list is refreshed
    ''' only if a client was added. The trade plan engine's security and the cached templates are
    ''' refreshed every time.
    ''' </summary>
    Private Sub ReInitSecurity() _
     Implements IBrokerManager.ReInitSecurity

        Dim bBrokerAdded As Boolean

        If goSecurity IsNot Nothing And moOTUtility IsNot Nothing Then

            goSecurity.Initialize()

            ' Conditionally setup the brokerage clients.
            If (Not goSecurity.AuthorizedGXTrader) AndAlso goSecurity.AuthorizedBrokerage Then

                If mcolBrokers.ContainsClient("MB Trading") = False Then
                    mcolBrokers.AddClient("MB Trading", New CMBClient(moDataManager, moAnalyzeManager, moOTUtility, moSWLiveTradeServer, moNotifyManager, moBrokerageDB, moThreadSynch))
                    bBrokerAdded = True
                End If
                If mcolBrokers.ContainsClient("Interactive Brokers") = False Then
                    mcolBrokers.AddClient("Interactive Brokers", New CIBClient(moDataManager, moAnalyzeManager, moOTUtility, moSWLiveTradeServer, moNotifyManager, moBrokerageDB, moThreadSynch))
                    bBrokerAdded = True
                End If
            End If

            If goSecurity.AuthorizedEliteTrader Then

                If mcolBrokers.ContainsClient("Elite Broker") = False Then
                    mcolBrokers.AddClient("Elite Broker", New CEliteClient(moDataManager, moAnalyzeManager, moOTUtility, moSWLiveTradeServer, moNotifyManager, moBrokerageDB, moThreadSynch))
                    bBrokerAdded = True
                End If

                ' Called even when nothing was added, so a licence change alone can connect or
                ' disconnect the trade server.
                UpdateEliteConnection(False)
            End If

            If goSecurity.AuthorizedBrokerage Then
                If mcolBrokers.ContainsClient("GXTrader") = False Then
                    mcolBrokers.AddClient("GXTrader", New CTranscendClient(moDataManager, moAnalyzeManager, moOTUtility, moSWLiveTradeServer, moNotifyManager, moBrokerageDB, moThreadSynch))
                    bBrokerAdded = True
                End If
            End If

            If bBrokerAdded Then
                moOTUtility.RefreshBrokerList()
            End If

            modTradePlanEngine.ReInitSecurity()

            moDefaultTradePlanMgr.CacheTemplates()

        End If

    End Sub

    ''' <summary>
    ''' Moves a legacy portfolio into the "Paper" client: connect, import the portfolio database,
    ''' give the alert manager both paths to import alert orders, disconnect, then delete the file
    ''' so it is not imported again. It does nothing when no "Paper" client is registered or the
    ''' file is missing.
    ''' </summary>
    Private Sub ImportPortfolio(ByVal sPortfolioDBPath As String, _
                                ByVal sOTDBPath As String) Implements IBrokerManager.ImportPortfolio

        Dim oFile As FileInfo
        Dim oPaperClient As IBrokerClient

        oFile = New FileInfo(sPortfolioDBPath)

        If mcolBrokers.ContainsClient("Paper") = False Then
            Exit Sub
        End If

        ' Exit if the portfolio file does not exist.
        If oFile.Exists = False Then Exit Sub

        ' 2. Get interface into the paper broker.
        oPaperClient = mcolBrokers.Client("Paper")

        ' 3. Make sure that the paper broker is connected.
        oPaperClient.Connect("", "", "", "", 0, 0, 0, 0.0!, "", "", "")

        ' 4. Switch client database from brokerage db 
        '    to portfolio db chosen by the user through
        '    the file open dialog. Import alert orders
        '    from portfolio database into OT.
        oPaperClient.ImportPortfolio(sPortfolioDBPath)
        ' Runs while the Paper client is still connected. The disconnect and the file deletion
        ' happen only after both imports return without throwing.
        moAlertManager.ImportAlerts(sPortfolioDBPath, sOTDBPath)

        ' 5. Disconnect broker.
        oPaperClient.Disconnect()

        ' 6. Delete the old portfolio file
        oFile.Delete()

    End Sub

    ''' <summary>
    ''' Refreshes the Paper portfolio with the latest data. It builds a de-duplicated set of
    ''' instruments that have an open order or an open position. For each one it sends an empty vote
    ''' notification for the current period to the client and to its trade plan manager, then
    ''' refreshes that chart. Only a connected default client named "Paper" qualifies; otherwise
    ''' nothing happens, and the timestamp is not updated either.
    ''' </summary>
    Private Sub UpdatePortfolio() _
     Implements IBrokerManager.UpdatePortfolio

        Dim nPeriodCode As enuPeriodicity
        Dim nLastPC As Short
        Dim oIni As CIni
        Dim oPAN As INSAnalyzeNotify

        Dim oOrder As IOrder
        Dim sSymbol As String
        Dim oSymbol As TypeSymbolInfo

        Dim oPosition As IPositionManager
        Dim dictSymbol As SortedList
        Dim oEnum As IEnumerator

        ' Make sure there is a connected default broker.
        If moDefaultClient Is Nothing Then Exit Sub
        If moDefaultClient.Connected = False Then Exit Sub

        ' Perform update on Paper mode only.
        If StrComp(moDefaultClient.Name, "Paper", vbTextCompare) <> 0 Then Exit Sub

        goProcess.ProcessMajor = TL("Updating portfolio with latest data.")

        ' Get the current period.
        moOTUtility.GetCurrentPC(nPeriodCode, nLastPC)

        ' SortedList keeps the keys ordered, so instruments are processed in key order, and
        ' Contains gives the de-duplication.
        dictSymbol = New SortedList

        ' Initialize the pending order list.
        For Each oOrder In moDefaultClient.OpenOrderCollection.Orders

            ' The key joins symbol, country, exchange and symbol type with hyphens, e.g.
            ' "XYZ-C-E-T". An order and a position on the same instrument produce the same key, so
            ' that instrument is notified only once.
            sSymbol = oOrder.Symbol & "-" & _
                      oOrder.Country & "-" & _
                      oOrder.Exchange & "-" & _
                      oOrder.SymbolType

            If dictSymbol.Contains(sSymbol) = False Then
                oSymbol = New TypeSymbolInfo
                oSymbol.sName = oOrder.Symbol
                oSymbol.sCountry = oOrder.Country
                oSymbol.sExchange = oOrder.Exchange
                oSymbol.nSymbolType = oOrder.SymbolType

                dictSymbol.Add(sSymbol, oSymbol)
            End If

        Next

        ' Initialize the open position list.
        For Each oPosition In moDefaultClient.OpenPositionCollection.Positions

            sSymbol = oPosition.Symbol & "-" & _
                      oPosition.Country & "-" & _
                      oPosition.Exchange & "-" & _
                      oPosition.SymbolType

            If dictSymbol.Contains(sSymbol) = False Then
                oSymbol = New TypeSymbolInfo
                oSymbol.sName = oPosition.Symbol
                oSymbol.sCountry = oPosition.Country
                oSymbol.sExchange = oPosition.Exchange
                oSymbol.nSymbolType = oPosition.SymbolType

                dictSymbol.Add(sSymbol, oSymbol)
            End If

        Next

        oEnum = dictSymbol.Values.GetEnumerator

        Do While oEnum.MoveNext

            oSymbol = CType(oEnum.Current, TypeSymbolInfo)

            ' The default client must implement INSAnalyzeNotify for this cast to succeed. Every
            ' vote-specific argument is blank or zero, so only the instrument and the period carry
            ' information.
            oPAN = CType(moDefaultClient, INSAnalyzeNotify)
            oPAN.NotifyVote(oSymbol.sName, oSymbol.sCountry, oSymbol.sExchange, oSymbol.nSymbolType, nPeriodCode, nLastPC, "", "", 0, CShort(0), 0, CShort(0), 0, 0, 0, 0)
            ' The same notification goes to the client's trade plan manager, reusing the same
            ' interface variable.
            oPAN = moDefaultClient.TradePlanManager
            oPAN.NotifyVote(oSymbol.sName, oSymbol.sCountry, oSymbol.sExchange, oSymbol.nSymbolType, nPeriodCode, nLastPC, "", "", 0, CShort(0), 0, CShort(0), 0, 0, 0, 0)

            moOTUtility.RefreshChart(oSymbol.sName, oSymbol.sCountry, oSymbol.sExchange, oSymbol.nSymbolType)

        Loop

        ' Update portfolioUpdated timestamp.
        oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
        ' Stamped with Now only after every instrument has been processed; PortfolioDateUpdated
        ' reads this value.
        oIni.SaveData(INI_SECTION_LOG, INI_ITEM_PORTFOLIO_UPDATED, Now)
        oIni.Dispose()

        goProcess.ProcessMajor = ""

    End Sub

    ''' <summary>
    ''' Fills asBrokers with the saved connection names, then "Paper", "Simulation" and the licensed
    ''' client keys, sorts the array and returns the count, which equals its final length. Example:
    ''' two saved names with only the brokerage licence gives 2 + "Paper" + "Simulation" + the
    ''' CTranscendClient key = 5 sorted entries. ReDim Preserve grows the array one slot per name,
    ''' so anything the caller passed in is overwritten or dropped.
    ''' </summary>
    Private Function BrokerList(ByRef asBrokers() As String) As Integer _
     Implements IBrokerManager.BrokerList

        Dim asNames() As String
        Dim nIndex As Integer
        Dim nCount As Integer
        Dim oBrokerSettings As CBrokerSettings

        Dim j As Integer

        oBrokerSettings = New CBrokerSettings(CDBUtils.BrokerageDBPath)
        nCount = oBrokerSettings.GetNames(asNames)
        oBrokerSettings.Dispose()

        For nIndex = 0 To nCount - 1

            ReDim Preserve asBrokers(j)
            asBrokers(j) = asNames(nIndex)
            j += 1

        Next

        ReDim Preserve asBrokers(j)
        asBrokers(j) = "Paper"
        j += 1

        ReDim Preserve asBrokers(j)
        asBrokers(j) = "Simulation"
        j += 1

        If goSecurity.AuthorizedEliteTrader Then
            ReDim Preserve asBrokers(j)
            asBrokers(j) = "Elite Broker"
            j += 1
        End If

        If goSecurity.AuthorizedBrokerage Then
            ReDim Preserve asBrokers(j)
            asBrokers(j) = "GXTrader"
            j += 1
        End If

        ' Array.Sort uses the default string comparer on the whole array, so built-in keys end up
        ' mixed with saved connection names rather than grouped after them.
        Array.Sort(asBrokers)

        Return j

    End Function

    ''' <summary>
    ''' Makes the named saved connection the default. It resolves the name to a client key and its
    ''' stored details. If the current default client is already connected with the same details,
    ''' that counts as done; otherwise the switch goes through SetDefaultBrokerInternal. On success
    ''' the name is saved as default and the trade server re-checked. On failure Paper is connected
    ''' and saved instead, and sError keeps the first message unless the Paper attempt writes its
    ''' own. Both paths then tell moOTUtility the outcome and refresh charts, and the return value
    ''' says whether the requested connection is in effect.
    ''' </summary>
    Private Function SetDefaultBroker(ByVal sName As String, _
                                      ByRef sError As String) As Boolean _
     Implements IBrokerManager.SetDefaultBroker

        Dim oBrokerSettings As CBrokerSettings
        Dim sBroker As String
        Dim bRet As Boolean

        Dim sUserID As String
        Dim sPassword As String

        Dim sHost As String
        Dim nPort As Integer
        Dim nClientID As Integer
        Dim nTimeout As Integer
        Dim fMaxLeverage As Single
        Dim sForexSpotCode As String
        Dim sForexContributor As String

        oBrokerSettings = New CBrokerSettings(CDBUtils.BrokerageDBPath)

        ' Get the broker name based on the supplied name.
        If sName Is Nothing Then
            ' Both early exits return False without falling back to Paper or notifying
            ' moOTUtility, leaving the current default client as it was.
            sError = TL("A broker connection name must be given to switch brokers.")
            Return False
        End If

        ' GetBroker maps a saved connection name to a client key; a Nothing or empty result means
        ' no such saved connection exists.
        sBroker = oBrokerSettings.GetBroker(sName)

        If sBroker Is Nothing OrElse sBroker.Length = 0 Then

            oBrokerSettings.Dispose()
            sError = TL("Broker connection with name '%1' does not exist!", sName)

            Return False

        End If

        ' Get the connection details for the selected broker.
        oBrokerSettings.GetBrokerInfo(sName, _
                                      sUserID, _
                                      sPassword, _
                                      sHost, _
                                      nPort, _
                                      nClientID, _
                                      nTimeout, _
                                      fMaxLeverage, _
                                      sForexSpotCode, _
                                      sForexContributor)

        ' Indicate "already connected/set default" if the connection details are the same.
        If moDefaultClient IsNot Nothing AndAlso _
           moDefaultClient.Connected = True Then

            ' For clients that use a separate host, "already set" needs the same name plus
            ' identical host, port, client ID, timeout, leverage and forex settings. User ID and
            ' password are not compared on this branch.
            If moDefaultClient.UsesSeperateHost Then

                If StrComp(sName, moDefaultClient.Name, vbTextCompare) = 0 And _
                   StrComp(moDefaultClient.Host, sHost, vbTextCompare) = 0 And _
                   moDefaultClient.Port.CompareTo(nPort) = 0 And _
                   moDefaultClient.ClientID.CompareTo(nClientID) = 0 And _
                   moDefaultClient.Timeout.CompareTo(nTimeout) = 0 And _
                   moDefaultClient.MaxLeverage.CompareTo(fMaxLeverage) = 0 And _
                   StrComp(moDefaultClient.ForexSpotCode, sForexSpotCode, vbTextCompare) = 0 And _
                   StrComp(moDefaultClient.ForexContributor, sForexContributor, vbTextCompare) = 0 Then

                    bRet = True

                End If

            Else
                ' Otherwise the name must match. Paper-based, CEliteClient and CTranscendClient
                ' defaults count as already set on the name alone; any other client also needs
                ' equal user ID, password, timeout, leverage and forex settings.
                If StrComp(sName, moDefaultClient.Name, vbTextCompare) = 0 Then

                    ' If the profiles are not the same (userid/password/timeout),
                    ' reconnect.  This is a safe way to account
                    ' for account name changes when a client changes profiles.
                    bRet = moDefaultClient.PaperBased OrElse _
                           TypeOf moDefaultClient Is CEliteClient OrElse _
                           TypeOf moDefaultClient Is CTranscendClient

                    ' Because Not bRet is inside the condition, a bRet already True from the type
                    ' test stays True. Example: same connection name with only the password
                    ' changed leaves bRet False, which forces a reconnect with the new
                    ' credentials.
                    If (Not bRet AndAlso _
                        (StrComp(moDefaultClient.UserID, sUserID, vbTextCompare) = 0 And _
                         StrComp(moDefaultClient.Password, sPassword, vbTextCompare) = 0 And _
                         moDefaultClient.Timeout.CompareTo(nTimeout) = 0)) And _
                       moDefaultClient.MaxLeverage.CompareTo(fMaxLeverage) = 0 And _
                       StrComp(moDefaultClient.ForexSpotCode, sForexSpotCode, vbTextCompare) = 0 And _
                       StrComp(moDefaultClient.ForexContributor, sForexContributor, vbTextCompare) = 0 Then

                        bRet = True

                    End If
                End If
            End If
        End If

        ' Reaching here means no match was found, so the target client is disconnected and
        ' connected again even if it is the current default.
        If bRet = False Then

            ' (reconnect to the broker if it's already connected).
            bRet = SetDefaultBrokerInternal(sBroker, _
                                            sUserID, _
                                            sPassword, _
                                            sName, _
                                            sHost, _
                                            nPort, _
                                            nClientID, _
                                            nTimeout, _
                                            fMaxLeverage, _
                                            sForexSpotCode, _
                                            sForexContributor, _
                                            sError)

        End If

        If bRet = True Then

            ' moOTUtility and the settings receive the connection name, not the client key.
            moOTUtility.SetBroker(sName)

            ' Save the new default broker.
            oBrokerSettings.SetDefaultBroker(sName)

            UpdateEliteConnection(False)

        Else

            ' The fallback passes empty details, a timeout of 60 and an empty connection name, so
            ' any error text from this attempt names no connection.
            SetDefaultBrokerInternal("Paper", "", "", "", "", 0, 0, 60, 0.0!, "", "", sError)

            ' Revert to paper.
            moOTUtility.SetBroker("Paper")

            ' Save the new default broker.
            oBrokerSettings.SetDefaultBroker("Paper")

        End If

        oBrokerSettings.Dispose()
        ' Runs on both the success and the fallback path, so listeners hear about failures too.
        moOTUtility.RelayBrokerConnection(bRet)
        moOTUtility.RefreshCharts()

        Return bRet

    End Function

    ''' <summary>
    ''' In game or lab mode the request goes to that mode's control. In normal mode it reaches the
    ''' default client only when one is connected, and is dropped silently otherwise.
    ''' </summary>
    Private Sub ShowAccountInfo() _
     Implements IBrokerManager.ShowAccountInfo

        Select Case moOTUtility.Mode
            Case enuMode.game : moGameControl.ShowAccountInfo()
            Case enuMode.Lab : moLabControl.ShowAccountInfo()
            Case Else
                If moDefaultClient IsNot Nothing Then
                    If moDefaultClient.Connected Then
                        moDefaultClient.ShowAccountInfo()
                    End If
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Routed by mode the same way as ShowAccountInfo, for the position view.
    ''' </summary>
    Private Sub ShowPositionInfo() _
     Implements IBrokerManager.ShowPositionInfo

        Select Case moOTUtility.Mode
            Case enuMode.game : moGameControl.ShowPositionInfo()
            Case enuMode.Lab : moLabControl.ShowPositionInfo()
            Case Else
                If moDefaultClient IsNot Nothing Then
                    If moDefaultClient.Connected Then
                        moDefaultClient.ShowPositionInfo()
                    End If
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Routed by mode the same way as ShowAccountInfo, for the order view.
    ''' </summary>
    Private Sub ShowOrderInfo() _
     Implements IBrokerManager.ShowOrderInfo

        Select Case moOTUtility.Mode
            Case enuMode.game : moGameControl.ShowOrderInfo()
            Case enuMode.Lab : moLabControl.ShowOrderInfo()
            Case Else
                If moDefaultClient IsNot Nothing Then
                    If moDefaultClient.Connected Then
                        moDefaultClient.ShowOrderInfo()
                    End If
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Routed by mode the same way as ShowAccountInfo, for the notification view.
    ''' </summary>
    Private Sub ShowNotifications() _
     Implements IBrokerManager.ShowNotifications

        Select Case moOTUtility.Mode
            Case enuMode.game : moGameControl.ShowNotifications()
            Case enuMode.Lab : moLabControl.ShowNotifications()
            Case Else
                If moDefaultClient IsNot Nothing Then
                    If moDefaultClient.Connected Then
                        moDefaultClient.ShowNotifications()
                    End If
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Rebuilds moOTUtility's open-position values: it resets them, then pushes each individual
    ''' position held by each position manager of the mode-aware DefaultBroker. With no client, or a
    ''' disconnected one, the reset still happens and no values are set.
    ''' </summary>
    Private Sub SynchOpenPositions() Implements IBrokerManager.SynchOpenPositions

        Dim oBrokerClient As IBrokerClient
        Dim oPosition As IPosition
        Dim oPosMgr As IPositionManager

        If moOTUtility Is Nothing Then Exit Sub

        moOTUtility.ResetOpenPositions()

        ' Get the default client.
        oBrokerClient = DefaultBroker()

        If oBrokerClient Is Nothing Then Exit Sub

        If oBrokerClient.Connected = True Then

            ' Loop thru all the positions available on the client. 
            For Each oPosMgr In oBrokerClient.OpenPositionCollection.Positions

                For Each oPosition In oPosMgr.Positions

                    ' Set position detail.
                    moOTUtility.SetFLPositionValue(oPosition)

                Next

            Next

        End If

    End Sub

    ''' <summary>
    ''' Always reports on moDefaultClient, whatever the mode. The report object is disposed before
    ''' returning, and a report type not listed leaves the result False.
    ''' </summary>
    Private Function GenerateReport(ByVal oDPMgr As IOTDPMgr, _
                                    ByVal nReportType As enuReportTypes, _
                                    ByVal sAccountName As String, _
                                    ByVal dBeginDate As Date, _
                                    ByVal dEndDate As Date, _
                                    ByVal bShortTerm As Boolean, _
                                    ByVal bPrint As Boolean) As Boolean _
     Implements IBrokerManager.GenerateReport

        Dim oReport As CReporting
        Dim bRet As Boolean

        oReport = New CReporting(moDefaultClient)

        Select Case nReportType
            Case enuReportTypes.ReportAccountBalance : bRet = oReport.GenerateAccountReport(bPrint)
            Case enuReportTypes.ReportOpenPositions : bRet = oReport.GenerateOpenPositionsReport(sAccountName, bPrint)
            Case enuReportTypes.ReportClosePositions : bRet = oReport.GenerateClosedPositionsReport(sAccountName, dBeginDate, dEndDate, bPrint)
            Case enuReportTypes.ReportOpenOrders : bRet = oReport.GenerateOpenOrdersReport(sAccountName, bPrint)
            Case enuReportTypes.ReportScheduleD : bRet = oReport.GenerateScheduleDReport(sAccountName, dBeginDate, dEndDate, bShortTerm, bPrint)
            Case enuReportTypes.ReportTransactions : bRet = oReport.GenerateTransactionReport(sAccountName, dBeginDate, dEndDate, bPrint)
        End Select

        oReport.Dispose()

        Return bRet

    End Function

    ''' <summary>
    ''' Loads the forex spot/forward rate codes and contributors for the settings dialog. When the
    ''' dialog is accepted, it refreshes the broker list and reconnects to the saved default through
    ''' SetDefaultBroker, which also handles the Paper fallback.
    ''' </summary>
    Private Function EditSettings() As Boolean _
     Implements IBrokerManager.EditSettings

        Dim oForexRates As CVendorUtils
        Dim colForexRates As SortedList
        Dim colForexContributors As SortedList
        Dim oBrokerSettings As CBrokerSettings
        Dim sBroker As String
        Dim bRet As Boolean

        oBrokerSettings = New CBrokerSettings(CDBUtils.BrokerageDBPath)

        oForexRates = New CVendorUtils
        goProcess.ProcessMajor = TL("Editing Brokerage Settings.")

        colForexRates = oForexRates.GetForexSpotForwardRateCodes()
        colForexContributors = oForexRates.GetForexContributors()

        oForexRates.Dispose()

        ' The dialog receives the live client collection together with both forex lists.
        If oBrokerSettings.EditSettings(mcolBrokers, colForexRates, colForexContributors) Then

            ' Retrieve the default broker from the database.
            sBroker = oBrokerSettings.GetDefaultBroker()

            moOTUtility.RefreshBrokerList()

            ' Set the default broker.
            SetDefaultBroker(sBroker, Nothing)

        End If

        oBrokerSettings.Dispose()

        goProcess.ProcessMajor = TL("Done.")

        Return bRet

    End Function

    ''' <summary>
    ''' Opens the trade-server account settings only for licensed users whose mode-aware client is
    ''' connected and not paper-based; in the other cases a message box explains why. Afterwards
    ''' UpdateEliteConnection may connect, update or disconnect the server to match the changed
    ''' account choices.
    ''' </summary>
    Private Sub EditEliteTraderSettings() _
     Implements IBrokerManager.EditEliteTraderSettings

        Dim oBrokerClient As IBrokerClient

        Dim fEliteSettings As frmEliteSettings

        If goSecurity.AuthorizedEliteTrader = False Then Exit Sub

        oBrokerClient = DefaultBroker()

        If oBrokerClient Is Nothing Then Exit Sub

        If oBrokerClient.PaperBased Then
            MsgBox(TL("You cannot edit Elite Trader accounts as the current selected broker '%1' is not supported.", oBrokerClient.Name), MsgBoxStyle.Information, TL("Elite Trader"))
            Exit Sub
        End If

        If oBrokerClient.Connected = False Then
            MsgBox(TL("You cannot edit Elite Trader accounts as the current selected broker '%1' is not connected.", oBrokerClient.Name), MsgBoxStyle.Information, TL("Elite Trader"))
            Exit Sub
        End If

        fEliteSettings = New frmEliteSettings
        fEliteSettings.DisplayForm()
        fEliteSettings.Dispose()

        ' Check if trade server should be disconnected
        UpdateEliteConnection(False)

    End Sub

    ''' <summary>
    ''' True once the CIBClient entry has been registered, which happens only under the licence
    ''' conditions in Initialize or ReInitSecurity.
    ''' </summary>
    Private Function HasAPIBroker() As Boolean _
     Implements IBrokerManager.HasAPIBroker

        If mcolBrokers Is Nothing Then Return False
        If Not mcolBrokers.ContainsClient("Interactive Brokers") Then Return False
        Return True

    End Function

    Private Function HasGXTrader() As Boolean _
     Implements IBrokerManager.HasGXTrader

        If goSecurity Is Nothing Then Return False
        If goSecurity.AuthorizedGXTrader = False Then Return False
        Return True

    End Function

    ''' <summary>
    ''' Shutdown and IDisposable.Dispose share one teardown path.
    ''' </summary>
    Private Sub Shutdown() Implements IBrokerManager.Shutdown
        Dispose()
    End Sub

    ''' <summary>
    ''' Collects account names from the "Paper" and "SimulationMode" clients, connecting each one if
    ''' needed and disconnecting it again unless its name matches the default client's. Lab accounts
    ''' get a " (Lab Mode)" suffix so GetSimulationOrdersFromPortfolio can route them back. Example:
    ''' Paper accounts {"Main"} and lab accounts {"Test"} give {"Main", "Test (Lab Mode)"} and
    ''' return 2. With no default client set, both clients stay connected.
    ''' </summary>
    Private Function GetSimulationAccounts(ByRef asAccountNames() As String) As Integer _
     Implements IBrokerManager.GetSimulationAccounts

        Dim oPaperBroker As IBrokerClient
        Dim oSimModeBroker As IBrokerClient
        Dim asPaperNames() As String
        Dim asSimModeNames() As String
        Dim nIndex As Integer
        Dim nCount As Integer

        oPaperBroker = mcolBrokers.Client("Paper")
        oSimModeBroker = mcolBrokers.Client("SimulationMode")

        If oPaperBroker.Connected = False Then oPaperBroker.Connect("", "", "", "", 0, 0, 0, 0.0!, "", "", "")

        oPaperBroker.AccountCollection.GetAccountNames(asPaperNames)
        If moDefaultClient IsNot Nothing AndAlso _
           StrComp(moDefaultClient.Name, oPaperBroker.Name, vbTextCompare) <> 0 Then
            oPaperBroker.Disconnect()
        End If

        If oSimModeBroker.Connected = False Then oSimModeBroker.Connect("", "", "", "", 0, 0, 0, 0.0!, "", "", "")
        oSimModeBroker.AccountCollection.GetAccountNames(asSimModeNames)
        If moDefaultClient IsNot Nothing AndAlso _
           StrComp(moDefaultClient.Name, oSimModeBroker.Name, vbTextCompare) <> 0 Then
            oSimModeBroker.Disconnect()
        End If

        ' Paper names come first, then lab names; the array grows one slot per name, and the count
        ' returned equals its length.
        If Not asPaperNames Is Nothing AndAlso _
           asPaperNames.Length > 0 Then
            For nIndex = 0 To asPaperNames.Length - 1
                ReDim Preserve asAccountNames(nCount)
                asAccountNames(nCount) = asPaperNames(nIndex)
                nCount = nCount + 1
            Next
        End If

        If Not asSimModeNames Is Nothing AndAlso _
           asSimModeNames.Length > 0 Then
            For nIndex = 0 To asSimModeNames.Length - 1
                ReDim Preserve asAccountNames(nCount)
                asAccountNames(nCount) = asSimModeNames(nIndex) & " (Lab Mode)"
                nCount = nCount + 1
            Next
        End If

        Return nCount

    End Function

    ''' <summary>
    ''' Reverses the suffix added by GetSimulationAccounts. "Test (Lab Mode)" reads account "Test"
    ''' from the "SimulationMode" client; any other name reads from the "Paper" client. The client
    ''' is connected if needed and disconnected afterwards unless its name matches the default
    ''' client's.
    ''' </summary>
    Private Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, _
                                                      ByRef aoOrders() As CEquityOrder) As Integer _
     Implements IBrokerManager.GetSimulationOrdersFromPortfolio

        Dim oBroker As IBrokerClient
        Dim oReporting As CReporting
        Dim nCount As Integer

        ' InStr is case-insensitive here under Option Compare Text.
        If InStr(sAccountName, " (Lab Mode)") > 0 Then
            oBroker = mcolBrokers.Client("SimulationMode")
            sAccountName = Replace(sAccountName, " (Lab Mode)", "")
        Else
            oBroker = mcolBrokers.Client("Paper")
        End If

        If oBroker.Connected = False Then oBroker.Connect("", "", "", "", 0, 0, 0, 0.0!, "", "", "")
        oReporting = New CReporting(oBroker)

        nCount = oReporting.GetSimulationOrders(sAccountName, aoOrders)

        oReporting.Dispose()

        If moDefaultClient IsNot Nothing AndAlso _
           StrComp(moDefaultClient.Name, oBroker.Name, vbTextCompare) <> 0 Then
            oBroker.Disconnect()
        End If

        Return nCount

    End Function

    ''' <summary>
    ''' This and the chart and mouse members below all go through CurrentTradePlanManager, so they
    ''' follow the program mode and do nothing after Dispose. With no manager this function returns
    ''' 0.
    ''' </summary>
    Private Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer _
     Implements IBrokerManager.ChevronAreaWidth

        Dim oTPLMgr As ITradePlanManager

        oTPLMgr = CurrentTradePlanManager()

        If oTPLMgr IsNot Nothing Then Return oTPLMgr.ChevronAreaWidth(sChartID, oPicture, oDP)

    End Function

    ''' <summary>
    ''' Drawing into buffers happens only when a manager is available for the current mode.
    ''' </summary>
    Private Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String) _
     Implements IBrokerManager.DrawIntoBuffers

        Dim oTPLMgr As ITradePlanManager

        oTPLMgr = CurrentTradePlanManager()

        If oTPLMgr IsNot Nothing Then oTPLMgr.DrawIntoBuffers(oDP, oPlot, sChartID)

    End Sub

    ''' <summary>
    ''' Paints the buffered plot for the chart through the current manager, if there is one.
    ''' </summary>
    Private Sub DrawBuffers(ByVal sChartID As String) _
     Implements IBrokerManager.DrawBuffers

        Dim oTPLMgr As ITradePlanManager

        oTPLMgr = CurrentTradePlanManager()

        If oTPLMgr IsNot Nothing Then oTPLMgr.DrawBuffers(sChartID)

    End Sub

    Private Sub DestroyPlot(ByVal sChartID As String) _
     Implements IBrokerManager.DestroyPlot

        Dim oTPLMgr As ITradePlanManager

        ' A Nothing chart ID returns before any manager is looked up.
        If sChartID Is Nothing Then Exit Sub

        oTPLMgr = CurrentTradePlanManager()

        If oTPLMgr IsNot Nothing Then
            oTPLMgr.DestroyPlot(sChartID)
        End If

    End Sub

    ''' <summary>
    ''' Forwards to the chart's graph object and returns its result; returns False when there is no
    ''' manager or no graph object for sChartID.
    ''' </summary>
    Private Function MouseMove(ByVal nButton As enuMouseButtons, _
                               ByVal nShift As enuKeyMasks, _
                               ByVal fX As Single, _
                               ByVal fY As Single, _
                               ByVal fOri_X As Single, _
                               ByVal fOri_Y As Single, _
                               ByVal fWidth As Single, _
                               ByVal fHeight As Single, _
                               ByVal sChartID As String) As Boolean _
     Implements IBrokerManager.MouseMove

        Dim oTPLMgr As ITradePlanManager
        Dim oGraphObj As CGraphBase

        oTPLMgr = CurrentTradePlanManager()

        If oTPLMgr IsNot Nothing Then

            oGraphObj = oTPLMgr.GraphObject(sChartID)

            If oGraphObj IsNot Nothing Then
                Return oGraphObj.MouseMove(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns the graph object's result. When the graph objects do not take the click (False), the
    ''' quick trade panel is updated from that chart's data object instead.
    ''' </summary>
    Private Function MouseDown(ByVal nButton As enuMouseButtons, _
                               ByVal nShift As enuKeyMasks, _
                               ByVal fX As Single, _
                               ByVal fY As Single, _
                               ByVal fOri_X As Single, _
                               ByVal fOri_Y As Single, _
                               ByVal fWidth As Single, _
                               ByVal fHeight As Single, _
                               ByVal sChartID As String) As Boolean _
     Implements IBrokerManager.MouseDown

        Dim oTPLMgr As ITradePlanManager
        Dim oGraphObj As CGraphBase
        Dim bRet As Boolean

        oTPLMgr = CurrentTradePlanManager()

        If oTPLMgr IsNot Nothing Then

            oGraphObj = oTPLMgr.GraphObject(sChartID)

            If oGraphObj IsNot Nothing Then

                bRet = oGraphObj.MouseDown(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)

                ' Update quick trade panel if mouse hasn't penetrate the graph objects.
                If Not bRet Then
                    oTPLMgr.UpdateQuickTrade(oGraphObj.DataObject)
                End If

            End If

        End If

        Return bRet

    End Function

    ''' <summary>
    ''' Forwards to the chart's graph object and returns its result; returns False when there is no
    ''' manager or no graph object for sChartID.
    ''' </summary>
    Private Function MouseUp(ByVal nButton As enuMouseButtons, _
                             ByVal nShift As enuKeyMasks, _
                             ByVal fX As Single, _
                             ByVal fY As Single, _
                             ByVal fOri_X As Single, _
                             ByVal fOri_Y As Single, _
                             ByVal fWidth As Single, _
                             ByVal fHeight As Single, _
                             ByVal sChartID As String) As Boolean _
     Implements IBrokerManager.MouseUp

        Dim oTPLMgr As ITradePlanManager
        Dim oGraphObj As CGraphBase

        oTPLMgr = CurrentTradePlanManager()

        If oTPLMgr IsNot Nothing Then

            oGraphObj = oTPLMgr.GraphObject(sChartID)

            If oGraphObj IsNot Nothing Then
                Return oGraphObj.MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
            End If

        End If

    End Function

    ''' <summary>
    ''' Runs the same check as the automatic updates, but with bUIEvent True, so explanations appear
    ''' in message boxes. Returns the server's connection state afterwards.
    ''' </summary>
    Private Function ConnectToElite() As Boolean Implements IBrokerManager.ConnectToElite

        Return UpdateEliteConnection(True)

    End Function

#Region " Properties "

    Private ReadOnly Property AlertManager() As IAlertManager _
     Implements IBrokerManager.AlertManager
        Get
            Return moAlertManager
        End Get
    End Property

    ''' <summary>
    ''' The trade plan manager created in Initialize; it does not depend on the mode or the default
    ''' client.
    ''' </summary>
    Private ReadOnly Property GlobalTradePlanManager() As ITradePlanManager _
     Implements IBrokerManager.GlobalTradePlanManager
        Get
            Return moDefaultTradePlanMgr
        End Get
    End Property

    ''' <summary>
    ''' The fulcrum manager of CurrentTradePlanManager(True): Nothing when no connected client is
    ''' available in normal mode.
    ''' </summary>
    Private ReadOnly Property GlobalFulcrumManager() As IFulcrumManager Implements IBrokerManager.GlobalFulcrumManager
        Get
            ' Passing True means normal mode with no connected client yields Nothing, not the
            ' global manager.
            Dim oTPLMgr As ITradePlanManager = CurrentTradePlanManager(True)
            If oTPLMgr IsNot Nothing Then Return oTPLMgr.FulcrumManager
        End Get
    End Property

    ''' <summary>
    ''' Unlike GlobalTradePlanManager, this follows the mode and the default client, and is Nothing
    ''' in normal mode when no client is connected.
    ''' </summary>
    Private ReadOnly Property TradePlanManager() As ITradePlanManager _
     Implements IBrokerManager.TradePlanManager
        Get
            Return CurrentTradePlanManager(True)
        End Get
    End Property

    Private ReadOnly Property GameControl() As IGameControl Implements IBrokerManager.GameControl
        Get
            Return moGameControl
        End Get
    End Property

    Private ReadOnly Property LabControl() As ILabControl Implements IBrokerManager.LabControl
        Get
            Return moLabControl
        End Get
    End Property

    Private ReadOnly Property DataManager() As IDataManager Implements IBrokerManager.DataManager
        Get
            Return moDataManager
        End Get
    End Property

    Private ReadOnly Property AnalyzeManager() As IAnalyzeManager Implements IBrokerManager.AnalyzeManager
        Get
            Return moAnalyzeManager
        End Get
    End Property

    Private ReadOnly Property OTUtility() As IOTUtility Implements IBrokerManager.OTUtility
        Get
            Return moOTUtility
        End Get
    End Property

    Private ReadOnly Property BrokerClients() As IBrokerClientCollection _
     Implements IBrokerManager.BrokerClients
        Get
            Return mcolBrokers
        End Get
    End Property

    ''' <summary>
    ''' The mode-aware client: the game or lab control's client in those modes, otherwise
    ''' moDefaultClient, which may be Nothing or disconnected. It returns Nothing before Initialize
    ''' has created moOTUtility.
    ''' </summary>
    Private ReadOnly Property DefaultBroker() As IBrokerClient Implements IBrokerManager.DefaultBroker
        Get

            If moOTUtility Is Nothing Then Return Nothing

            Select Case moOTUtility.Mode
                Case enuMode.game : Return moGameControl.Client
                Case enuMode.Lab : Return moLabControl.Client
                Case Else : Return moDefaultClient
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Exposed as Object, so callers must cast it back to the DAO database type.
    ''' </summary>
    Private ReadOnly Property BrokerageDB() As Object _
     Implements IBrokerManager.BrokerageDB
        Get
            Return moBrokerageDB
        End Get
    End Property

    Private ReadOnly Property PortfolioDateUpdated() As Date _
     Implements IBrokerManager.PortfolioDateUpdated
        Get
            Dim oIni As CIni
            Dim dReturn As Date

            oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

            ' Reads the stamp written by UpdatePortfolio, falling back to the fixed default given
            ' here when none has been saved.
            dReturn = oIni.LoadData(INI_SECTION_LOG, _
                                    INI_ITEM_PORTFOLIO_UPDATED, _
                                    #1/1/1998#)

            oIni.Dispose()

            Return dReturn

        End Get
    End Property

    Private ReadOnly Property EliteConnected() As Boolean Implements IBrokerManager.EliteConnected
        Get

            ' Also False before Initialize or after Dispose, when the server field is Nothing.
            If moSWLiveTradeServer Is Nothing OrElse moSWLiveTradeServer.Connected = False Then Return False

            Return True
        End Get
    End Property

#End Region ' Properties

#End Region ' Interface VTBase80.IBrokerManager

#Region " Interface VTBase80.IBrokerEventsNotify "

    ''' <summary>
    ''' Status text and log lines are skipped for any name containing "Paper" in any letter case,
    ''' such as "Paper" and "Paper-GameMode"; "Simulation" is still reported. moOTUtility is told in
    ''' every case, including for a Nothing name.
    ''' </summary>
    Private Sub OnConnect(ByVal sBroker As String) _
     Implements IBrokerEventsNotify.OnConnect

        If sBroker IsNot Nothing Then
            If InStr(sBroker, "Paper", vbTextCompare) <= 0 Then
                goProcess.ProcessMajor = TL("Connection made to '%1'.", sBroker)
                CLogUtils.LogIt(String.Format("{0}: Connection established.", sBroker), CLogUtils.enuLogFrequency.CriticalInfo)
            End If
        End If

        moOTUtility.OnConnect(sBroker)

    End Sub

    ''' <summary>
    ''' Besides passing the event on, this refreshes charts and re-checks the trade server for
    ''' licensed users. If the disconnected client was the default, UpdateEliteConnection finds no
    ''' enabled accounts and disconnects a connected server.
    ''' </summary>
    Private Sub OnDisconnect(ByVal sBroker As String) _
     Implements IBrokerEventsNotify.OnDisconnect

        If sBroker IsNot Nothing Then
            If InStr(sBroker, "Paper", vbTextCompare) <= 0 Then
                goProcess.ProcessMajor = TL("Disconnected from '%1'.", sBroker)
                CLogUtils.LogIt(String.Format("{0}: Disconnected.", sBroker), CLogUtils.enuLogFrequency.CriticalInfo)
            End If
        End If

        moOTUtility.OnDisconnect(sBroker)

        moOTUtility.RefreshCharts()

        UpdateEliteConnection(False)

    End Sub

    Private Sub OnLogon(ByVal sBroker As String, _
                        ByVal bSucceeded As Boolean) _
     Implements IBrokerEventsNotify.OnLogon

        ' Same Paper filter as OnConnect but without a Nothing check; InStr returns 0 for a
        ' Nothing name, so such a logon is reported.
        If InStr(sBroker, "Paper", vbTextCompare) <= 0 Then
            If bSucceeded = True Then
                goProcess.ProcessMajor = TL("Successful login made to '%1'.", sBroker)
                CLogUtils.LogIt(String.Format("{0}: Successful login.", sBroker), CLogUtils.enuLogFrequency.CriticalInfo)
            Else
                goProcess.ProcessMajor = TL("Unsuccessful login made to '%1'.", sBroker)
                CLogUtils.LogIt(String.Format("{0}: Unsuccessful login.", sBroker), CLogUtils.enuLogFrequency.CriticalInfo)
            End If
        End If

        ' Charts are refreshed after every logon result, successful or not.
        moOTUtility.OnLogon(sBroker, bSucceeded)
        moOTUtility.RefreshCharts()

    End Sub

    Private Sub QuotesOnLogon(ByVal sBroker As String, _
                              ByVal bSucceeded As Boolean) _
     Implements IBrokerEventsNotify.QuotesOnLogon

        ' Quote-server events are reported for every broker name, paper-based or not.
        If bSucceeded = True Then
            goProcess.ProcessMajor = TL("Successful login made to the '%1' Quotes Server.", sBroker)
            CLogUtils.LogIt(String.Format("{0}: Successful login to quotes server.", sBroker), CLogUtils.enuLogFrequency.CriticalInfo)
        Else
            goProcess.ProcessMajor = TL("Unsuccessful login made to the '%1' Quotes Server.", sBroker)
            CLogUtils.LogIt(String.Format("{0}: Unsuccessful login to quotes server.", sBroker), CLogUtils.enuLogFrequency.CriticalInfo)
        End If

        moOTUtility.QuotesOnLogon(sBroker, bSucceeded)

    End Sub

    Private Sub QuotesOnConnect(ByVal sBroker As String) _
     Implements IBrokerEventsNotify.QuotesOnConnect

        goProcess.ProcessMajor = TL("Connection made to the '%1' Quote Server.", sBroker)
        CLogUtils.LogIt(String.Format("{0}: Connection made to quotes server.", sBroker), CLogUtils.enuLogFrequency.CriticalInfo)

        moOTUtility.QuotesOnConnect(sBroker)

    End Sub

    Private Sub QuotesOnDisconnect(ByVal sBroker As String) _
     Implements IBrokerEventsNotify.QuotesOnDisconnect

        goProcess.ProcessMajor = TL("Disconnected from the '%1' Quote Server.", sBroker)
        CLogUtils.LogIt(String.Format("{0}: Disconnection to quotes server.", sBroker), CLogUtils.enuLogFrequency.CriticalInfo)

        moOTUtility.QuotesOnDisconnect(sBroker)

    End Sub

    Private ReadOnly Property Name() As String _
     Implements IBrokerEventsNotify.Name
        Get
            ' The same identity string is returned for each notify interface this class
            ' implements.
            Return "CBrokerManager"
        End Get
    End Property

#End Region ' Interface VTBase80.IBrokerEvents

#Region " Interface VTBase80.IAccountEventsNotify "

    Private Sub AccountAdded(ByVal oAccount As IAccount) _
     Implements IAccountEventsNotify.AccountAdded
        ' Account events are only logged here, except that a removal also refreshes charts and an
        ' update also refreshes the trade throttle.
        CLogUtils.LogIt(String.Format("Account has been added (Name: {0}, Cash: {1}, Equity: {2}, Buying Power: {3}, Margin: {4}).", _
                                      oAccount.AccountName, _
                                      oAccount.CurrentCash, _
                                      oAccount.CurrentEquity, _
                                      oAccount.CurrentBP, _
                                      oAccount.Margin), CLogUtils.enuLogFrequency.CriticalInfo)
    End Sub

    Private Sub AccountChanged(ByVal oAccount As IAccount) _
     Implements IAccountEventsNotify.AccountChanged
        CLogUtils.LogIt(String.Format("Account has been changed (Name: {0}, Cash: {1}, Equity: {2}, Buying Power: {3}, Margin: {4}).", _
                                      oAccount.AccountName, _
                                      oAccount.CurrentCash, _
                                      oAccount.CurrentEquity, _
                                      oAccount.CurrentBP, _
                                      oAccount.Margin), CLogUtils.enuLogFrequency.CriticalInfo)

    End Sub

    Private Sub AccountDefaultChanged(ByVal oAccount As IAccount) _
     Implements IAccountEventsNotify.AccountDefaultChanged

        CLogUtils.LogIt(String.Format("Default account has been changed (Name: {0}, Cash: {1}, Equity: {2}, Buying Power: {3}, Margin: {4}).", _
                                      oAccount.AccountName, _
                                      oAccount.CurrentCash, _
                                      oAccount.CurrentEquity, _
                                      oAccount.CurrentBP, _
                                      oAccount.Margin), CLogUtils.enuLogFrequency.CriticalInfo)

    End Sub

    Private Sub AccountRemoved(ByVal oAccount As IAccount) _
     Implements IAccountEventsNotify.AccountRemoved

        CLogUtils.LogIt(String.Format("Account has been removed (Name: {0}, Cash: {1}, Equity: {2}, Buying Power: {3}, Margin: {4}).", _
                                      oAccount.AccountName, _
                                      oAccount.CurrentCash, _
                                      oAccount.CurrentEquity, _
                                      oAccount.CurrentBP, _
                                      oAccount.Margin), CLogUtils.enuLogFrequency.CriticalInfo)

        moOTUtility.RefreshCharts()

    End Sub

    Private Sub AccountUpdated(ByVal oAccount As IAccount) _
     Implements IAccountEventsNotify.AccountUpdated

        Dim oTPLMgr As ITradePlanManager

        CLogUtils.LogIt(String.Format("Account has been updated (Name: {0}, Cash: {1}, Equity: {2}, Buying Power: {3}, Margin: {4}).", _
                                      oAccount.AccountName, _
                                      oAccount.CurrentCash, _
                                      oAccount.CurrentEquity, _
                                      oAccount.CurrentBP, _
                                      oAccount.Margin), CLogUtils.enuLogFrequency.CriticalInfo)

        ' Goes through the global goBrokerManager's TradePlanManager; when that is Nothing, the
        ' handler ends after logging.
        oTPLMgr = goBrokerManager.TradePlanManager
        If oTPLMgr Is Nothing Then Exit Sub
        oTPLMgr.RefreshTradeThrottle()

    End Sub

    Private ReadOnly Property AccountEventsNotifyName() As String _
     Implements IAccountEventsNotify.Name
        Get
            Return "CBrokerManager"
        End Get
    End Property

#End Region ' Interface VTBase80.IAccountEventsNotify

#Region " Interface VTBase80.IOrderEventsNotify "

    Private ReadOnly Property OrderEventsNotifyName() As String _
     Implements IOrderEventsNotify.Name
        Get
            Return "CBrokerManager"
        End Get
    End Property

    Private Sub OrderAcknowledged(ByVal oOrder As IOrder) _
     Implements IOrderEventsNotify.OrderAcknowledged
        ' Order events are logged with a shared field layout; COrderUtils turns the event, type
        ' and time-in-force values into text.
        CLogUtils.LogIt(String.Format("{0}, {1}: Order Acknowledged: {2}, Order Number: {3}, Quantity: {4}, Order Event: {5}, Order Type: {6}, Order TIF: {7}, Order Token: {8})", _
                                      oOrder.Symbol, oOrder.Exchange, oOrder.AccountName, oOrder.OrderNumber, _
                                      oOrder.Quantity, COrderUtils.OrderEventToString(oOrder.OrderEvent), COrderUtils.OrderTypeToString(oOrder.OrderType), _
                                      COrderUtils.OrderTIFToString(oOrder.TimeInForce), oOrder.Token), CLogUtils.enuLogFrequency.CriticalInfo)
    End Sub

    ''' <summary>
    ''' No action is taken for this event.
    ''' </summary>
    Private Sub OrderExecuting(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuting

    End Sub

    Private Sub OrderExecuted(ByVal oOrder As IOrder) _
     Implements IOrderEventsNotify.OrderExecuted
        CLogUtils.LogIt(String.Format("{0}, {1}: Order Executed: {2}, Order Number: {3}, Quantity: {4}, Order Event: {5}, Order Type: {6}, Order TIF: {7}, Order Token: {8})", _
                                      oOrder.Symbol, oOrder.Exchange, oOrder.AccountName, oOrder.OrderNumber, _
                                      oOrder.Quantity, COrderUtils.OrderEventToString(oOrder.OrderEvent), COrderUtils.OrderTypeToString(oOrder.OrderType), _
                                      COrderUtils.OrderTIFToString(oOrder.TimeInForce), oOrder.Token), CLogUtils.enuLogFrequency.CriticalInfo)
    End Sub

    Private Sub OrderReplacePlaced(ByVal oOrder As IOrder) _
     Implements IOrderEventsNotify.OrderReplacePlaced
        CLogUtils.LogIt(String.Format("{0}, {1}: Order Replaced Placed: {2}, Order Number: {3}, Quantity: {4}, Order Event: {5}, Order Type: {6}, Order TIF: {7}, Order Token: {8})", _
                                      oOrder.Symbol, oOrder.Exchange, oOrder.AccountName, oOrder.OrderNumber, _
                                      oOrder.Quantity, COrderUtils.OrderEventToString(oOrder.OrderEvent), COrderUtils.OrderTypeToString(oOrder.OrderType), _
                                      COrderUtils.OrderTIFToString(oOrder.TimeInForce), oOrder.Token), CLogUtils.enuLogFrequency.CriticalInfo)
    End Sub

    Private Sub OrderReplaceRejected(ByVal oOrder As IOrder) _
     Implements IOrderEventsNotify.OrderReplaceRejected
        CLogUtils.LogIt(String.Format("{0}, {1}: Order Rejected: {2}, Order Number: {3}, Quantity: {4}, Order Event: {5}, Order Type: {6}, Order TIF: {7}, Order Token: {8})", _
                                      oOrder.Symbol, oOrder.Exchange, oOrder.AccountName, oOrder.OrderNumber, _
                                      oOrder.Quantity, COrderUtils.OrderEventToString(oOrder.OrderEvent), COrderUtils.OrderTypeToString(oOrder.OrderType), _
                                      COrderUtils.OrderTIFToString(oOrder.TimeInForce), oOrder.Token), CLogUtils.enuLogFrequency.CriticalInfo)
    End Sub

    Private Sub OrderRemoved(ByVal oOrder As IOrder) _
     Implements IOrderEventsNotify.OrderRemoved
        CLogUtils.LogIt(String.Format("{0}, {1}: Order Removed: {2}, Order Number: {3}, Quantity: {4}, Order Event: {5}, Order Type: {6}, Order TIF: {7}, Order Token: {8})", _
                                      oOrder.Symbol, oOrder.Exchange, oOrder.AccountName, oOrder.OrderNumber, _
                                      oOrder.Quantity, COrderUtils.OrderEventToString(oOrder.OrderEvent), COrderUtils.OrderTypeToString(oOrder.OrderType), _
                                      COrderUtils.OrderTIFToString(oOrder.TimeInForce), oOrder.Token), CLogUtils.enuLogFrequency.CriticalInfo)
    End Sub

    Private Sub OrderSubmitted(ByVal oOrder As IOrder) _
     Implements IOrderEventsNotify.OrderSubmitted
        CLogUtils.LogIt(String.Format("{0}, {1}: Order Submitted (Account Name: {2}, Order Number: {3}, Quantity: {4}, Order Event: {5}, Order Type: {6}, Order TIF: {7}, Order Token: {8})", _
                                      oOrder.Symbol, oOrder.Exchange, oOrder.AccountName, oOrder.OrderNumber, _
                                      oOrder.Quantity, COrderUtils.OrderEventToString(oOrder.OrderEvent), COrderUtils.OrderTypeToString(oOrder.OrderType), _
                                      COrderUtils.OrderTIFToString(oOrder.TimeInForce), oOrder.Token), CLogUtils.enuLogFrequency.CriticalInfo)
    End Sub

    ''' <summary>
    ''' No action is taken for a submission error; sError is not logged here.
    ''' </summary>
    Private Sub OrderSubmissionError(ByVal oOrder As IOrder, _
                                     ByVal sError As String) _
     Implements IOrderEventsNotify.OrderSubmissionError

    End Sub

    Private Sub OrderHistoryAdded(ByVal oOrder As IOrder) _
     Implements IOrderEventsNotify.OrderHistoryAdded
        CLogUtils.LogIt(String.Format("{0}, {1}: Order History Added (Account Name: {2}, Order Number: {3}, Quantity: {4}, Order Event: {5}, Order Type: {6}, Order TIF: {7}, Order Token: {8})", _
                                      oOrder.Symbol, oOrder.Exchange, oOrder.AccountName, oOrder.OrderNumber, _
                                      oOrder.Quantity, COrderUtils.OrderEventToString(oOrder.OrderEvent), COrderUtils.OrderTypeToString(oOrder.OrderType), _
                                      COrderUtils.OrderTIFToString(oOrder.TimeInForce), oOrder.Token), CLogUtils.enuLogFrequency.CriticalInfo)
    End Sub

    Private Sub OrderHistoryRemoved(ByVal oOrder As IOrder) _
     Implements IOrderEventsNotify.OrderHistoryRemoved
        CLogUtils.LogIt(String.Format("{0}, {1}: Order History Removed (Account Name: {2}, Order Number: {3}, Quantity: {4}, Order Event: {5}, Order Type: {6}, Order TIF: {7}, Order Token: {8})", _
                                      oOrder.Symbol, oOrder.Exchange, oOrder.AccountName, oOrder.OrderNumber, _
                                      oOrder.Quantity, COrderUtils.OrderEventToString(oOrder.OrderEvent), COrderUtils.OrderTypeToString(oOrder.OrderType), _
                                      COrderUtils.OrderTIFToString(oOrder.TimeInForce), oOrder.Token), CLogUtils.enuLogFrequency.CriticalInfo)

    End Sub

#End Region ' Interface VTBase80.IOrderEvents

#Region " Interface VTBase80.IPositionEvents "

    Private ReadOnly Property PositionEventsNotifyName() As String _
     Implements IPositionEventsNotify.Name
        Get
            Return "CBrokerManager"
        End Get
    End Property

    Private Sub PositionAdded(ByVal oPosition As IPosition) _
     Implements IPositionEventsNotify.PositionAdded
        ' Position events are only logged, with quantities, prices, dates and realized profit for
        ' the account.
        CLogUtils.LogIt(String.Format("{0}, {1}: Position Added (Account Name: {2}, Aggregate Quantity: {3}, Closeable Quantity: {4}, Pending Buy Quantity: {5}, Pending Sell Quantity: {6}, Entry Price: {7}, Exit Price: {8}, Entry Date: {9}, Exit Date: {10}, Realized PL: {11}).", _
                                      oPosition.Symbol, oPosition.Exchange, oPosition.AccountName, oPosition.AggregateQuantity, _
                                      oPosition.CloseableQuantity, oPosition.PendingBuyQuantity, oPosition.PendingSellQuantity, _
                                      oPosition.EntryPrice, oPosition.ExitPrice, oPosition.EntryDate, oPosition.ExitDate, _
                                      oPosition.RealizedPL), CLogUtils.enuLogFrequency.CriticalInfo)
    End Sub

    Private Sub PositionRemoved(ByVal oPosition As IPosition) _
     Implements IPositionEventsNotify.PositionRemoved
        CLogUtils.LogIt(String.Format("{0}, {1}: Position Removed (Account Name: {2}, Aggregate Quantity: {3}, Closeable Quantity: {4}, Pending Buy Quantity: {5}, Pending Sell Quantity: {6}, Entry Price: {7}, Exit Price: {8}, Entry Date: {9}, Exit Date: {10}, Realized PL: {11}).", _
                                      oPosition.Symbol, oPosition.Exchange, oPosition.AccountName, oPosition.AggregateQuantity, _
                                      oPosition.CloseableQuantity, oPosition.PendingBuyQuantity, oPosition.PendingSellQuantity, _
                                      oPosition.EntryPrice, oPosition.ExitPrice, oPosition.EntryDate, oPosition.ExitDate, _
                                      oPosition.RealizedPL), CLogUtils.enuLogFrequency.CriticalInfo)
    End Sub

    Private Sub PositionUpdated(ByVal oPosition As IPosition) _
     Implements IPositionEventsNotify.PositionUpdated
        CLogUtils.LogIt(String.Format("{0}, {1}: Position Updated (Account Name: {2}, Aggregate Quantity: {3}, Closeable Quantity: {4}, Pending Buy Quantity: {5}, Pending Sell Quantity: {6}, Entry Price: {7}, Exit Price: {8}, Entry Date: {9}, Exit Date: {10}, Realized PL: {11}).", _
                                      oPosition.Symbol, oPosition.Exchange, oPosition.AccountName, oPosition.AggregateQuantity, _
                                      oPosition.CloseableQuantity, oPosition.PendingBuyQuantity, oPosition.PendingSellQuantity, _
                                      oPosition.EntryPrice, oPosition.ExitPrice, oPosition.EntryDate, oPosition.ExitDate, _
                                      oPosition.RealizedPL), CLogUtils.enuLogFrequency.CriticalInfo)
    End Sub

    Private Sub PositionHistoryAdded(ByVal oPosition As IPosition) _
     Implements IPositionEventsNotify.PositionHistoryAdded
        CLogUtils.LogIt(String.Format("{0}, {1}: Position History Added (Account Name: {2}, Aggregate Quantity: {3}, Closeable Quantity: {4}, Pending Buy Quantity: {5}, Pending Sell Quantity: {6}, Entry Price: {7}, Exit Price: {8}, Entry Date: {9}, Exit Date: {10}, Realized PL: {11}).", _
                                      oPosition.Symbol, oPosition.Exchange, oPosition.AccountName, oPosition.AggregateQuantity, _
                                      oPosition.CloseableQuantity, oPosition.PendingBuyQuantity, oPosition.PendingSellQuantity, _
                                      oPosition.EntryPrice, oPosition.ExitPrice, oPosition.EntryDate, oPosition.ExitDate, _
                                      oPosition.RealizedPL), CLogUtils.enuLogFrequency.CriticalInfo)

    End Sub

    Private Sub PositionHistoryRemoved(ByVal oPosition As IPosition) _
     Implements IPositionEventsNotify.PositionHistoryRemoved
        CLogUtils.LogIt(String.Format("{0}, {1}: Position History Removed (Account Name: {2}, Aggregate Quantity: {3}, Closeable Quantity: {4}, Pending Buy Quantity: {5}, Pending Sell Quantity: {6}, Entry Price: {7}, Exit Price: {8}, Entry Date: {9}, Exit Date: {10}, Realized PL: {11}).", _
                                      oPosition.Symbol, oPosition.Exchange, oPosition.AccountName, oPosition.AggregateQuantity, _
                                      oPosition.CloseableQuantity, oPosition.PendingBuyQuantity, oPosition.PendingSellQuantity, _
                                      oPosition.EntryPrice, oPosition.ExitPrice, oPosition.EntryDate, oPosition.ExitDate, _
                                      oPosition.RealizedPL), CLogUtils.enuLogFrequency.CriticalInfo)

    End Sub

    Private Sub PositionHistoryUpdated(ByVal oPosition As IPosition) _
     Implements IPositionEventsNotify.PositionHistoryUpdated
        CLogUtils.LogIt(String.Format("{0}, {1}: Position History Updated (Account Name: {2}, Aggregate Quantity: {3}, Closeable Quantity: {4}, Pending Buy Quantity: {5}, Pending Sell Quantity: {6}, Entry Price: {7}, Exit Price: {8}, Entry Date: {9}, Exit Date: {10}, Realized PL: {11}).", _
                                      oPosition.Symbol, oPosition.Exchange, oPosition.AccountName, oPosition.AggregateQuantity, _
                                      oPosition.CloseableQuantity, oPosition.PendingBuyQuantity, oPosition.PendingSellQuantity, _
                                      oPosition.EntryPrice, oPosition.ExitPrice, oPosition.EntryDate, oPosition.ExitDate, _
                                      oPosition.RealizedPL), CLogUtils.enuLogFrequency.CriticalInfo)

    End Sub

#End Region ' Interface VTBase80.IPositionEvents

#Region " Interface VTBase80.IOTVBAScriptNotify "

    Private Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, _
                                 ByRef asProgID() As String) _
     Implements IOTVBAScriptNotify.VBAScriptChanged

        Dim nType As enumVBAScriptType

        ' Only the first trade-plan entry in anType is acted on. If a connected default client
        ' exists, its trade plan manager reloads its SDK collections and the method returns;
        ' otherwise the loop stops. Other script types are skipped.
        For Each nType In anType
            If nType = enumVBAScriptType.enumVBAScriptType_TradePlan Then
                If moDefaultClient Is Nothing OrElse _
                   moDefaultClient.Connected = False Then Exit For

                ' A connected client whose TradePlanManager is Nothing still ends the method
                ' without a refresh.
                If moDefaultClient.TradePlanManager IsNot Nothing Then
                    moDefaultClient.TradePlanManager.UpdateSDKCollections()
                End If

                Exit Sub

            End If
        Next

    End Sub

    ''' <summary>
    ''' No further work is done after the last change notification.
    ''' </summary>
    Private Sub VBAScriptChangedFinalCall() Implements IOTVBAScriptNotify.VBAScriptChangedFinalCall
        ' NOP
    End Sub

    Private Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, _
                                 ByVal sProgId As String) Implements IOTVBAScriptNotify.VBAScriptDeleted

        ' Deleting a trade-plan script refreshes the SDK collections of the connected default
        ' client; other script types are ignored.
        If nType = enumVBAScriptType.enumVBAScriptType_TradePlan Then
            If moDefaultClient IsNot Nothing AndAlso _
               moDefaultClient.Connected = True Then
                moDefaultClient.TradePlanManager.UpdateSDKCollections()
            End If
        End If

    End Sub

    Private ReadOnly Property VBAScriptNotifyName() As String Implements IOTVBAScriptNotify.VBAScriptNotifyName
        Get
            Return "CBrokerManager"
        End Get
    End Property

    ''' <summary>
    ''' Gets/sets the unique ID used to uniquely identify a 
    ''' VBA Script Notify Object.  This property is set only 
    ''' by the VBA Script Manager.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property VBAScriptNotifyUniqueID() As Integer Implements IOTVBAScriptNotify.VBAScriptNotifyUniqueID
        Get

            ' The exception filter runs before the stack unwinds. When it accepts, the error is
            ' logged with whatever native detail it left in sNativeException, and the getter then
            ' falls through and returns 0.
            Dim sNativeException As String = String.Empty

            Try

                Return mnVBAScriptUniqueID

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeException)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)

            End Try

        End Get
        Set(ByVal nVBAScriptUniqueID As Integer)
            mnVBAScriptUniqueID = nVBAScriptUniqueID
        End Set
    End Property

    ''' <summary>
    ''' Gets the VBA Script Priority used to define the notification priority 
    ''' of VBA Script Change Events.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority Implements IOTVBAScriptNotify.VBAScriptNotifyPriority
        Get
            Return enumNotifyPriority.High
        End Get
    End Property

    ''' <summary>
    ''' Call the delegates to update SDK with latest VBA contents.
    ''' </summary>
    ''' <param name="nType">The type of VBA content that changes.</param>
    ''' <remarks></remarks>
    Public Sub DelegatesUpdated(ByVal nType As enuVBACompileProject) _
     Implements IOTVBAScriptNotify.DelegatesUpdated

        ' Performs the same refresh as the script-change handlers. Errors the native-exception
        ' filter accepts are logged instead of thrown; others propagate.
        Dim sNativeException As String = String.Empty

        Try

            If moDefaultClient IsNot Nothing AndAlso moDefaultClient.Connected = True Then
                moDefaultClient.TradePlanManager.UpdateSDKCollections()
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeException)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)

        End Try

    End Sub

#End Region ' Interface VTBase80.IOTVBAScriptNotify

#Region " Methods "

    ''' <summary>
    ''' Keeps the live trade server in line with the mode-aware default client. It collects the
    ''' client's accounts enabled for the server, then branches. Connected with accounts: update the
    ''' managed accounts. Connected without any: disconnect. Disconnected with some: connect and
    ''' register them. bUIEvent picks message boxes over log lines for explanations. Without the
    ''' licence nothing changes, and the result is the server's state afterwards, not whether this
    ''' call changed it.
    ''' </summary>
    Private Function UpdateEliteConnection(ByVal bUIEvent As Boolean) As Boolean

        Dim colAccounts As New List(Of String)
        Dim oBroker As IBrokerClient
        Dim oIni As CIni
        Dim sTradeServerAddress As String
        Dim sDebugTradeServer As String
        Dim sDalrizaID As String
        Dim sDalrizaPW As String
        Dim bSuccess As Boolean

        If goSecurity.AuthorizedEliteTrader() Then

            oBroker = DefaultBroker()

            ' Accounts are collected only from a connected, non-paper client. For a paper-based
            ' client the method returns False at once, even when the server is connected.
            If oBroker IsNot Nothing AndAlso oBroker.Connected = True Then

                If oBroker.PaperBased = True Then
                    If bUIEvent Then
                        MsgBox(TL("You cannot connect to the Elite Trader Server as the current selected broker '%1' is not supported.", oBroker.Name), MsgBoxStyle.Information, TL("Elite Trader"))
                    Else
                        Log(String.Format("Could not connect to the Elite Trader Server as the current selected broker '{0}' is not supported.", oBroker.Name))
                    End If
                    Return False
                End If

                If oBroker.Connected = False Then
                    If bUIEvent Then
                        MsgBox(TL("You cannot connect to the Elite Trader Server as the current selected broker '%1' is not connected.", oBroker.Name), MsgBoxStyle.Information, TL("Elite Trader"))
                    Else
                        Log(String.Format("Could not connect to the Elite Trader Server as the current selected broker '{0}' is not connected.", oBroker.Name))
                    End If
                    Return False
                End If
                ' Passes the client's Broker key, which GetEnabledEliteAccounts uses both to find
                ' the client and to build its INI section name.
                GetEnabledEliteAccounts(oBroker.Broker, colAccounts)
            End If

            If moSWLiveTradeServer.Connected = True Then

                ' Example: server connected and the client has two enabled accounts, so both are
                ' sent along with the trade IDs of that client's trade plan manager; with zero
                ' accounts the server is disconnected.
                If colAccounts.Count > 0 Then
                    moSWLiveTradeServer.UpdateManagedAccounts(oBroker.Name, colAccounts, oBroker.TradePlanManager.TradeIDs)
                    If bUIEvent Then
                        MsgBox(TL("You are currently connected to the Elite trade server."), MsgBoxStyle.Information, TL("Elite Trader"))
                    End If

                Else
                    moSWLiveTradeServer.Disconnect()

                End If
            Else
                If colAccounts.Count > 0 Then

                    ' A non-empty debug entry in the OT database's INI table overrides the address
                    ' read from the web INI file under AppPath.
                    oIni = New CIni(CDBUtils.OTDBPath, CDBUtils.INITableName)
                    sDebugTradeServer = oIni.LoadData("EliteTradeServer", "Debug", "")
                    oIni.Dispose()

                    If sDebugTradeServer.Length > 0 Then
                        sTradeServerAddress = sDebugTradeServer
                    Else
                        sTradeServerAddress = CIni.LoadStringFromIni(AppPath & CDBUtils.WebINIPath(), "EliteTrader", "TradeServerAddress", "")
                    End If

                    CDBUtils.GetNSLogin(sDalrizaID, sDalrizaPW)

                    ' The login pair and the address must all be non-empty before a connection is
                    ' tried; otherwise only a log line is written, even for a request from the UI.
                    If sDalrizaID.Length > 0 AndAlso _
                       sDalrizaPW.Length > 0 AndAlso _
                       sTradeServerAddress.Length > 0 Then

                        goProcess.ProcessMajor = TL("Connecting to Elite Trader server.")

                        Log(String.Format("Attempting connection to Elite Trade Server ({0}).", sTradeServerAddress))
                        ' The busy cursor is restored in Finally, so it returns to normal even if
                        ' Connect throws. The status text below is cleared only when Connect
                        ' returns.
                        goMouse.Busy()

                        Try
                            bSuccess = moSWLiveTradeServer.Connect(sTradeServerAddress, sDalrizaID, sDalrizaPW)
                            If bSuccess = True Then
                                Log(String.Format("Successfully connected to Elite Trade Server ({0}).", sTradeServerAddress))
                                moSWLiveTradeServer.UpdateManagedAccounts(oBroker.Name, colAccounts, oBroker.TradePlanManager.TradeIDs)
                            Else
                                Log("The connection attempt to the Elite Trader server failed.")
                            End If

                        Finally
                            goMouse.Done()
                        End Try

                        goProcess.ProcessMajor = ""

                    Else

                        Log("Could not connect to Elite Trader Server as the Orbix ID, Password, or Server Address was missing.")
                    End If


                Else
                    Log("Could not connect to Elite Trader Server as there are no enabled accounts.")
                    If bUIEvent Then
                        MsgBox(TL("Could not connect to Elite Trader Server as there are no enabled accounts."), MsgBoxStyle.Information, TL("Elite Trader"))
                    End If
                End If

            End If
        End If

        ' Read after any change, so a failed attempt returns False and an already connected server
        ' that was left alone returns True.
        Return moSWLiveTradeServer.Connected

    End Function

    ''' <summary>
    ''' Appends the name of each account of the named client whose flag is True in the brokerage INI
    ''' table. The section is "TradeProcessor_EliteTrader_" plus the client key, the item is the
    ''' account name, and the default is False. Example: key K with accounts A1 and A2 where only A1
    ''' is flagged adds just "A1". Nothing is added without the licence, for an empty or unknown
    ''' key, or for a disconnected or paper-based client; entries already in the list are kept.
    ''' </summary>
    Private Sub GetEnabledEliteAccounts(ByVal sBroker As String, _
                                        ByRef listAccounts As List(Of String))

        Dim oBroker As IBrokerClient
        Dim oAccount As IAccount
        Dim oIni As CIni

        If goSecurity.AuthorizedEliteTrader() = False Then Exit Sub

        If sBroker IsNot Nothing AndAlso _
           sBroker.Length > 0 Then

            If mcolBrokers.ContainsClient(sBroker) = True Then

                oBroker = mcolBrokers.Client(sBroker)

                If oBroker.Connected = True AndAlso _
                   oBroker.PaperBased = False Then

                    If oBroker.AccountCollection.NumAccounts > 0 Then
                        oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

                        For Each oAccount In oBroker.AccountCollection.Accounts
                            If oIni.LoadData("TradeProcessor_EliteTrader_" & sBroker, oAccount.AccountName, False) Then
                                listAccounts.Add(oAccount.AccountName)
                            End If
                        Next

                        oIni.Dispose()
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Switches the default client. It closes the trade throttle and disconnects and clears the old
    ''' default first, so after any failure moDefaultClient is Nothing. For the keys IsBrokerModule
    ''' recognises, it also requires the brokerage licence and a passed agreement check. The target
    ''' is disconnected if already connected, then connected again, and only a successful connect
    ''' makes it the default. sAccountName carries the caller's connection name for progress and
    ''' error text, and every failure path returns False.
    ''' </summary>
    Private Function SetDefaultBrokerInternal(ByVal sBroker As String, _
                                              ByVal sUserID As String, _
                                              ByVal sPassword As String, _
                                              ByVal sAccountName As String, _
                                              ByVal sHost As String, _
                                              ByVal nPort As Integer, _
                                              ByVal nClientID As Integer, _
                                              ByVal nTimeout As Integer, _
                                              ByVal fMaxLeverage As Single, _
                                              ByVal sForexSpotCode As String, _
                                              ByVal sForexContributor As String, _
                                              ByRef sError As String) As Boolean

        Dim oBrokerClient As IBrokerClient

        ' The throttle is closed before the old client is disconnected and cleared.
        If goBrokerManager.TradePlanManager IsNot Nothing Then goBrokerManager.TradePlanManager.CloseTradeThrottle(False)

        If moDefaultClient IsNot Nothing Then

            moDefaultClient.Disconnect()

            moDefaultClient = Nothing

        End If

        If IsBrokerModule(sBroker) Then

            moOTUtility.PerformDalrizaSubCheck()

            ' The licence is read after the check on moOTUtility; a refusal here leaves no default
            ' client, because the old one is already gone.
            If goSecurity.AuthorizedBrokerage = False Then
                sError = TL("You are not authorized to use '%1'.  Please contact Dalriza for assistance.", sBroker)
                Return False
            End If

            If moOTUtility.DoBrokerageAgreementCheck() = False Then
                Return False
            End If

        End If

        If mcolBrokers.ContainsClient(sBroker) Then

            oBrokerClient = mcolBrokers.Client(sBroker)

            ' Progress text is shown only for non-paper clients.
            If oBrokerClient.PaperBased = False Then
                goProcess.ProcessMajor = TL("Connecting to '%1'.", sAccountName)
            End If


            ' Disconnect from the broker client if connected.
            If oBrokerClient.Connected Then
                oBrokerClient.Disconnect()
            End If

            ' Attempt to connect to the new broker client.
            If ConnectToBroker(oBrokerClient, _
                               sUserID, _
                               sPassword, _
                               sAccountName, _
                               sHost, _
                               nPort, _
                               nClientID, _
                               nTimeout, _
                               fMaxLeverage, _
                               sForexSpotCode, _
                               sForexContributor, _
                               sError) Then

                ' Replace the default client with the new client.
                moDefaultClient = oBrokerClient

                Return True
            End If

        Else
            ' An unknown key ends in this branch with sError naming the key.
            sError = TL("Broker '%1' does not exist!", sBroker)
        End If

    End Function

    ''' <summary>
    ''' Connects oClient with the given details. On failure it builds sError from the client's own
    ''' reason text, and leaves sError as it was when the client gives none. The Static flag makes a
    ''' call that arrives while a connect is in progress return False straight away without
    ''' connecting; Finally resets the flag.
    ''' </summary>
    Private Function ConnectToBroker(ByVal oClient As IBrokerClient, _
                                     ByVal sUserID As String, _
                                     ByVal sPassword As String, _
                                     ByVal sAccountName As String, _
                                     ByVal sHost As String, _
                                     ByVal nPort As Integer, _
                                     ByVal nClientID As Integer, _
                                     ByVal nTimeout As Integer, _
                                     ByVal fMaxLeverage As Single, _
                                     ByVal sForexSpotCode As String, _
                                     ByVal sForexContributor As String, _
                                     ByRef sError As String) As Boolean

        Static bSemaphore As Boolean
        Dim sInfo As String

        Try

            If oClient Is Nothing Then Return False
            If bSemaphore = True Then Exit Try

            bSemaphore = True
            Log("Brokerage connection attempt to: {0}", oClient.Broker)

            ' Try to connect.
            If oClient.Connect(sUserID, _
                               sPassword, _
                               sAccountName, _
                               sHost, _
                               nPort, _
                               nClientID, _
                               nTimeout, _
                               fMaxLeverage, _
                               sForexSpotCode, _
                               sForexContributor, _
                               sInfo) = False Then

                ' Example: a client reason "timeout" produces the translated heading naming
                ' sAccountName, a blank line, then "timeout".
                If (sInfo IsNot Nothing AndAlso sInfo.Length > 0) Then
                    sError = TL("A connection to '%1' could not be established for the following reason:", sAccountName) & vbNewLine & vbNewLine & sInfo
                End If
                Return False
            End If

            Log("Brokerage connection made to: {0}", oClient.Broker)

            Return True

        Finally
            bSemaphore = False
        End Try

    End Function

    ''' <summary>
    ''' Picks the trade plan manager for the current mode: the game or lab control's client in those
    ''' modes. In normal mode it is the connected default client's manager; without one it is the
    ''' global manager from Initialize when bUseDefault is False, or Nothing when it is True. After
    ''' Dispose it returns Nothing.
    ''' </summary>
    Private Function CurrentTradePlanManager(Optional ByVal bUseDefault As Boolean = False) As ITradePlanManager

        If mbDisposed Then Return Nothing

        Select Case moOTUtility.Mode

            Case enuMode.game : Return moGameControl.Client.TradePlanManager
            Case enuMode.Lab : Return moLabControl.Client.TradePlanManager

            Case Else

                If moDefaultClient IsNot Nothing AndAlso _
                   moDefaultClient.Connected Then
                    Return moDefaultClient.TradePlanManager

                ElseIf bUseDefault = False Then
                    Return moDefaultTradePlanMgr

                End If

        End Select

    End Function

    ''' <summary>
    ''' True only for the keys under which CMBClient and CIBClient are registered, compared
    ''' case-insensitively. These are the clients SetDefaultBrokerInternal checks the licence and
    ''' agreement for.
    ''' </summary>
    Private Function IsBrokerModule(ByVal sBroker As String) As Boolean

        Return (StrComp(sBroker, "MB Trading", vbTextCompare) = 0 Or _
                StrComp(sBroker, "Interactive Brokers", vbTextCompare) = 0)

    End Function

#End Region ' Methods

End Class
