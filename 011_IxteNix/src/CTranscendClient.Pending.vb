' The GXTrader client (CTranscendClient.vb) trades through this part's FIX engine (CFixServer,
' CFixConnection and the FIX messages), which does not compile yet: most of its message classes
' are missing. Until it does, the client stands here with its constructor and IBrokerClient members
' so that the brokerage engine (037), which makes it, compiles; it cannot connect and says why. The
' project file keeps the FIX files out of the build until then; when they compile, this file goes.
Public Class CTranscendClient
    Implements IBrokerClient

    Private moNotifyManager As CNotificationManager
    Private moTradePlanManager As ITradePlanManager
    Private mcolAccounts As IAccountCollection = New CAccountCollection
    Private mcolOpenOrders As IOrderCollection = New COrderCollection
    Private mcolHistOrders As IOrderCollection = New COrderCollection
    Private mcolOpenPositions As IPositionCollection = New CPositionCollection
    Private mcolHistPositions As IPositionHistCollection = New CPositionHistCollection

    Public Sub New(ByVal oDataManager As IDataManager, ByVal oAnalyzeManager As IAnalyzeManager, ByVal oOTUtility As IOTUtility, ByVal oSWLiveTradeServer As CSWLiveTradeServerAPI, ByVal oNotifyManager As CNotificationManager, ByVal oBrokerageDB As dao.Database, ByVal oThreadSynch As VTUtility80.frmThreadSynch)
        moNotifyManager = oNotifyManager
        moTradePlanManager = New VTTradePlanEngine80.CTradePlanManager(Me, oDataManager, oAnalyzeManager, oOTUtility, oSWLiveTradeServer, oThreadSynch, oBrokerageDB)
    End Sub

    Private Shared Function NotJoined(ByRef sError As String) As Boolean
        sError = TL("GXTrader needs its FIX engine, which is not installed yet.")
        Return False
    End Function

    Private Function Connect(ByVal sUserID As String, ByVal sPassword As String, ByVal sBrokerName As String, ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer, ByVal nTimeout As Integer, ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String, ByRef sError As String) As Boolean Implements IBrokerClient.Connect
        Return NotJoined(sError)
    End Function

    Private Function Disconnect() As Boolean Implements IBrokerClient.Disconnect
        Return True
    End Function

    Private Sub ShowAccountInfo() Implements IBrokerClient.ShowAccountInfo, IBrokerClient.ShowPositionInfo, IBrokerClient.ShowOrderInfo, IBrokerClient.ShowNotifications, IBrokerClient.CloseManagers
    End Sub

    Private Function EditSettings() As Boolean Implements IBrokerClient.EditSettings
        Return False
    End Function

    Private Function OrderSupport() As IOrderSupport Implements IBrokerClient.OrderSupport
        Return New COrderSupport(Broker)
    End Function

    Private Function PlaceOrder(ByVal tOrderDetails As IBrokerClient.TypePlaceOrderDetails, ByRef sOrderToken As String) As Boolean Implements IBrokerClient.PlaceOrder
        Return NotJoined(sOrderToken)
    End Function

    Private Function ReplaceOrder(ByVal sOrderNumber As String, ByVal tOrderDetails As IBrokerClient.TypePlaceOrderDetails, ByRef sError As String) As Boolean Implements IBrokerClient.ReplaceOrder
        Return NotJoined(sError)
    End Function

    Private Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean Implements IBrokerClient.CancelOrder, IBrokerClient.CancelAllOrdersInAccount, IBrokerClient.ResetAccount, IBrokerClient.DeleteAccount, IBrokerClient.CloseAllPositionsInAccount
        Return NotJoined(sError)
    End Function

    Private Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean Implements IBrokerClient.CancelOrders, IBrokerClient.CancelOrdersByUnderlyer
        Return NotJoined(sError)
    End Function

    Private Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean Implements IBrokerClient.CancelOrders
        Return NotJoined(sError)
    End Function

    Private Function CloseEntirePosition(ByVal sAccountName As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bIgnoreCancelFailure As Boolean, ByRef sError As String) As Boolean Implements IBrokerClient.CloseEntirePosition
        Return NotJoined(sError)
    End Function

    Private Function CloseSubPosition(ByVal oSubPosition As IPosition, ByRef sError As String) As Boolean Implements IBrokerClient.CloseSubPosition
        Return NotJoined(sError)
    End Function

    Private Function CloseAllPositions(ByRef sError As String) As Boolean Implements IBrokerClient.CloseLongPositions, IBrokerClient.CloseShortPositions, IBrokerClient.CloseAllPositions, IBrokerClient.DeleteAllAccounts
        Return NotJoined(sError)
    End Function

    Private Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean Implements IBrokerClient.AddAccount
        Return NotJoined(sError)
    End Function

    Private Function SetDefaultAccount(ByVal sAccountName As String) As Boolean Implements IBrokerClient.SetDefaultAccount
        Return False
    End Function

    Private Sub AdviseBrokerEvents(ByVal oNotify As IBrokerEventsNotify, ByRef sHandle As String) Implements IBrokerClient.AdviseBrokerEvents
        moNotifyManager.AdviseBrokerEvents(Broker, oNotify, sHandle)
    End Sub

    Private Sub UnadviseBrokerEvents(ByVal sHandle As String) Implements IBrokerClient.UnadviseBrokerEvents
        moNotifyManager.UnadviseBrokerEvents(Broker, sHandle)
    End Sub

    Private Sub AdviseAccountEvents(ByVal oNotify As IAccountEventsNotify, ByRef sHandle As String) Implements IBrokerClient.AdviseAccountEvents
        moNotifyManager.AdviseAccountEvents(Broker, oNotify, sHandle)
    End Sub

    Private Sub UnadviseAccountEvents(ByVal sHandle As String) Implements IBrokerClient.UnadviseAccountEvents
        moNotifyManager.UnadviseAccountEvents(Broker, sHandle)
    End Sub

    Private Sub AdviseOrderEvents(ByVal oNotify As IOrderEventsNotify, ByRef sHandle As String) Implements IBrokerClient.AdviseOrderEvents
        moNotifyManager.AdviseOrderEvents(Broker, oNotify, sHandle)
    End Sub

    Private Sub UnadviseOrderEvents(ByVal sHandle As String) Implements IBrokerClient.UnadviseOrderEvents
        moNotifyManager.UnadviseOrderEvents(Broker, sHandle)
    End Sub

    Private Sub AdviseOrderNotificationEvents(ByVal oNotify As IOrderNotificationEventsNotify, ByRef sHandle As String) Implements IBrokerClient.AdviseOrderNotificationEvents
        moNotifyManager.AdviseOrderNotificationEvents(Broker, oNotify, sHandle)
    End Sub

    Private Sub UnadviseOrderNotificationEvents(ByVal sHandle As String) Implements IBrokerClient.UnadviseOrderNotificationEvents
        moNotifyManager.UnadviseOrderNotificationEvents(Broker, sHandle)
    End Sub

    Private Sub AdvisePositionEvents(ByVal oNotify As IPositionEventsNotify, ByRef sHandle As String) Implements IBrokerClient.AdvisePositionEvents
        moNotifyManager.AdvisePositionEvents(Broker, oNotify, sHandle)
    End Sub

    Private Sub UnadvisePositionEvents(ByVal sHandle As String) Implements IBrokerClient.UnadvisePositionEvents
        moNotifyManager.UnadvisePositionEvents(Broker, sHandle)
    End Sub

    Private Sub ImportPortfolio(ByVal sDBPath As String) Implements IBrokerClient.ImportPortfolio
    End Sub

    Private Function SupportedMode(ByVal nMode As enuMode) As Boolean Implements IBrokerClient.SupportedMode
        Return nMode = enuMode.REAL_MODE
    End Function

    Private Sub AddOpenNotification(ByVal oNotification As IOrderNotification) Implements IBrokerClient.AddOpenNotification
    End Sub

    Private Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IBrokerClient.ClearOpenNotifications
    End Sub

    Private Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByRef sError As String) As Boolean Implements IBrokerClient.ValidateTradePlan
        Return NotJoined(sError)
    End Function

    Private Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IBrokerClient.ProcessSymbolPortfolio
    End Sub

    Private Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IBrokerClient.ProcessEntirePortfolio
    End Sub

    Private Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef sError As String) As Boolean Implements IBrokerClient.SafeToClosePosition
        Return NotJoined(sError)
    End Function

    Private Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String Implements IBrokerClient.GetBrokerSymbol
        Return sSymbol
    End Function

    Private ReadOnly Property Broker() As String Implements IBrokerClient.Name, IBrokerClient.Broker
        Get
            Return "GXTrader"
        End Get
    End Property

    Private ReadOnly Property Flag() As Boolean Implements IBrokerClient.PaperBased, IBrokerClient.AllowNaked, IBrokerClient.Connected, IBrokerClient.UsesSeperateHost, IBrokerClient.UsesForexTranslation
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property DefaultAccount() As IAccount Implements IBrokerClient.DefaultAccount
        Get
            Return mcolAccounts.DefaultAccount
        End Get
    End Property

    Private ReadOnly Property AccountCollection() As IAccountCollection Implements IBrokerClient.AccountCollection
        Get
            Return mcolAccounts
        End Get
    End Property

    Private ReadOnly Property OpenOrderCollection() As IOrderCollection Implements IBrokerClient.OpenOrderCollection, IBrokerClient.OpenConfirmationCollection
        Get
            Return mcolOpenOrders
        End Get
    End Property

    Private ReadOnly Property HistOrderCollection() As IOrderCollection Implements IBrokerClient.HistOrderCollection, IBrokerClient.HistConfirmationCollection
        Get
            Return mcolHistOrders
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

    Private ReadOnly Property Text() As String Implements IBrokerClient.Country, IBrokerClient.UserID, IBrokerClient.Password, IBrokerClient.Host, IBrokerClient.ForexSpotCode, IBrokerClient.ForexContributor
        Get
            Return ""
        End Get
    End Property

    Private ReadOnly Property Number() As Integer Implements IBrokerClient.Timeout, IBrokerClient.Port, IBrokerClient.ClientID
        Get
            Return 0
        End Get
    End Property

    Private ReadOnly Property MaxLeverage() As Single Implements IBrokerClient.MaxLeverage
        Get
            Return 0
        End Get
    End Property

    Private Sub Dispose() Implements IDisposable.Dispose
        If moTradePlanManager IsNot Nothing Then moTradePlanManager.Dispose()
        moTradePlanManager = Nothing
    End Sub

End Class
