' Drives a bar-by-bar lab simulation on a paper broker client. StartLabSession connects the
' client, clears fulcrums and replaces every account with one lab account funded with the starting
' capital, while ContinueLabSession only reconnects. Each AdvanceBar call handles one lab market
' date at most once. It gathers every symbol touched by trade plans, fulcrums, open orders and
' open positions, pushes an empty vote for each through the client, the trade plan manager and the
' fulcrum manager, and checks trendline alerts against the latest bar. When sim mode is on, it
' then updates the simulator world. mdLastLabDate is what carries over between AdvanceBar calls.
Imports VTBrokerageUtility80

Friend Class CLabControl
    Implements VTBase80.ILabControl

#Region "Create/Destroy"
    Friend Sub New(ByVal oDataManager As VTBase80.IDataManager, ByVal oAnalyzeManager As VTBase80.IAnalyzeManager, ByVal oPaperClient As VTBase80.IBrokerClient, ByVal oOTUtility As VTBase80.IOTUtility, ByVal oNotifyManager As CNotificationManager, ByVal oAlertManager As VTBase80.IAlertManager, ByVal oBrokerageDB As dao.Database)
        moDataManager = oDataManager
        moAnalyzeManager = oAnalyzeManager
        moPaperClient = oPaperClient
        moOTUtility = oOTUtility
        moNotifyManager = oNotifyManager
        moAlertManager = oAlertManager
        moBrokerageDB = oBrokerageDB
        mdLastLabDate = #1/1/1970# ' Initialize so that our first comparison mismatches
    End Sub

#End Region

    ''' <summary>
    ''' EndLabSession runs while moPaperClient is still set; once that reference is Nothing, the
    ''' disconnect would be skipped.
    ''' </summary>
    Private Sub Dispose() Implements System.IDisposable.Dispose
        EndLabSession()
        moDataManager = Nothing
        moAnalyzeManager = Nothing
        moPaperClient = Nothing
        moOTUtility = Nothing
        moNotifyManager = Nothing
        moBrokerageDB = Nothing
        GC.SuppressFinalize(Me)
    End Sub

#Region "ILabControl Implementation"
    Private Sub StartLabSession(ByVal dStartDate As Date, ByVal dStartingCapital As Double) Implements VTBase80.ILabControl.StartLabSession
        ' Disconnect from paper account
        ' Delete all labtrades
        ' Start server
        ' Create a new set of transactions for the lab account

        Dim oComm As VTBase80.ICommissions

        ' Used only as the funding amount for the new lab account below.
        mdStartBalance = dStartingCapital

        oComm = New VTUtility80.CCommissions
        ' Unlike game mode, lab trades carry commissions. Stocks are set to 0.01 and futures to 2,
        ' each as a flat amount referenced to shares, and options to 0.05 per contract. Funds and
        ' per-trade option charges are zero, and the max, min and incremental limits are off.
        With oComm
            .MaxCommissionEnabled = False
            .MinCommissionEnabled = False
            .IncrementalCommissionEnabled = False
            .CommissionStocks = 0.01
            .CommissionTypeStocks = VTBase80.enuCalculationMethod.cmCalcFlatAmount
            .CommissionReferenceStocks = VTBase80.enuCommissionReference.cmRefShares

            .CommissionFunds = 0
            .CommissionTypeFunds = VTBase80.enuCalculationMethod.cmCalcFlatAmount
            .CommissionFutures = 2
            .CommissionTypeFutures = VTBase80.enuCalculationMethod.cmCalcFlatAmount
            .CommissionReferenceFutures = VTBase80.enuCommissionReference.cmRefShares

            .CommissionOptionsPerContract = 0.05
            .CommissionOptionsPerTrade = 0
        End With

        ' Connect comes before the account changes, so the deletion and the new account go through
        ' the connected client.
        moPaperClient.Connect("", "", "", "", 0, 0, 0, 0.0!, "", "", "")
        moPaperClient.TradePlanManager.FulcrumManager.ClearFulcrums()

        ' Every account on the client is deleted, not just an earlier lab account, before the
        ' single lab account is added.
        moPaperClient.DeleteAllAccounts("")
        ' The account number and name are both the shared lab account name, funded with
        ' mdStartBalance.
        moPaperClient.AddAccount(CAccountDatabase.LabModeAccountName, CAccountDatabase.LabModeAccountName, mdStartBalance, oComm, 0.5, True, "")

    End Sub

    ''' <summary>
    ''' Reconnects without deleting accounts or clearing fulcrums, so the existing lab account and
    ''' its history carry on.
    ''' </summary>
    Private Sub ContinueLabSession() Implements VTBase80.ILabControl.ContinueLabSession
        If moPaperClient Is Nothing Then
            Exit Sub
        End If

        moPaperClient.Connect("", "", "", "", 0, 0, 0, 0.0!, "", "", "")
    End Sub

    ''' <summary>
    ''' Only disconnects; accounts, orders and positions stay in place for ContinueLabSession.
    ''' </summary>
    Private Sub EndLabSession() Implements VTBase80.ILabControl.EndLabSession
        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub
        moPaperClient.Disconnect()
    End Sub

    ''' <summary>
    ''' Handles one new lab bar in four stages: collect symbols, notify, check trendline alerts,
    ''' then update the simulator.
    ''' </summary>
    Private Sub AdvanceBar(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) Implements VTBase80.ILabControl.AdvanceBar
        Dim sUnderlyerSymbol() As String
        Dim sUnderlyerCountry() As String
        Dim sUnderlyerExchange() As String
        Dim nUnderlyerSymbolType() As VTBase80.enuSymbolType
        Dim slAltSymbols As New SortedList()
        Dim dtBarDate As Date
        Dim dClosePrice As Double
        Dim nBarNumber As Integer
        Dim nSymbolCount As Integer

        Dim I As Integer
        Dim oAccount As VTBase80.IAccount
        Dim oVTAlert As CVTAlert
        Dim oNotify As VTBase80.INSAnalyzeNotify
        Dim oDP As VTBase80.CNSDPBase
        Dim oFulcrum As VTBase80.IFulcrum
        Dim oNotifyFulc As VTBase80.INSAnalyzeNotify
        Dim oOrder As VTBase80.IOrder
        Dim oPositionManager As VTBase80.IPositionManager
        Dim oNotifyPos As VTBase80.INSAnalyzeNotify
        Dim sKey As String
        Dim oTypeSymbolInfo As VTBase80.TypeSymbolInfo

        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub
        ' Once a market date has been processed, further calls return until
        ' goGlobals.LabMarketDate changes, so repeated calls for the same bar do no repeated work.
        If mdLastLabDate = VTUtility80.modUtilityMain.goGlobals.LabMarketDate Then Exit Sub

        ' Any open trade plan edit session is closed before plans are evaluated against the new
        ' bar.
        moPaperClient.TradePlanManager.CloseAnyEditSession()

        'Collect all unique symbols that need updates due to accounts, orders, positions, fulcrums, and tradeplans
        ' This may not be that important anymore since the sortedlist prevents duplicates
        For Each oAccount In moPaperClient.AccountCollection.Accounts
            ' ActiveTradeplanSymbols fills the four parallel arrays and returns how many entries
            ' are valid; a count of zero skips the inner loop.
            nSymbolCount = moPaperClient.TradePlanManager.ActiveTradeplanSymbols(oAccount.AccountName, sUnderlyerSymbol, sUnderlyerCountry, sUnderlyerExchange, nUnderlyerSymbolType)
            For I = 0 To nSymbolCount - 1
                ' Keying by CollectionKey adds a symbol once, however many accounts, fulcrums,
                ' orders or positions refer to it; the first source to add it supplies the stored
                ' details.
                sKey = CollectionKey(sUnderlyerSymbol(I), sUnderlyerCountry(I), sUnderlyerExchange(I), nUnderlyerSymbolType(I))
                If Not slAltSymbols.Contains(sKey) Then
                    oTypeSymbolInfo = New VTBase80.TypeSymbolInfo
                    oTypeSymbolInfo.sName = sUnderlyerSymbol(I)
                    oTypeSymbolInfo.sCountry = sUnderlyerCountry(I)
                    oTypeSymbolInfo.sExchange = sUnderlyerExchange(I)
                    oTypeSymbolInfo.nSymbolType = nUnderlyerSymbolType(I)
                    slAltSymbols.Add(sKey, oTypeSymbolInfo)
                End If
            Next I
        Next oAccount
        ' Fulcrums, open orders (by their underlyer) and open positions are merged into the same
        ' list in the same way.
        For Each oFulcrum In moPaperClient.TradePlanManager.FulcrumManager.Fulcrums.Values
            sKey = CollectionKey(oFulcrum.Symbol, oFulcrum.Country, oFulcrum.Exchange, oFulcrum.SymbolType)
            If Not slAltSymbols.Contains(sKey) Then
                oTypeSymbolInfo = New VTBase80.TypeSymbolInfo
                oTypeSymbolInfo.sName = oFulcrum.Symbol
                oTypeSymbolInfo.sCountry = oFulcrum.Country
                oTypeSymbolInfo.sExchange = oFulcrum.Exchange
                oTypeSymbolInfo.nSymbolType = oFulcrum.SymbolType
                slAltSymbols.Add(sKey, oTypeSymbolInfo)
            End If
        Next oFulcrum
        For Each oOrder In moPaperClient.OpenOrderCollection.Orders
            sKey = CollectionKey(oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType)
            If Not slAltSymbols.Contains(sKey) Then
                oTypeSymbolInfo = New VTBase80.TypeSymbolInfo
                oTypeSymbolInfo.sName = oOrder.UnderlyerSymbol
                oTypeSymbolInfo.sCountry = oOrder.UnderlyerCountry
                oTypeSymbolInfo.sExchange = oOrder.UnderlyerExchange
                oTypeSymbolInfo.nSymbolType = oOrder.UnderlyerSymbolType
                slAltSymbols.Add(sKey, oTypeSymbolInfo)
            End If
        Next oOrder
        For Each oPositionManager In moPaperClient.OpenPositionCollection.Positions
            sKey = CollectionKey(oPositionManager.Symbol, oPositionManager.Country, oPositionManager.Exchange, oPositionManager.SymbolType)
            If Not slAltSymbols.Contains(sKey) Then
                oTypeSymbolInfo = New VTBase80.TypeSymbolInfo
                oTypeSymbolInfo.sName = oPositionManager.Symbol
                oTypeSymbolInfo.sCountry = oPositionManager.Country
                oTypeSymbolInfo.sExchange = oPositionManager.Exchange
                oTypeSymbolInfo.nSymbolType = oPositionManager.SymbolType
                slAltSymbols.Add(sKey, oTypeSymbolInfo)
            End If
        Next oPositionManager

        ' The client, the trade plan manager and the fulcrum manager are each used through
        ' INSAnalyzeNotify, so the same NotifyVote call reaches all three.
        oNotify = moPaperClient
        oNotifyPos = moPaperClient.TradePlanManager
        oNotifyFulc = moPaperClient.TradePlanManager.FulcrumManager
        For Each oTypeSymbolInfo In slAltSymbols.Values
            ' Need to fool all notifications to temporarily run a rule evaluation.
            oNotify.NotifyVote(oTypeSymbolInfo.sName, oTypeSymbolInfo.sCountry, oTypeSymbolInfo.sExchange, oTypeSymbolInfo.nSymbolType, nPeriodicity, nCompression, "", "", 0, 0, 0, 0, 0, 0, VTBase80.enuSignals.enNone, VTBase80.enuSignals.enNone)
            oNotifyPos.NotifyVote(oTypeSymbolInfo.sName, oTypeSymbolInfo.sCountry, oTypeSymbolInfo.sExchange, oTypeSymbolInfo.nSymbolType, nPeriodicity, nCompression, "", "", 0, 0, 0, 0, 0, 0, VTBase80.enuSignals.enNone, VTBase80.enuSignals.enNone)
            oNotifyFulc.NotifyVote(oTypeSymbolInfo.sName, oTypeSymbolInfo.sCountry, oTypeSymbolInfo.sExchange, oTypeSymbolInfo.nSymbolType, nPeriodicity, nCompression, "", "", 0, 0, 0, 0, 0, 0, VTBase80.enuSignals.enNone, VTBase80.enuSignals.enNone)
            ' The chart is refreshed only after all three receivers have been notified for that
            ' symbol.
            moOTUtility.RefreshChart(oTypeSymbolInfo.sName, oTypeSymbolInfo.sCountry, oTypeSymbolInfo.sExchange, oTypeSymbolInfo.nSymbolType)
        Next oTypeSymbolInfo

        'Check all trend alerts for crossings
        For Each oVTAlert In CType(moAlertManager, CVTAlertManager).Alerts.Values
            ' Alerts that are not trendlines are skipped here.
            If oVTAlert.Trendline Then
                ' Uses the alert's data for this bar's periodicity and compression; when none is
                ' loaded, the alert is skipped.
                oDP = oVTAlert.RTData.DP(nPeriodicity, nCompression)
                If Not oDP Is Nothing Then
                    ' GetLastBarInfo fills the bar number, date and close; the close is narrowed
                    ' to Single for CheckAlert, which runs in sim mode.
                    moDataManager.GetLastBarInfo(oDP, False, nBarNumber, dtBarDate, dClosePrice)
                    oVTAlert.CheckAlert(CType(dClosePrice, Single), dtBarDate, VTBase80.enuMode.mdSim)
                End If
            End If
        Next oVTAlert

        'Now close any trades / Active Fulcrum
        ' If the simulator is open then update it and have it set all entries / exits local
        If moOTUtility.SimMode Then
            ' Outside sim mode, both the world update and the throttle are skipped.
            VTUtility80.modUtilityMain.goWorld.UpdateWorld(True)
            'The simulator has already done this via the world update.
            'Need to conditionally throttle the bot in case it is in execution speed
            oNotifyPos.NotifyThrottle()
        End If

        ' Recorded only at the end, so a call that throws before here leaves the date unrecorded,
        ' and the next call processes the same date again.
        mdLastLabDate = VTUtility80.modUtilityMain.goGlobals.LabMarketDate

    End Sub

    ''' <summary>
    ''' Each Show method forwards to the client only when the client exists and is connected, and
    ''' otherwise does nothing.
    ''' </summary>
    Private Sub ShowAccountInfo() Implements VTBase80.ILabControl.ShowAccountInfo
        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub
        moPaperClient.ShowAccountInfo()
    End Sub

    Private Sub ShowPositionInfo() Implements VTBase80.ILabControl.ShowPositionInfo
        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub
        moPaperClient.ShowPositionInfo()
    End Sub

    Private Sub ShowOrderInfo() Implements VTBase80.ILabControl.ShowOrderInfo
        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub
        moPaperClient.ShowOrderInfo()
    End Sub

    Private Sub ShowNotifications() Implements VTBase80.ILabControl.ShowNotifications
        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub
        moPaperClient.ShowNotifications()
    End Sub

    ''' <summary>
    ''' The client given to the constructor, or Nothing after Dispose.
    ''' </summary>
    Private ReadOnly Property Client() As VTBase80.IBrokerClient Implements VTBase80.ILabControl.Client
        Get
            Return moPaperClient
        End Get
    End Property

#End Region 'ILabControl Implementation

#Region "CollectionKey"
    ''' <summary>
    ''' Define the key used for collections
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CollectionKey(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType) As String
        ' Joins the parts with hyphens and appends the symbol type as its number; for example,
        ' ABC, US and X give ABC-US-X- followed by that number.
        Return sSymbol & "-" & sCountry & "-" & sExchange & "-" & nSymbolType

    End Function
#End Region ' CollectionKey

#Region " IPaperControl Properties "

#End Region 'IPaperControl Properties

#Region "Variables"
    Private moPaperClient As VTBase80.IBrokerClient
    Private moDataManager As VTBase80.IDataManager
    Private moAnalyzeManager As VTBase80.IAnalyzeManager
    Private moOTUtility As VTBase80.IOTUtility
    Private moNotifyManager As CNotificationManager
    ''' <summary>
    ''' AdvanceBar casts this to CVTAlertManager, so it must be that type whenever a bar is
    ''' advanced.
    ''' </summary>
    Private moAlertManager As VTBase80.IAlertManager

    Private moBrokerageDB As dao.Database

    ''' <summary>
    ''' Starting capital of the lab account, set by StartLabSession.
    ''' </summary>
    Private mdStartBalance As Double
    ''' <summary>
    ''' Market date last processed by AdvanceBar, compared with goGlobals.LabMarketDate to skip
    ''' repeats.
    ''' </summary>
    Private mdLastLabDate As Date

#End Region 'Variables
End Class
