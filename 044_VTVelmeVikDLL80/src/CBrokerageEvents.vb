''' <summary>
''' The sinks of the broker's events that the core hands the brokerage engine at its start (the
''' engine's COTUtility relays every alert, fulcrum, order, position, notification and broker event
''' here): each event goes to the subscribers the signal watch took (Subscribe...Notification), the
''' chart of its symbol redraws, a fired alert plays its sound, and the broker's connection and
''' logon go into the log.
''' </summary>
Friend Class CBrokerageEvents
    Implements IAlertNotify, IFulcrumNotify, IOrderEventsNotify, IPositionEventsNotify, IOrderNotificationEventsNotify, IBrokerEventsNotify

    ''' <summary>
    ''' The core plays alert sounds through its UI and, cast to IOTSignalWatch, redraws charts.
    ''' </summary>
    Private ReadOnly moCore As CVTMDIMain
    ''' <summary>
    ''' Keyed by the handle that Subscribe returns; one object that implements several of the
    ''' interfaces hears each of those kinds of event.
    ''' </summary>
    Private ReadOnly mcolSubscribers As New Dictionary(Of String, Object)

    ''' <summary>
    ''' moCore is set once here and read by every alert sound and redraw.
    ''' </summary>
    Friend Sub New(ByVal oCore As CVTMDIMain)
        moCore = oCore
    End Sub

    Public ReadOnly Property Name() As String Implements IAlertNotify.Name, IFulcrumNotify.Name, IOrderEventsNotify.Name, IPositionEventsNotify.Name, IOrderNotificationEventsNotify.Name, IBrokerEventsNotify.Name
        Get
            Return "CVTMDIMain"
        End Get
    End Property

    ''' <summary>
    ''' A subscriber of one of the event interfaces; the handle takes it off again.
    ''' </summary>
    Friend Function Subscribe(ByVal oNotifee As Object) As String
        ' Each call makes a fresh GUID in "N" form (32 hex digits), so the same object subscribed
        ' twice gets two handles and hears each event twice.
        Dim sHandle As String = Guid.NewGuid.ToString("N")
        mcolSubscribers.Add(sHandle, oNotifee)
        Return sHandle
    End Function

    Friend Sub UnSubscribe(ByVal sHandle As String)
        ' A Nothing handle is ignored, and an unknown one leaves the dictionary as it was, since
        ' Dictionary.Remove then just returns False.
        If sHandle IsNot Nothing Then mcolSubscribers.Remove(sHandle)
    End Sub

    ''' <summary>
    ''' The subscribers of interface T.
    ''' </summary>
    Private Function Subscribers(Of T)() As List(Of T)
        ' OfType picks the subscribers of T, and ToList copies them, so a subscriber that
        ' subscribes or unsubscribes while being notified does not change the collection being
        ' looped over.
        Return mcolSubscribers.Values.OfType(Of T)().ToList()
    End Function

    Private Sub Redraw(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        ' The chart is found by symbol, country, exchange and symbol type; CType throws
        ' InvalidCastException if the core does not implement IOTSignalWatch.
        CType(moCore, IOTSignalWatch).RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

#Region "Alerts and fulcrums"

    ''' <summary>
    ''' A price alert was hit: its sound plays and the chart shows it hit.
    ''' </summary>
    Private Sub AlertFired(ByVal oAlert As IAlert) Implements IAlertNotify.AlertFired
        ' The alert's ID, its symbol and the value that hit it go into the log first.
        Log("Alert {0} of {1} fired at {2}", oAlert.AlertID, oAlert.Symbol, oAlert.RTValueHit)
        ' The sound plays only when the alert has a WAV path, and it plays before any subscriber
        ' hears of the alert.
        If Not String.IsNullOrEmpty(oAlert.WAVPath) Then moCore.UI.PlayWAVFile(oAlert.WAVPath)
        For Each oNotifee As IAlertNotify In Subscribers(Of IAlertNotify)()
            oNotifee.AlertFired(oAlert)
        Next
        ' The chart redraws last, after every subscriber has been told.
        Redraw(oAlert.Symbol, oAlert.Country, oAlert.Exchange, oAlert.SymbolType)
    End Sub

    Private Sub FulcrumFired(ByVal oFulcrum As IFulcrum) Implements IFulcrumNotify.FulcrumFired
        ' A fulcrum is logged and relayed like an alert but plays no sound.
        Log("Fulcrum {0} of {1} fired", oFulcrum.FulcrumID, oFulcrum.Symbol)
        For Each oNotifee As IFulcrumNotify In Subscribers(Of IFulcrumNotify)()
            oNotifee.FulcrumFired(oFulcrum)
        Next
        Redraw(oFulcrum.Symbol, oFulcrum.Country, oFulcrum.Exchange, oFulcrum.SymbolType)
    End Sub

#End Region

#Region "Orders"

    ''' <summary>
    ''' Every order event goes through here: each IOrderEventsNotify subscriber gets the call
    ''' through oRelay, and then the chart of the order's underlyer redraws, not the chart of its
    ''' own Symbol; a subscriber that throws stops the remaining subscribers and the redraw.
    ''' </summary>
    Private Sub OrderEvent(ByVal oOrder As IOrder, ByVal oRelay As Action(Of IOrderEventsNotify))
        For Each oNotifee As IOrderEventsNotify In Subscribers(Of IOrderEventsNotify)()
            oRelay(oNotifee)
        Next
        Redraw(oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType)
    End Sub

    Private Sub OrderSubmitted(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderSubmitted
        Log("Order {0} submitted: {1} {2} {3}", oOrder.OrderNumber, oOrder.OrderAction, oOrder.Quantity, oOrder.Symbol)
        ' The lambda captures oOrder, so each event only has to name its method; of the order
        ' events, only submission, execution and a refused submission are logged.
        OrderEvent(oOrder, Sub(o) o.OrderSubmitted(oOrder))
    End Sub

    Private Sub OrderAcknowledged(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderAcknowledged
        OrderEvent(oOrder, Sub(o) o.OrderAcknowledged(oOrder))
    End Sub

    Private Sub OrderExecuted(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuted
        Log("Order {0} executed: {1} {2} at {3}", oOrder.OrderNumber, oOrder.Quantity, oOrder.Symbol, oOrder.ExecutionPrice)
        OrderEvent(oOrder, Sub(o) o.OrderExecuted(oOrder))
    End Sub

    Private Sub OrderExecuting(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuting
        OrderEvent(oOrder, Sub(o) o.OrderExecuting(oOrder))
    End Sub

    Private Sub OrderReplacePlaced(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderReplacePlaced
        OrderEvent(oOrder, Sub(o) o.OrderReplacePlaced(oOrder))
    End Sub

    Private Sub OrderReplaceRejected(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderReplaceRejected
        OrderEvent(oOrder, Sub(o) o.OrderReplaceRejected(oOrder))
    End Sub

    Private Sub OrderRemoved(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderRemoved
        OrderEvent(oOrder, Sub(o) o.OrderRemoved(oOrder))
    End Sub

    Private Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String) Implements IOrderEventsNotify.OrderSubmissionError
        ' The broker's error text goes into the log and on to each subscriber unchanged.
        Log("Order {0} refused: {1}", oOrder.OrderNumber, sError)
        OrderEvent(oOrder, Sub(o) o.OrderSubmissionError(oOrder, sError))
    End Sub

    Private Sub OrderHistoryAdded(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryAdded
        OrderEvent(oOrder, Sub(o) o.OrderHistoryAdded(oOrder))
    End Sub

    Private Sub OrderHistoryRemoved(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryRemoved
        OrderEvent(oOrder, Sub(o) o.OrderHistoryRemoved(oOrder))
    End Sub

#End Region

#Region "Order notifications"

    ' The notifications of orders that a strategy would place (they are not sent to the broker)
    ' show on the chart of their symbol.

    Private Sub OrderNotificationSubmitted(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationSubmitted
        ' Order notifications reach no subscriber: they are logged only at submission, and every
        ' one of them redraws the underlyer's chart.
        Log("Order notification {0}: {1} {2} {3}", oOrder.OrderNumber, oOrder.OrderAction, oOrder.Quantity, oOrder.Symbol)
        Redraw(oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType)
    End Sub

    Private Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationAcknowledged
        Redraw(oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType)
    End Sub

    Private Sub OrderNotificationRemoved(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationRemoved
        Redraw(oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType)
    End Sub

    Private Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationHistoryAdded
        Redraw(oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType)
    End Sub

    Private Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationHistoryDeleted
        Redraw(oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType)
    End Sub

#End Region

#Region "Positions"

    ''' <summary>
    ''' This follows the same pattern as OrderEvent for IPositionEventsNotify subscribers, but the
    ''' chart is the one for the position's own symbol.
    ''' </summary>
    Private Sub PositionEvent(ByVal oPosition As IPosition, ByVal oRelay As Action(Of IPositionEventsNotify))
        For Each oNotifee As IPositionEventsNotify In Subscribers(Of IPositionEventsNotify)()
            oRelay(oNotifee)
        Next
        Redraw(oPosition.Symbol, oPosition.Country, oPosition.Exchange, oPosition.SymbolType)
    End Sub

    Private Sub PositionAdded(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionAdded
        ' Only opened and closed positions are logged.
        Log("Position opened: {0} {1}", oPosition.AggregateQuantity, oPosition.Symbol)
        PositionEvent(oPosition, Sub(o) o.PositionAdded(oPosition))
    End Sub

    Private Sub PositionRemoved(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionRemoved
        Log("Position closed: {0}", oPosition.Symbol)
        PositionEvent(oPosition, Sub(o) o.PositionRemoved(oPosition))
    End Sub

    Private Sub PositionUpdated(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionUpdated
        PositionEvent(oPosition, Sub(o) o.PositionUpdated(oPosition))
    End Sub

    Private Sub PositionHistoryAdded(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryAdded
        PositionEvent(oPosition, Sub(o) o.PositionHistoryAdded(oPosition))
    End Sub

    Private Sub PositionHistoryRemoved(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryRemoved
        PositionEvent(oPosition, Sub(o) o.PositionHistoryRemoved(oPosition))
    End Sub

    Private Sub PositionHistoryUpdated(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryUpdated
        PositionEvent(oPosition, Sub(o) o.PositionHistoryUpdated(oPosition))
    End Sub

#End Region

#Region "Broker connection"

    ''' <summary>
    ''' Broker events carry no symbol, so no chart redraws; as with orders, a subscriber that throws
    ''' stops the rest from hearing the event.
    ''' </summary>
    Private Sub BrokerEvent(ByVal oRelay As Action(Of IBrokerEventsNotify))
        For Each oNotifee As IBrokerEventsNotify In Subscribers(Of IBrokerEventsNotify)()
            oRelay(oNotifee)
        Next
    End Sub

    Private Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean) Implements IBrokerEventsNotify.OnLogon
        ' The Boolean becomes "succeeded" or "failed" in the log line.
        Log("Broker {0} logon {1}", sBroker, If(bSucceeded, "succeeded", "failed"))
        BrokerEvent(Sub(o) o.OnLogon(sBroker, bSucceeded))
    End Sub

    Private Sub OnConnect(ByVal sBroker As String) Implements IBrokerEventsNotify.OnConnect
        Log("Broker {0} connected", sBroker)
        BrokerEvent(Sub(o) o.OnConnect(sBroker))
    End Sub

    Private Sub OnDisconnect(ByVal sBroker As String) Implements IBrokerEventsNotify.OnDisconnect
        Log("Broker {0} disconnected", sBroker)
        BrokerEvent(Sub(o) o.OnDisconnect(sBroker))
    End Sub

    Private Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean) Implements IBrokerEventsNotify.QuotesOnLogon
        ' Quotes logon, connect and disconnect are logged and relayed like the broker's own
        ' events, with "quotes" in each log line.
        Log("Broker {0} quotes logon {1}", sBroker, If(bSucceeded, "succeeded", "failed"))
        BrokerEvent(Sub(o) o.QuotesOnLogon(sBroker, bSucceeded))
    End Sub

    Private Sub QuotesOnConnect(ByVal sBroker As String) Implements IBrokerEventsNotify.QuotesOnConnect
        Log("Broker {0} quotes connected", sBroker)
        BrokerEvent(Sub(o) o.QuotesOnConnect(sBroker))
    End Sub

    Private Sub QuotesOnDisconnect(ByVal sBroker As String) Implements IBrokerEventsNotify.QuotesOnDisconnect
        Log("Broker {0} quotes disconnected", sBroker)
        BrokerEvent(Sub(o) o.QuotesOnDisconnect(sBroker))
    End Sub

#End Region

End Class
