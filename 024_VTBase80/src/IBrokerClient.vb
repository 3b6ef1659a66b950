' Defines the contract for one broker connection: connecting, orders, positions, accounts and
' event subscriptions. Most operations that can fail return a Boolean and hand the reason back
' through a ByRef sError string. Orders are placed from a TypePlaceOrderDetails structure and then
' replaced or cancelled by order number. Cancels and closes come at widening scopes, from one
' symbol up to every account. Listeners subscribe through Advise methods, and read-only properties
' expose the open and historical order, confirmation and position collections.
Imports System.Runtime.InteropServices

<Guid("EED16642-8E27-4B2B-B4A8-013D80F62D61")> _
Public Interface IBrokerClient
    Inherits IDisposable

#Region " Methods "
    ''' <summary>
    ''' Failure is reported as False, with the reason written into the variable passed as sError.
    ''' </summary>
    Function Connect(ByVal sUserID As String, ByVal sPassword As String, ByVal sBrokerName As String, ByVal sHost As String, ByVal nPort As Integer, _
                     ByVal nClientID As Integer, ByVal nTimeout As Integer, ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, _
                     ByVal sForexContributor As String, ByRef sError As String) As Boolean
    Function Disconnect() As Boolean
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Function EditSettings() As Boolean
    Function OrderSupport() As IOrderSupport

    ''' <summary>
    ''' The details are passed ByVal, so the callee works on a copy of the structure and cannot
    ''' change the caller's fields. sOrderToken is the only value handed back besides the result.
    ''' </summary>
    Function PlaceOrder(ByVal tOrderDetails As TypePlaceOrderDetails, ByRef sOrderToken As String) As Boolean
    Function ReplaceOrder(ByVal sOrderNumber As String, ByVal tOrderDetails As TypePlaceOrderDetails, ByRef sError As String) As Boolean
    Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                          ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Overload of the call above without exchange and symbol type. Visual Basic picks it by the
    ''' argument count of four.
    ''' </summary>
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Takes the same parameter list as the longer CancelOrders, which is why it needs its own
    ''' name: two methods with identical parameters cannot be overloads.
    ''' </summary>
    Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                     ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

    Function CloseEntirePosition(ByVal sAccountName As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, _
                                 ByVal nSymbolType As enuSymbolType, ByVal bIgnoreCancelFailure As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Takes the sub-position object itself rather than the symbol keys used by
    ''' CloseEntirePosition.
    ''' </summary>
    Function CloseSubPosition(ByVal oSubPosition As IPosition, ByRef sError As String) As Boolean
    Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseLongPositions(ByRef sError As String) As Boolean
    Function CloseShortPositions(ByRef sError As String) As Boolean
    Function CloseAllPositions(ByRef sError As String) As Boolean

    ''' <summary>
    ''' oCommissions is ByRef, so the implementation may assign a different ICommissions object to
    ''' the caller's variable.
    ''' </summary>
    Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As ICommissions, _
                        ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean
    Function ResetAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean
    Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function DeleteAllAccounts(ByRef sError As String) As Boolean

    Sub CloseManagers()

    ''' <summary>
    ''' Each of the five Advise methods returns a handle through sHandle, and the matching Unadvise
    ''' takes only that string. The handle must therefore be kept for as long as the listener stays
    ''' subscribed.
    ''' </summary>
    Sub AdviseBrokerEvents(ByVal oNotify As IBrokerEventsNotify, ByRef sHandle As String)
    Sub UnadviseBrokerEvents(ByVal sHandle As String)
    Sub AdviseAccountEvents(ByVal oNotify As IAccountEventsNotify, ByRef sHandle As String)
    Sub UnadviseAccountEvents(ByVal sHandle As String)
    Sub AdviseOrderEvents(ByVal oNotify As IOrderEventsNotify, ByRef sHandle As String)
    Sub UnadviseOrderEvents(ByVal sHandle As String)
    Sub AdviseOrderNotificationEvents(ByVal oNotify As IOrderNotificationEventsNotify, ByRef sHandle As String)
    Sub UnadviseOrderNotificationEvents(ByVal sHandle As String)
    Sub AdvisePositionEvents(ByVal oNotify As IPositionEventsNotify, ByRef sHandle As String)
    Sub UnadvisePositionEvents(ByVal sHandle As String)

    Sub ImportPortfolio(ByVal sDBPath As String)
    Sub ShowNotifications()
    Function SupportedMode(ByVal nMode As enuMode) As Boolean
    Sub AddOpenNotification(ByVal oNotification As IOrderNotification)
    ''' <summary>
    ''' Uses the same five keys as the cancel and close methods: account name plus symbol, country,
    ''' exchange and symbol type.
    ''' </summary>
    Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                               ByVal nSymbolType As enuSymbolType)
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByRef sError As String) As Boolean
    Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                               ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ''' <summary>
    ''' Takes the same periodicity and compression as the per-symbol call above, but without the
    ''' symbol keys.
    ''' </summary>
    Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                 ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef sError As String) As Boolean
    Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
#End Region

#Region " Properties "
    ReadOnly Property Name() As String
    ReadOnly Property Broker() As String
    ReadOnly Property PaperBased() As Boolean
    ReadOnly Property AllowNaked() As Boolean
    ReadOnly Property Connected() As Boolean
    ReadOnly Property DefaultAccount() As IAccount
    ReadOnly Property AccountCollection() As IAccountCollection
    ''' <summary>
    ''' Open and historical orders and confirmations each get their own collection, all typed as
    ''' IOrderCollection.
    ''' </summary>
    ReadOnly Property OpenConfirmationCollection() As IOrderCollection
    ReadOnly Property OpenOrderCollection() As IOrderCollection
    ReadOnly Property HistConfirmationCollection() As IOrderCollection
    ReadOnly Property HistOrderCollection() As IOrderCollection
    ReadOnly Property OpenPositionCollection() As IPositionCollection
    ReadOnly Property HistPositionCollection() As IPositionHistCollection
    ReadOnly Property TradePlanManager() As ITradePlanManager
    ReadOnly Property Country() As String
    ReadOnly Property UserID() As String
    ReadOnly Property Password() As String
    ReadOnly Property Timeout() As Integer
    ReadOnly Property Host() As String
    ReadOnly Property Port() As Integer
    ReadOnly Property ClientID() As Integer
    ReadOnly Property UsesSeperateHost() As Boolean
    ReadOnly Property UsesForexTranslation() As Boolean
    ReadOnly Property MaxLeverage() As Single
    ReadOnly Property ForexSpotCode() As String
    ReadOnly Property ForexContributor() As String
#End Region

#Region " Order Details Structure "
    ''' <summary>
    ''' This is a value type, so assigning or passing it copies every field. OptionContract is a
    ''' reference, though, so copies still share one IOption.
    ''' </summary>
    <Guid("7C354C39-9BEC-457F-AE34-CEF999DABCF7")> _
    Structure TypePlaceOrderDetails
        Dim sSymbol As String
        Dim nSymbolType As enuSymbolType
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim OptionContract As IOption
        Dim nOrderAction As IOrder.enuOrderAction
        Dim nOrderType As IOrder.enuOrderType
        Dim nOrderTIF As IOrder.enuTimeInForce
        Dim sOrderRoute As String
        Dim fQuantity As Single
        Dim dStopPrice As Double
        Dim dLimitPrice As Double
        Dim dTrailOffset As Double
        Dim dLastPrice As Double
        Dim bTimeTrigger As Boolean
        Dim dTriggerTime As Date
        Dim sAccountName As String
        Dim bAllOrNone As Boolean
        Dim bStopLoss As Boolean
        Dim bPctChange As Boolean
    End Structure
#End Region

End Interface
