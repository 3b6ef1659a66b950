' Sits between the signal-watch component and the components listening for broker, order,
' position, order-notification, alert and fulcrum events: each incoming notifier call is passed
' unchanged to the listener supplied for that kind of event, and each utility call is handed to
' moSignalWatch. Only a few members do work of their own: a symbol cache keyed by symbol and
' country, per-account send-to-Elite flags kept in a CEliteAccountManager, building a sorted list
' of stops, and choosing whether a chart request needs a periodicity change first. All of them
' share the references captured by the constructor, so the object must be built before any event
' or call arrives. Dispose clears several references, after which most forwarding members can no
' longer reach their targets.
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTUtility80

''' <summary>
''' Only IOTUtility is listed, yet members below implement IDisposable and the broker, order,
''' position, order-notification, alert and fulcrum notifier interfaces, so IOTUtility must inherit
''' all of them; changing its base list changes what this class must provide.
''' </summary>
Public Class COTUtility
    Implements VTBase80.IOTUtility

    ''' <summary>
    ''' Target of nearly every IOTUtility member; stop creation, charts, graphs, symbols, modes and
    ''' broker state are all handed to it.
    ''' </summary>
    Private moSignalWatch As IOTSignalWatch
    ''' <summary>
    ''' Receives every AlertFired event this object gets.
    ''' </summary>
    Private moOTAlertNotify As IAlertNotify
    ''' <summary>
    ''' Receives every FulcrumFired event this object gets.
    ''' </summary>
    Private moOTFulcrumNotify As IFulcrumNotify
    ''' <summary>
    ''' Receives the order events passed through; OrderExecuting is the one order event that never
    ''' reaches it.
    ''' </summary>
    Private moOTOrderNotify As IOrderEventsNotify
    ''' <summary>
    ''' Holds the per-broker, per-account flags read and written by GetSendTradesToElite and
    ''' SetSendTradesToElite; created here, not passed in.
    ''' </summary>
    Private moEliteAccountManager As CEliteAccountManager
    ''' <summary>
    ''' Receives every position event, including the history add, remove and update events.
    ''' </summary>
    Private moOTPositionNotify As IPositionEventsNotify
    ''' <summary>
    ''' Receives the order-notification events, one call per incoming event.
    ''' </summary>
    Private moOTOrderNotificationNotify As IOrderNotificationEventsNotify
    ''' <summary>
    ''' Receives connect, disconnect and logon events for both the broker and its quote feed.
    ''' </summary>
    Private moOTBrokerNotify As IBrokerEventsNotify
    ''' <summary>
    ''' Stored and cleared on Dispose but read by no member here.
    ''' </summary>
    Private moDataManager As IDataManager
    ''' <summary>
    ''' Cache of symbol objects filled by IOTUtility_GetSymbolInfo, keyed "symbol-country"; entries
    ''' are never removed except by dropping the whole list on Dispose.
    ''' </summary>
    Private mcolSymbolObjects As SortedList
    ''' <summary>
    ''' Created with room for 32 entries and cleared on Dispose; no member here reads or writes it.
    ''' </summary>
    Private mcolPositionFLValues As SortedList
    ''' <summary>
    ''' Customer number captured once at construction and returned unchanged by CustNum.
    ''' </summary>
    Private mnCustNum As Integer

    ''' <summary>
    ''' Friend, so only code in this assembly can build the object; every notifier and the signal
    ''' watch must be supplied here because no member checks them for Nothing before forwarding,
    ''' except RelayEliteConnection.
    ''' </summary>
    Friend Sub New(ByVal oSignalWatch As IOTSignalWatch, _
                    ByVal oOTAlertNotify As IAlertNotify, _
                    ByVal oOTFulcrumNotify As IFulcrumNotify, _
                    ByVal oOTOrderNotify As IOrderEventsNotify, _
                    ByVal oOTPositionNotify As IPositionEventsNotify, _
                    ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, _
                    ByVal oOTBrokerNotify As IBrokerEventsNotify, _
                    ByVal oDataManager As IDataManager, _
                    ByVal nCustNum As Integer)

        moSignalWatch = oSignalWatch
        moOTAlertNotify = oOTAlertNotify
        moOTFulcrumNotify = oOTFulcrumNotify
        moOTOrderNotify = oOTOrderNotify
        moOTPositionNotify = oOTPositionNotify
        moOTOrderNotificationNotify = oOTOrderNotificationNotify
        moOTBrokerNotify = oOTBrokerNotify
        moDataManager = oDataManager
        mnCustNum = nCustNum
        ' Initial capacity of 32 is only a sizing hint; SortedList grows past it as symbols are
        ' added.
        mcolSymbolObjects = New SortedList(32)
        mcolPositionFLValues = New SortedList(32)
        moEliteAccountManager = New CEliteAccountManager

    End Sub

    ''' <summary>
    ''' Drops references so the referenced objects can be collected; afterwards forwarding members
    ''' that touch a cleared field would hit a null reference, so no events or utility calls should
    ''' follow Dispose.
    ''' </summary>
    Private Sub IDisposable_Dispose() Implements System.IDisposable.Dispose

        moSignalWatch = Nothing
        moOTAlertNotify = Nothing
        moOTOrderNotify = Nothing
        moOTOrderNotificationNotify = Nothing
        mcolSymbolObjects = Nothing
        mcolPositionFLValues = Nothing
        moDataManager = Nothing
        moEliteAccountManager = Nothing
        ' Tells the runtime not to run a finalizer for this object once Dispose has run.
        GC.SuppressFinalize(Me)

    End Sub

#Region " Broker Events Notify Implementation "

    ''' <summary>
    ''' Each broker event below is forwarded with the same arguments to moOTBrokerNotify, so
    ''' listeners see broker and quote-feed events in the order they arrive here.
    ''' </summary>
    Private Sub IBrokerEventsNotify_OnConnect(ByVal sBroker As String) Implements IBrokerEventsNotify.OnConnect

        moOTBrokerNotify.OnConnect(sBroker)

    End Sub

    Private Sub IBrokerEventsNotify_OnDisconnect(ByVal sBroker As String) Implements IBrokerEventsNotify.OnDisconnect

        moOTBrokerNotify.OnDisconnect(sBroker)

    End Sub

    Private Sub IBrokerEventsNotify_OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean) Implements IBrokerEventsNotify.OnLogon

        moOTBrokerNotify.OnLogon(sBroker, bSucceeded)

    End Sub

    Private Sub IBrokerEventsNotify_QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean) Implements IBrokerEventsNotify.QuotesOnLogon

        moOTBrokerNotify.QuotesOnLogon(sBroker, bSucceeded)

    End Sub

    Private Sub IBrokerEventsNotify_QuotesOnConnect(ByVal sBroker As String) Implements IBrokerEventsNotify.QuotesOnConnect

        moOTBrokerNotify.QuotesOnConnect(sBroker)

    End Sub

    Private Sub IBrokerEventsNotify_QuotesOnDisconnect(ByVal sBroker As String) Implements IBrokerEventsNotify.QuotesOnDisconnect

        moOTBrokerNotify.QuotesOnDisconnect(sBroker)

    End Sub

    ''' <summary>
    ''' Every Name property on this class returns the same fixed text, identifying this object to
    ''' whichever notifier interface asks.
    ''' </summary>
    Private ReadOnly Property IBrokerEventsNotify_Name() As String Implements IBrokerEventsNotify.Name

        Get

            Return "COTUtility"

        End Get

    End Property

#End Region

#Region " Order Event Notify Implementation "

    Private ReadOnly Property IOrderEventsNotify_Name() As String Implements IOrderEventsNotify.Name

        Get

            Return "COTUtility"

        End Get

    End Property

    Private Sub IOrderEventsNotify_OrderAcknowledged(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderAcknowledged

        ' Forward on
        moOTOrderNotify.OrderAcknowledged(oOrder)

    End Sub

    ''' <summary>
    ''' Swallowed on purpose: listeners behind moOTOrderNotify get acknowledged, executed and later
    ''' events but never the executing stage.
    ''' </summary>
    Private Sub IOrderEventsNotify_OrderExecuting(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuting

        ' We do not pass through this event

    End Sub

    Private Sub IOrderEventsNotify_OrderExecuted(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuted

        ' Forward on
        moOTOrderNotify.OrderExecuted(oOrder)

    End Sub

    Private Sub IOrderEventsNotify_OrderReplacePlaced(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderReplacePlaced

        ' Forward on
        moOTOrderNotify.OrderReplacePlaced(oOrder)

    End Sub

    Private Sub IOrderEventsNotify_OrderReplaceRejected(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderReplaceRejected

        ' Forward on
        moOTOrderNotify.OrderReplaceRejected(oOrder)

    End Sub

    Private Sub IOrderEventsNotify_OrderRemoved(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderRemoved

        ' Forward on
        moOTOrderNotify.OrderRemoved(oOrder)

    End Sub

    Private Sub IOrderEventsNotify_OrderSubmitted(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderSubmitted

        ' Forward on
        moOTOrderNotify.OrderSubmitted(oOrder)

    End Sub

    Private Sub IOrderEventsNotify_OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String) Implements IOrderEventsNotify.OrderSubmissionError

        ' Forward on
        moOTOrderNotify.OrderSubmissionError(oOrder, sError)

    End Sub


    ''' <summary>
    ''' History events are forwarded like the live ones, with the order object passed through as
    ''' received.
    ''' </summary>
    Private Sub IOrderEventsNotify_OrderHistoryAdded(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryAdded

        moOTOrderNotify.OrderHistoryAdded(oOrder)

    End Sub
    Private Sub IOrderEventsNotify_OrderHistoryRemoved(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryRemoved

        moOTOrderNotify.OrderHistoryRemoved(oOrder)

    End Sub
#End Region

#Region " Position Event Notify Implementation "

    ''' <summary>
    ''' Position events are forwarded one for one; the position object is not copied or inspected
    ''' here.
    ''' </summary>
    Private Sub IPositionEventsNotify_PositionAdded(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionAdded

        ' Forward on
        moOTPositionNotify.PositionAdded(oPosition)

    End Sub

    Private Sub IPositionEventsNotify_PositionRemoved(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionRemoved

        moOTPositionNotify.PositionRemoved(oPosition)

    End Sub

    Private Sub IPositionEventsNotify_PositionUpdated(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionUpdated

        ' Forward on
        moOTPositionNotify.PositionUpdated(oPosition)

    End Sub

    Private Sub IPositionEventsNotify_PositionHistoryAdded(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryAdded

        moOTPositionNotify.PositionHistoryAdded(oPosition)

    End Sub

    Private Sub IPositionEventsNotify_PositionHistoryRemoved(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryRemoved

        moOTPositionNotify.PositionHistoryRemoved(oPosition)

    End Sub

    Private Sub IPositionEventsNotify_PositionHistoryUpdated(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryUpdated

        moOTPositionNotify.PositionHistoryUpdated(oPosition)

    End Sub

    Private ReadOnly Property IPositionEventsNotify_Name() As String Implements IPositionEventsNotify.Name

        Get

            Return "COTUtility"

        End Get

    End Property

#End Region

#Region " VT Order Notification Event Notify Implementation "

    Private ReadOnly Property IOrderNotificationEventsNotify_Name() As String Implements IOrderNotificationEventsNotify.Name

        Get

            Return "COTUtility"

        End Get

    End Property

    ''' <summary>
    ''' Order-notification events go to their own listener, separate from moOTOrderNotify, so one
    ''' order can reach two listeners through the two interfaces.
    ''' </summary>
    Private Sub IOrderNotificationEventsNotify_OrderNotificationSubmitted(ByVal oOrder As VTBase80.IOrder) Implements VTBase80.IOrderNotificationEventsNotify.OrderNotificationSubmitted

        moOTOrderNotificationNotify.OrderNotificationSubmitted(oOrder)

    End Sub

    Private Sub IOrderNotificationEventsNotify_OrderNotificationAcknowledged(ByVal oOrder As VTBase80.IOrder) Implements VTBase80.IOrderNotificationEventsNotify.OrderNotificationAcknowledged

        moOTOrderNotificationNotify.OrderNotificationAcknowledged(oOrder)

    End Sub

    Private Sub IOrderNotificationEventsNotify_OrderNotificationRemoved(ByVal oOrder As VTBase80.IOrder) Implements VTBase80.IOrderNotificationEventsNotify.OrderNotificationRemoved

        moOTOrderNotificationNotify.OrderNotificationRemoved(oOrder)

    End Sub

    Private Sub IOrderNotificationEventsNotify_OrderNotificationHistoryAdded(ByVal oOrder As VTBase80.IOrder) Implements VTBase80.IOrderNotificationEventsNotify.OrderNotificationHistoryAdded

        moOTOrderNotificationNotify.OrderNotificationHistoryAdded(oOrder)

    End Sub

    Private Sub IOrderNotificationEventsNotify_OrderNotificationHistoryDeleted(ByVal oOrder As VTBase80.IOrder) Implements VTBase80.IOrderNotificationEventsNotify.OrderNotificationHistoryDeleted

        moOTOrderNotificationNotify.OrderNotificationHistoryDeleted(oOrder)

    End Sub

#End Region

#Region " Alert Notify Implementation "

    ''' <summary>
    ''' Alerts are relayed without filtering; every fired alert reaches moOTAlertNotify.
    ''' </summary>
    Private Sub IAlertNotify_AlertFired(ByVal oAlert As IAlert) Implements IAlertNotify.AlertFired

        ' Forward on
        moOTAlertNotify.AlertFired(oAlert)

    End Sub

    Private ReadOnly Property IAlertNotify_Name() As String Implements IAlertNotify.Name

        Get

            Return "COTUtility"

        End Get

    End Property

#End Region

#Region " Fulcrum Notify Implementation "

    ''' <summary>
    ''' Fulcrum events are relayed without filtering to moOTFulcrumNotify.
    ''' </summary>
    Private Sub IFulcrumNotify_FulcrumFired(ByVal oFulcrum As IFulcrum) Implements IFulcrumNotify.FulcrumFired

        ' Forward on
        moOTFulcrumNotify.FulcrumFired(oFulcrum)

    End Sub

    Private ReadOnly Property IFulcrumNotify_Name() As String Implements IFulcrumNotify.Name

        Get

            Return "COTUtility"

        End Get

    End Property

#End Region

#Region " SignalVT Interface Implementation "

    ''' <summary>
    ''' Reads the flag through the account manager's default indexed property keyed by broker and
    ''' account name; what an unknown pair yields is up to CEliteAccountManager.
    ''' </summary>
    Private Function IOTUtility_GetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String) As Boolean Implements IOTUtility.GetSendTradesToElite

        Return moEliteAccountManager(sBroker, sAccountName)

    End Function

    ''' <summary>
    ''' Stores the flag through the same broker/account indexer that GetSendTradesToElite reads, so
    ''' a later get for the same pair sees this value.
    ''' </summary>
    Private Sub IOTUtility_SetSendTradesToElite(ByVal sBroker As String, _
                                                ByVal sAccountName As String, _
                                                ByVal bSend As Boolean) Implements IOTUtility.SetSendTradesToElite

        moEliteAccountManager(sBroker, sAccountName) = bSend

    End Sub

    ''' <summary>
    ''' The plottable created from the ProgID is cast to CStopBase; if the created object is not a
    ''' CStopBase the cast throws InvalidCastException to the caller.
    ''' </summary>
    Private Function IOTUtility_CreateStop(ByVal sProgID As String) As CStopBase Implements IOTUtility.CreateStop

        Return CType(moSignalWatch.CreatePlottable(sProgID), CStopBase)

    End Function

    ''' <summary>
    ''' Builds a fresh SortedList on each call, so callers may change it without touching the signal
    ''' watch's own data.
    ''' </summary>
    Private Function IOTUtility_GetSDKCollection(ByVal nType As IOTUtility.enuSDKCollectionType) As SortedList Implements IOTUtility.GetSDKCollection

        Dim acKeys() As String
        Dim acItems() As String
        Dim nIndex As Integer
        Dim nCount As Integer
        Dim colObjects As SortedList

        colObjects = New SortedList

        ' Only the Stops type fills the arrays; for any other type nCount stays 0, the loop never
        ' runs and an empty list is returned.
        Select Case nType

            Case IOTUtility.enuSDKCollectionType.Stops

                ' GetAllStops fills the two arrays through its reference arguments and returns how
                ' many entries are valid; entry i of acKeys pairs with entry i of acItems.
                nCount = moSignalWatch.GetAllStops(acKeys, acItems)

        End Select

        ' SortedList.Add throws ArgumentException on a repeated key, so a stop list with two equal
        ' keys fails the whole call; the result is ordered by key, not by the order GetAllStops
        ' returned.
        For nIndex = 0 To nCount - 1
            colObjects.Add(acKeys(nIndex), acItems(nIndex))
        Next

        Return colObjects

    End Function

    ''' <summary>
    ''' The library object from the signal watch is cast to CIndicatorLibBase, which throws if the
    ''' returned object is of another type.
    ''' </summary>
    Private Function IOTUtility_IndicatorLib() As VTBase80.CIndicatorLibBase Implements IOTUtility.IndicatorLib

        Return CType(moSignalWatch.IndicatorLib(), VTBase80.CIndicatorLibBase)

    End Function

    Private Sub IOTUtility_RefreshChart(ByVal sSymbol As String, _
                                        ByVal sCountry As String, _
                                        ByVal sExchange As String, _
                                        ByVal nSymbolType As VTBase80.enuSymbolType) Implements IOTUtility.RefreshChart

        moSignalWatch.RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)

    End Sub

    Private Sub IOTUtility_RefreshCharts() Implements IOTUtility.RefreshCharts

        moSignalWatch.RefreshCharts()

    End Sub

    ''' <summary>
    ''' Hands out a live data reference tied to oDataNotify; callers are expected to pair it with
    ''' FreeDataReference using the same data and notify objects.
    ''' </summary>
    Private Function IOTUtility_GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                                 ByVal nSymbolType As VTBase80.enuSymbolType, ByVal oDataNotify As VTBase80.IOTDataNotify) As VTBase80.IOTRTData _
                                             Implements IOTUtility.GetDataReference

        Return moSignalWatch.GetDataReference(sSymbol, sCountry, sExchange, nSymbolType, oDataNotify)

    End Function

    Private Sub IOTUtility_FreeDataReference(ByVal oData As VTBase80.IOTRTData, ByVal oDataNotify As IOTDataNotify) Implements IOTUtility.FreeDataReference

        moSignalWatch.FreeDataReference(oData, oDataNotify)

    End Sub

    ''' <summary>
    ''' sHandle is ByRef so the handle produced by the signal watch flows back to the caller; the
    ''' same string must later be passed to UnSubscribeAnalyzeNotification.
    ''' </summary>
    Private Sub IOTUtility_SubscribeAnalyzeNotification(ByVal oNotify As VTBase80.INSAnalyzeNotify, ByRef sHandle As String) Implements IOTUtility.SubscribeAnalyzeNotification

        moSignalWatch.SubscribeAnalyzeNotification(oNotify, sHandle)

    End Sub

    Private Sub IOTUtility_UnSubscribeAnalyzeNotification(ByVal sHandle As String) Implements IOTUtility.UnSubscribeAnalyzeNotification

        moSignalWatch.UnSubscribeAnalyzeNotification(sHandle)

    End Sub

    ''' <summary>
    ''' Returns True when a symbol object is available and sets oSymbol through the reference
    ''' argument; it is False only when the signal watch returns Nothing.
    ''' </summary>
    Private Function IOTUtility_GetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByRef oSymbol As INSSymbol) As Boolean Implements IOTUtility.GetSymbolInfo

        Dim sKey As String

        ' Key joins symbol and country with a dash, e.g. "ABC" and "XX" give "ABC-XX"; exchange
        ' and symbol type are not part of it, so symbols differing only in those share one cache
        ' entry.
        sKey = sSymbol & "-" & sCountry

        ' A cache hit skips the signal watch entirely, so later calls return the same object
        ' stored on the first successful lookup.
        If mcolSymbolObjects.Contains(sKey) Then
            oSymbol = CType(mcolSymbolObjects.Item(sKey), INSSymbol)
        Else
            oSymbol = moSignalWatch.GetSymbol(sSymbol, sCountry)

            ' Only non-Nothing results are cached, so a symbol that fails to resolve is asked of
            ' the signal watch again on every call.
            If oSymbol IsNot Nothing Then
                oSymbol.Dispose()
                mcolSymbolObjects.Add(sKey, oSymbol)
            End If
        End If

        Return Not (oSymbol Is Nothing)

    End Function

    Private Function IOTUtility_AddGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                         ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nPeriodicity As VTBase80.enuPeriodicity, _
                                         ByVal nCompression As Short, ByVal oGraph As VTBase80.IOTGraph) As Boolean Implements IOTUtility.AddGraph

        Return moSignalWatch.AddGraph(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oGraph)

    End Function

    Private Function IOTUtility_ChangeGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                            ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nPeriodicity As VTBase80.enuPeriodicity, _
                                            ByVal nCompression As Short, ByVal oGraph As VTBase80.IOTGraph) As Boolean Implements IOTUtility.ChangeGraph

        Return moSignalWatch.ChangeGraph(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oGraph)

    End Function

    Private Function IOTUtility_DeleteGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                            ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nPeriodicity As VTBase80.enuPeriodicity, _
                                            ByVal nCompression As Short, ByVal oGraph As VTBase80.IOTGraph) As Boolean Implements IOTUtility.DeleteGraph

        Return moSignalWatch.DeleteGraph(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oGraph)

    End Function

    Private Function IOTUtility_GetGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                         ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nPeriodicity As VTBase80.enuPeriodicity, _
                                         ByVal nCompression As Short, ByVal nGraphType As VTBase80.enuGraphType, ByVal nTag As Integer) As IOTGraph Implements IOTUtility.GetGraph

        Return moSignalWatch.GetGraph(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, nGraphType, nTag)

    End Function

    ''' <summary>
    ''' Unlike the other graph calls, exceptions here pass through a filter: only when
    ''' FilterNativeException returns True is the exception caught and logged, otherwise it
    ''' propagates to the caller.
    ''' </summary>
    Public Function SelectGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, _
                                ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean Implements IOTUtility.SelectGraph

        Dim sError As String = String.Empty

        Try
            ' On a caught exception no Return runs, so the function ends with Boolean's default
            ' and the caller receives False.
            Return moSignalWatch.SelectGraph(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oGraph)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
            ' Log it
            LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, _
                False)
        End Try

    End Function

    Private Function IOTUtility_GetMarketDate(ByVal oTP As VTBase80.INSTradePeriodPC) As Date Implements IOTUtility.GetMarketDate

        Return moSignalWatch.GetMarketDate(oTP)

    End Function

    ''' <summary>
    ''' Both outputs come from the signal watch's current settings in one call, so the caller gets
    ''' the pair as a unit.
    ''' </summary>
    Private Sub IOTUtility_GetCurrentPC(ByRef nPeriodicity As VTBase80.enuPeriodicity, ByRef nCompression As Short) Implements IOTUtility.GetCurrentPC

        nPeriodicity = moSignalWatch.Periodicity
        nCompression = moSignalWatch.Compression

    End Sub

    ''' <summary>
    ''' All seven arrays and the flag are filled by the signal watch through the reference
    ''' arguments; this method adds nothing.
    ''' </summary>
    Private Sub IOTUtility_GetCurrentSignalsAndPatterns(ByRef atSymbolsLong() As VTBase80.tSymbol, ByRef anSignalsLong() As enuSignals, ByRef anPatternsLong() As enuPatternDirection, ByRef atSymbolsShort() As tSymbol, ByRef anSignalsShort() As enuSignals, ByRef anPatternsShort() As enuPatternDirection, ByRef bUseSecondList As Boolean) Implements IOTUtility.GetCurrentSignalsAndPatterns

        moSignalWatch.GetCurrentSignalsAndPatterns(atSymbolsLong, anSignalsLong, anPatternsLong, atSymbolsShort, anSignalsShort, anPatternsShort, bUseSecondList)

    End Sub

    Private Sub IOTUtility_EnableTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                                ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nAlertID As Integer, ByVal bEnable As Boolean, _
                                                ByVal nAlertLine As Short) Implements IOTUtility.EnableTrendlineAlert

        moSignalWatch.EnableTrendlineAlert(sSymbol, sCountry, sExchange, nSymbolType, nAlertID, bEnable, nAlertLine)

    End Sub

    Private Sub IOTUtility_RemoveTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                                ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean) Implements IOTUtility.RemoveTrendlineAlert

        moSignalWatch.RemoveTrendlineAlert(sSymbol, sCountry, sExchange, nSymbolType, nAlertID, bRemoveChart)

    End Sub

    Private Sub IOTUtility_RemoveFulcrum(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                         ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nFulcrumID As Integer) Implements IOTUtility.RemoveFulcrum

        moSignalWatch.RemoveFulcrum(sSymbol, sCountry, sExchange, nSymbolType, nFulcrumID)

    End Sub

    ''' <summary>
    ''' The caller's arrays are replaced only when at least one periodicity/compression pair is
    ''' loaded; on a count of zero or less they are left as passed in, and the Integer count is
    ''' widened to Long.
    ''' </summary>
    Private Function IOTUtility_LoadedPCs(ByRef anPeriodicities() As VTBase80.enuPeriodicity, ByRef anCompressions() As Short) As Long Implements IOTUtility.LoadedPCs

        Dim anComps() As Short
        Dim anPCs() As enuPeriodicity
        Dim nCount As Integer

        nCount = moSignalWatch.LoadedPCs(anPCs, anComps)

        If nCount > 0 Then
            anPeriodicities = anPCs
            anCompressions = anComps
        End If

        Return nCount

    End Function

    Private Sub IOTUtility_SetBroker(ByVal sBroker As String) Implements IOTUtility.SetBroker

        moSignalWatch.SetBroker(sBroker)

    End Sub

    ''' <summary>
    ''' Sim and Elite replay both count as simulated; Or evaluates both comparisons, reading Mode
    ''' twice.
    ''' </summary>
    Private Function IOTUtility_SimMode() As Boolean Implements IOTUtility.SimMode

        Return (moSignalWatch.Mode = enuMode.ELITEREPLAY) Or (moSignalWatch.Mode = enuMode.SIM)

    End Function

    Private Sub IOTUtility_RefreshRowFL(ByVal sSymbol As String) Implements IOTUtility.RefreshRowFL

        moSignalWatch.RefreshRowFL(sSymbol)

    End Sub

    ''' <summary>
    ''' Adds the symbol using its own symbol, country, exchange and type, returning whatever the
    ''' signal watch's AddSymbol reports.
    ''' </summary>
    Private Function IOTUtility_EnsureSymbolInFL(ByVal oSymbol As INSSymbol) As Boolean Implements IOTUtility.EnsureSymbolInFL

        Return moSignalWatch.AddSymbol(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType)

    End Function

    ''' <summary>
    ''' Changes the current chart to the requested symbol unless a chart with exactly this symbol,
    ''' exchange, type, periodicity and compression already exists.
    ''' </summary>
    Private Sub IOTUtility_ReplaceChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                        ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nPeriodicity As VTBase80.enuPeriodicity, _
                                        ByVal nCompression As Short) Implements IOTUtility.ReplaceChart

        If moSignalWatch.IsCharted(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression) Then
            Exit Sub
        End If

        ' In sim or Elite replay mode the global periodicity and compression are never changed;
        ' the chart is replaced at whatever settings are active.
        If Not IOTUtility_SimMode() Then
            ' A switch happens when either value differs from the main settings held in goGlobals:
            ' e.g. same periodicity but main compression 1 against a requested 5 triggers
            ' PeriodicityCompression before the replace.
            If (goGlobals.MainPeriodicity <> nPeriodicity) _
                Or (goGlobals.MainCompression <> nCompression) Then

                moSignalWatch.PeriodicityCompression(nPeriodicity, nCompression)
            End If
        End If

        ' Only the symbol is passed to ReplaceChart, so country, exchange and type take effect
        ' only through the IsCharted check above.
        Call moSignalWatch.ReplaceChart(sSymbol, True, True)

    End Sub

    Private Sub IOTUtility_PeriodicityCompression(ByVal nPeriodicity As VTBase80.enuPeriodicity, _
                                                  ByVal nCompression As Short) Implements IOTUtility.PeriodicityCompression

        moSignalWatch.PeriodicityCompression(nPeriodicity, nCompression)

    End Sub

    Private Sub IOTUtility_NotificationsAlert(ByVal bEnable As Boolean) Implements IOTUtility.NotificationsAlert

        moSignalWatch.NotificationsAlert(bEnable)

    End Sub

    Private Sub IOTUtility_PerformDalrizaSubCheck() Implements IOTUtility.PerformDalrizaSubCheck

        moSignalWatch.PerformDalrizaSubCheck()

    End Sub

    Private Sub IOTUtility_RefreshBrokerList() Implements IOTUtility.RefreshBrokerList

        moSignalWatch.RefreshBrokerList()

    End Sub

    Private Sub IOTUtility_MainWindowDetails(ByRef oWindow As IWindowInfo) Implements IOTUtility.MainWindowDetails

        moSignalWatch.MainWindowDetails(oWindow)

    End Sub

    Private Function IOTUtility_MainHandle() As Integer Implements IOTUtility.MainHandle

        Return moSignalWatch.MainHandle()

    End Function

    Private Sub IOTUtility_MainChartDetails(ByRef oWindow As IWindowInfo) Implements IOTUtility.MainChartDetails

        moSignalWatch.MainChartDetails(oWindow)

    End Sub

    ''' <summary>
    ''' Has no body, so it always returns False.
    ''' </summary>
    Private Function IOTUtility_ResetOpenPositions() As Boolean Implements IOTUtility.ResetOpenPositions

    End Function

    ''' <summary>
    ''' Has no body; the position passed in is ignored.
    ''' </summary>
    Private Sub IOTUtility_SetFLPositionValue(ByVal oPosition As VTBase80.IPosition) Implements IOTUtility.SetFLPositionValue

    End Sub

    ''' <summary>
    ''' Tells the signal watch which way the broker link changed, then always redraws all charts, on
    ''' both connect and disconnect.
    ''' </summary>
    Private Sub IOTUtility_RelayBrokerConnection(ByVal bConnection As Boolean) Implements VTBase80.IOTUtility.RelayBrokerConnection

        If bConnection = True Then
            moSignalWatch.BrokerReconnected()
        Else
            moSignalWatch.BrokerDisconnected()
        End If

        moSignalWatch.RefreshCharts()

    End Sub

    Private Sub IOTUtility_RelayEliteConnection(ByVal bConnection As Boolean) Implements VTBase80.IOTUtility.RelayEliteConnection

        ' Returns quietly if moSignalWatch has been cleared, such as after Dispose, instead of
        ' failing.
        If moSignalWatch Is Nothing Then
            Exit Sub
        End If

        moSignalWatch.EliteConnectionUpdate(bConnection)

    End Sub

    Private Function IOTUtility_DoBrokerageAgreementCheck() As Boolean Implements VTBase80.IOTUtility.DoBrokerageAgreementCheck

        Return moSignalWatch.DoBrokerageAgreementCheck()

    End Function

    ''' <summary>
    ''' All ByRef details are filled by the signal watch; the Boolean result is passed back
    ''' unchanged.
    ''' </summary>
    Private Function IOTUtility_CurrentOrderDetails(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                                    ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nPeriodicity As VTBase80.enuPeriodicity, _
                                                    ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, _
                                                    ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, _
                                                    ByRef sChartTemplate As String) As Boolean Implements VTBase80.IOTUtility.CurrentOrderDetails

        Return moSignalWatch.CurrentOrderDetails(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, dSignalDate, dEntryDate, nAdvisor, sClosestStop, fClosestStopLevel, sChartTemplate)

    End Function

    Private Sub IOTUtility_SwitchSessionsView(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType) Implements VTBase80.IOTUtility.SwitchSessionsView

        moSignalWatch.SwitchSessionsView(sSymbol, sCountry, sExchange, nSymbolType)

    End Sub

    Private ReadOnly Property IOTUtility_Mode() As VTBase80.enuMode Implements IOTUtility.Mode

        Get

            Return moSignalWatch.Mode

        End Get

    End Property

    ''' <summary>
    ''' Asks the signal watch for the main chart's window info and reads its Handle.
    ''' </summary>
    Private ReadOnly Property IOTUtility_ActiveChartHandle() As Integer Implements IOTUtility.ActiveChartHandle

        Get

            Dim oChartInfo As VTBase80.IWindowInfo = Nothing

            moSignalWatch.MainChartDetails(oChartInfo)

            If oChartInfo IsNot Nothing Then
                Return oChartInfo.Handle
            Else
                ' Nothing converted to Integer is 0, so a missing chart reads as handle 0.
                Return Nothing
            End If

        End Get

    End Property

    ''' <summary>
    ''' Asks goSecurity whether the user is authorized for PRO; a caught, filtered exception is
    ''' logged and the getter ends without a Return, yielding False.
    ''' </summary>
    Public ReadOnly Property ProUser() As Boolean Implements IOTUtility.ProUser

        Get
            Dim sError As String = String.Empty
            Dim lResult As Boolean
            Try
                lResult = goSecurity.AuthorizedPRO()
                Return lResult

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                ' Log it
                LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, _
                    False)
            End Try

        End Get

    End Property

    ''' <summary>
    ''' Returns the number captured in the constructor; the try block wraps only a field read.
    ''' </summary>
    Public ReadOnly Property CustNum() As Integer Implements IOTUtility.CustNum

        Get
            Dim sError As String = String.Empty
            Dim lResult As Integer
            Try
                lResult = mnCustNum
                Return lResult

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                ' Log it
                LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, _
                    False)

            End Try
        End Get

    End Property

    ''' <summary>
    ''' Outside Elite replay the normal profile name is used; in Elite replay the signal watch's
    ''' NewLabProfileName is returned instead.
    ''' </summary>
    Private ReadOnly Property IOTUtility_ProfileName() As String Implements IOTUtility.ProfileName

        Get

            If moSignalWatch.Mode <> VTBase80.enuMode.ELITEREPLAY Then
                Return moSignalWatch.ProfileName
            Else
                Return moSignalWatch.NewLabProfileName
            End If

        End Get

    End Property

#End Region

End Class
