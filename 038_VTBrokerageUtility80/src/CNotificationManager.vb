' Keeps, for each kind of event, a table of sinks per broker and passes each broker event on to
' them by turning the event code into the matching interface call. Advise methods add a sink to
' the CSinkList for that kind and return a new GUID string; Unadvise needs that string and the
' same broker name. Each Notify method copies the broker's sinks under the list's lock and calls
' them after the lock is released, so sinks can change the lists while they run. Order events pass
' through two lists in turn: all order sinks first, then the order-notification sinks. Dispose
' empties every list but leaves the manager usable.
Imports VTBase80

''' <summary>
''' Relays a broker client's events to the sinks advised for that broker. One manager is shared
''' by all the clients, so sinks are kept per broker name (ignoring case). Each Advise returns a
''' handle that the matching Unadvise takes back. Sinks are called on the caller's thread, in the
''' order they were advised.
''' </summary>
Public Class CNotificationManager
    Implements IDisposable

    ''' <summary>
    ''' Members without a value count up from 0, so enuConnected is 0 and enuPortfolioUpdated is 6.
    ''' Each alias below takes the value of the name it equals, so the Select Case in
    ''' NotifyBrokerEvent handles an alias without a Case of its own.
    ''' </summary>
    Public Enum enuBrokerEvent
        enuConnected
        enuDisconnected
        enuLogon
        enuQuotesConnected
        enuQuotesDisconnected
        enuQuotesLogon
        enuPortfolioUpdated
        ' The same events under the names the broker clients use.
        Connect = enuConnected
        Disconnect = enuDisconnected
        OrderServerConnected = enuLogon
        QuoteServerConnected = enuQuotesConnected
        QuoteServerDisconnected = enuQuotesDisconnected
        QuoteServerLogonSucceed = enuQuotesLogon
    End Enum

    ''' <summary>
    ''' enuAdded through enuDefaultAccountChanged are 0 to 4, so AccountUpdated is 2 and
    ''' AccountDefault is 4.
    ''' </summary>
    Public Enum enuAccountEvent
        enuAdded
        enuRemoved
        enuUpdated
        enuChanged
        enuDefaultAccountChanged
        ' The same events under the names the broker clients use.
        AccountUpdated = enuUpdated
        AccountDefault = enuDefaultAccountChanged
    End Enum

    ''' <summary>
    ''' enuSubmitted is 0 and enuHistoryRemoved is 9. Several aliases share one value: a client that
    ''' raises enuHistoryUpdated reaches sinks as OrderHistoryAdded, and OrderPending or
    ''' enuManualReviewRequired reach them as OrderExecuting.
    ''' </summary>
    Public Enum enuOrderEvent
        enuSubmitted
        enuAcknowledged
        enuExecuted
        enuExecuting
        enuReplacePlaced
        enuReplaceRejected
        enuRemoved
        enuSubmissionError
        enuHistoryAdded
        enuHistoryRemoved
        ' The same events under the names the broker clients use.
        enuAdded = enuSubmitted
        enuUpdated = enuAcknowledged
        enuManualReviewRequired = enuExecuting
        enuHistoryUpdated = enuHistoryAdded
        oeOrderRemoved = enuRemoved
        OrderOpened = enuSubmitted
        OrderAcked = enuAcknowledged
        OrderPending = enuExecuting
        OrderFilled = enuExecuted
        OrderClosed = enuRemoved
        OrderReplaced = enuReplacePlaced
        OrderReplaceRejected = enuReplaceRejected
    End Enum

    ''' <summary>
    ''' Unlike in enuOrderEvent, enuHistoryUpdated here is its own member (5) with its own sink
    ''' call. PositionOpened, PositionClosed and PositionUpdated equal 0, 1 and 2.
    ''' </summary>
    Public Enum enuPositionEvent
        enuAdded
        enuRemoved
        enuUpdated
        enuHistoryAdded
        enuHistoryRemoved
        enuHistoryUpdated
        ' The same events under the names the broker clients use.
        PositionOpened = enuAdded
        PositionUpdated = enuUpdated
        PositionClosed = enuRemoved
    End Enum

    ''' <summary>
    ''' The sinks of one kind: broker name to (handle, sink) in advise order.
    ''' </summary>
    Private Class CSinkList(Of T)
        ''' <summary>
        ''' This dictionary is the one lock that guards both the map and every list in it. A
        ''' broker's list stays in the map as an empty list after its last sink is removed.
        ''' </summary>
        Private mcolSinks As New Dictionary(Of String, List(Of KeyValuePair(Of String, T)))(StringComparer.OrdinalIgnoreCase)

        Friend Function Add(ByVal sBroker As String, ByVal oSink As T) As String
            ' The handle is made outside the lock, and a GUID string keeps it unique across
            ' brokers and kinds. Advising the same sink twice yields two handles and two calls per
            ' event.
            Dim sHandle As String = Guid.NewGuid().ToString()
            Dim colSinks As List(Of KeyValuePair(Of String, T)) = Nothing

            SyncLock mcolSinks
                If Not mcolSinks.TryGetValue(sBroker, colSinks) Then
                    colSinks = New List(Of KeyValuePair(Of String, T))
                    mcolSinks.Add(sBroker, colSinks)
                End If
                colSinks.Add(New KeyValuePair(Of String, T)(sHandle, oSink))
            End SyncLock
            Return sHandle
        End Function

        Friend Sub Remove(ByVal sBroker As String, ByVal sHandle As String)
            Dim colSinks As List(Of KeyValuePair(Of String, T)) = Nothing

            SyncLock mcolSinks
                ' A handle matches only under the broker it was advised for. An unknown broker or
                ' handle, or one already removed, leaves the lists unchanged. A Nothing broker
                ' name makes the dictionary throw, here as in Add and Sinks.
                If mcolSinks.TryGetValue(sBroker, colSinks) Then colSinks.RemoveAll(Function(oPair) oPair.Key = sHandle)
            End SyncLock
        End Sub

        ''' <summary>
        ''' A copy, so a sink may unadvise while it is being called.
        ''' </summary>
        Friend Function Sinks(ByVal sBroker As String) As List(Of T)
            Dim colSinks As List(Of KeyValuePair(Of String, T)) = Nothing
            Dim colRet As New List(Of T)

            SyncLock mcolSinks
                ' For a broker with no sinks an empty list comes back, so the Notify loops run
                ' zero times. The copy is taken before any call, so a sink unadvised by an earlier
                ' sink in the same pass is still called that once. A sink advised during the pass
                ' waits for the next event.
                If mcolSinks.TryGetValue(sBroker, colSinks) Then
                    For Each oPair As KeyValuePair(Of String, T) In colSinks
                        colRet.Add(oPair.Value)
                    Next
                End If
            End SyncLock
            Return colRet
        End Function

        Friend Sub Clear()
            SyncLock mcolSinks
                mcolSinks.Clear()
            End SyncLock
        End Sub
    End Class

    ''' <summary>
    ''' These are five separate lists. Advising for one kind never registers a sink for another,
    ''' even when the same object implements several of the interfaces.
    ''' </summary>
    Private mcolBrokerSinks As New CSinkList(Of IBrokerEventsNotify)
    Private mcolAccountSinks As New CSinkList(Of IAccountEventsNotify)
    Private mcolOrderSinks As New CSinkList(Of IOrderEventsNotify)
    Private mcolOrderNotificationSinks As New CSinkList(Of IOrderNotificationEventsNotify)
    Private mcolPositionSinks As New CSinkList(Of IPositionEventsNotify)

#Region " Advise / Unadvise "

    ''' <summary>
    ''' sHandle is the only way to unadvise this sink later; pass it back with the same broker name.
    ''' </summary>
    Public Sub AdviseBrokerEvents(ByVal sBroker As String, ByVal oNotify As IBrokerEventsNotify, ByRef sHandle As String)
        sHandle = mcolBrokerSinks.Add(sBroker, oNotify)
    End Sub

    Public Sub UnadviseBrokerEvents(ByVal sBroker As String, ByVal sHandle As String)
        mcolBrokerSinks.Remove(sBroker, sHandle)
    End Sub

    Public Sub AdviseAccountEvents(ByVal sBroker As String, ByVal oNotify As IAccountEventsNotify, ByRef sHandle As String)
        sHandle = mcolAccountSinks.Add(sBroker, oNotify)
    End Sub

    Public Sub UnadviseAccountEvents(ByVal sBroker As String, ByVal sHandle As String)
        mcolAccountSinks.Remove(sBroker, sHandle)
    End Sub

    Public Sub AdviseOrderEvents(ByVal sBroker As String, ByVal oNotify As IOrderEventsNotify, ByRef sHandle As String)
        sHandle = mcolOrderSinks.Add(sBroker, oNotify)
    End Sub

    Public Sub UnadviseOrderEvents(ByVal sBroker As String, ByVal sHandle As String)
        mcolOrderSinks.Remove(sBroker, sHandle)
    End Sub

    Public Sub AdviseOrderNotificationEvents(ByVal sBroker As String, ByVal oNotify As IOrderNotificationEventsNotify, ByRef sHandle As String)
        sHandle = mcolOrderNotificationSinks.Add(sBroker, oNotify)
    End Sub

    Public Sub UnadviseOrderNotificationEvents(ByVal sBroker As String, ByVal sHandle As String)
        mcolOrderNotificationSinks.Remove(sBroker, sHandle)
    End Sub

    Public Sub AdvisePositionEvents(ByVal sBroker As String, ByVal oNotify As IPositionEventsNotify, ByRef sHandle As String)
        sHandle = mcolPositionSinks.Add(sBroker, oNotify)
    End Sub

    Public Sub UnadvisePositionEvents(ByVal sBroker As String, ByVal sHandle As String)
        mcolPositionSinks.Remove(sBroker, sHandle)
    End Sub

#End Region

#Region " Notify "

    ''' <summary>
    ''' The sinks are told sName, the connection's name. bSucceeded is passed on for logons.
    ''' </summary>
    Public Sub NotifyBrokerEvent(ByVal sBroker As String, ByVal sName As String, ByVal nEvent As enuBrokerEvent, ByVal bSucceeded As Boolean)
        ' If a sink throws, the exception leaves this method and the sinks after it get nothing
        ' for this event. An nEvent value with no Case calls no sink. Both hold for every Notify
        ' method.
        For Each oSink As IBrokerEventsNotify In mcolBrokerSinks.Sinks(sBroker)
            Select Case nEvent
                Case enuBrokerEvent.enuConnected : oSink.OnConnect(sName)
                Case enuBrokerEvent.enuDisconnected : oSink.OnDisconnect(sName)
                ' A portfolio update reaches sinks as OnLogon, with bSucceeded passed on
                ' unchanged.
                Case enuBrokerEvent.enuLogon, enuBrokerEvent.enuPortfolioUpdated : oSink.OnLogon(sName, bSucceeded)
                Case enuBrokerEvent.enuQuotesConnected : oSink.QuotesOnConnect(sName)
                Case enuBrokerEvent.enuQuotesDisconnected : oSink.QuotesOnDisconnect(sName)
                Case enuBrokerEvent.enuQuotesLogon : oSink.QuotesOnLogon(sName, bSucceeded)
            End Select
        Next
    End Sub

    Public Sub NotifyAccountEvent(ByVal sBroker As String, ByVal nEvent As enuAccountEvent, ByVal oAccount As IAccount)
        For Each oSink As IAccountEventsNotify In mcolAccountSinks.Sinks(sBroker)
            Select Case nEvent
                Case enuAccountEvent.enuAdded : oSink.AccountAdded(oAccount)
                Case enuAccountEvent.enuRemoved : oSink.AccountRemoved(oAccount)
                Case enuAccountEvent.enuUpdated : oSink.AccountUpdated(oAccount)
                Case enuAccountEvent.enuChanged : oSink.AccountChanged(oAccount)
                Case enuAccountEvent.enuDefaultAccountChanged : oSink.AccountDefaultChanged(oAccount)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Order sinks get every event; order-notification sinks get submitted, acknowledged,
    ''' removed and the history events. sError is passed on for a submission error.
    ''' </summary>
    Public Sub NotifyOrderEvent(ByVal sBroker As String, ByVal nEvent As enuOrderEvent, ByVal oOrder As IOrder, Optional ByVal sError As String = "")
        ' Every order sink returns before any order-notification sink is called for the same
        ' event.
        For Each oSink As IOrderEventsNotify In mcolOrderSinks.Sinks(sBroker)
            Select Case nEvent
                Case enuOrderEvent.enuSubmitted : oSink.OrderSubmitted(oOrder)
                Case enuOrderEvent.enuAcknowledged : oSink.OrderAcknowledged(oOrder)
                Case enuOrderEvent.enuExecuted : oSink.OrderExecuted(oOrder)
                Case enuOrderEvent.enuExecuting : oSink.OrderExecuting(oOrder)
                Case enuOrderEvent.enuReplacePlaced : oSink.OrderReplacePlaced(oOrder)
                Case enuOrderEvent.enuReplaceRejected : oSink.OrderReplaceRejected(oOrder)
                Case enuOrderEvent.enuRemoved : oSink.OrderRemoved(oOrder)
                Case enuOrderEvent.enuSubmissionError : oSink.OrderSubmissionError(oOrder, sError)
                Case enuOrderEvent.enuHistoryAdded : oSink.OrderHistoryAdded(oOrder)
                Case enuOrderEvent.enuHistoryRemoved : oSink.OrderHistoryRemoved(oOrder)
            End Select
        Next
        ' enuHistoryRemoved arrives here as OrderNotificationHistoryDeleted. Executed, executing
        ' and the two replace events have no Case, so these sinks never see them.
        For Each oSink As IOrderNotificationEventsNotify In mcolOrderNotificationSinks.Sinks(sBroker)
            Select Case nEvent
                Case enuOrderEvent.enuSubmitted : oSink.OrderNotificationSubmitted(oOrder)
                Case enuOrderEvent.enuAcknowledged : oSink.OrderNotificationAcknowledged(oOrder)
                Case enuOrderEvent.enuRemoved : oSink.OrderNotificationRemoved(oOrder)
                Case enuOrderEvent.enuHistoryAdded : oSink.OrderNotificationHistoryAdded(oOrder)
                Case enuOrderEvent.enuHistoryRemoved : oSink.OrderNotificationHistoryDeleted(oOrder)
            End Select
        Next
    End Sub

    Public Sub NotifyPositionEvent(ByVal sBroker As String, ByVal nEvent As enuPositionEvent, ByVal oPosition As IPosition)
        For Each oSink As IPositionEventsNotify In mcolPositionSinks.Sinks(sBroker)
            Select Case nEvent
                Case enuPositionEvent.enuAdded : oSink.PositionAdded(oPosition)
                Case enuPositionEvent.enuRemoved : oSink.PositionRemoved(oPosition)
                Case enuPositionEvent.enuUpdated : oSink.PositionUpdated(oPosition)
                Case enuPositionEvent.enuHistoryAdded : oSink.PositionHistoryAdded(oPosition)
                Case enuPositionEvent.enuHistoryRemoved : oSink.PositionHistoryRemoved(oPosition)
                Case enuPositionEvent.enuHistoryUpdated : oSink.PositionHistoryUpdated(oPosition)
            End Select
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Drops every sink.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Handles given out before this no longer match anything, so later Unadvise calls with
        ' them do nothing. Advise still works afterwards, because the lists are emptied, not
        ' released.
        mcolBrokerSinks.Clear()
        mcolAccountSinks.Clear()
        mcolOrderSinks.Clear()
        mcolOrderNotificationSinks.Clear()
        mcolPositionSinks.Clear()
    End Sub

End Class
