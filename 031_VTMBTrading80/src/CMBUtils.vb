''' <summary>
''' Translation between the program's orders, accounts, positions and routes and those of the MB
''' Trading desktop (whose codes are TordeRex.enumOrderValue and enumHistoryEvent).
''' </summary>
Public Class CMBUtils

    ''' <summary>
    ''' MB Trading's symbol translations in the brokerage settings (CVendorUtils): vendor 12, the
    ''' id its statements are imported under; futures and indexes share its table.
    ''' </summary>
    Public Const FuturesTranslationID As Integer = 12
    Public Const IndexTranslationID As Integer = 12

    Private Sub New()
    End Sub

    ''' <summary>
    ''' MB has no cover side: a cover is a buy.
    ''' </summary>
    Public Shared Function GetMBOrderAction(ByVal nOrderAction As IOrder.enuOrderAction) As Integer
        Select Case nOrderAction
            Case IOrder.enuOrderAction.Buy, IOrder.enuOrderAction.BuyToCover : Return TordeRex.enumOrderValue.ovBuy
            Case IOrder.enuOrderAction.Sell : Return TordeRex.enumOrderValue.ovSell
            Case IOrder.enuOrderAction.SellShort : Return TordeRex.enumOrderValue.ovSellShort
        End Select
        Return 0
    End Function

    Public Shared Function GetMBTimeInForce(ByVal nTIF As IOrder.enuTimeInForce) As Integer
        Select Case nTIF
            Case IOrder.enuTimeInForce.Day : Return TordeRex.enumOrderValue.ovDay
            Case IOrder.enuTimeInForce.GoodTillCancel : Return TordeRex.enumOrderValue.ovGTC
            Case IOrder.enuTimeInForce.RightNow : Return TordeRex.enumOrderValue.ovIOC
            Case IOrder.enuTimeInForce.FillOrKill : Return TordeRex.enumOrderValue.ovFOK
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' The desktop's order type of a program order type; 0 (which the desktop refuses) for a type
    ''' it has none for. Closing a position is a market order; the trailing kinds are its trailing
    ''' stop.
    ''' </summary>
    Public Shared Function GetMBOrderType(ByVal nOrderType As IOrder.enuOrderType) As Integer
        Select Case nOrderType
            Case IOrder.enuOrderType.Market, IOrder.enuOrderType.MarketClose : Return TordeRex.enumOrderValue.ovMarket
            Case IOrder.enuOrderType.Limit : Return TordeRex.enumOrderValue.ovLimit
            Case IOrder.enuOrderType.Stop : Return TordeRex.enumOrderValue.ovStop
            Case IOrder.enuOrderType.StopLimit : Return TordeRex.enumOrderValue.ovStopLimit
            Case IOrder.enuOrderType.TrailingStop, IOrder.enuOrderType.PercentTrailingStop, IOrder.enuOrderType.TrailingStopLimit : Return TordeRex.enumOrderValue.ovTrailingStop
        End Select
        Return 0
    End Function

    Public Shared Function GetMBVolumeType() As Integer
        Return TordeRex.enumOrderValue.ovNormalVolume
    End Function

    ''' <summary>
    ''' What an order history record tells: a fill, a rejection or a cancellation.
    ''' </summary>
    Public Shared Function GetNSOrderEvent(ByVal nEvent As Integer) As IOrder.enuOrderEvent
        Select Case nEvent
            Case TordeRex.enumHistoryEvent.heExecute : Return IOrder.enuOrderEvent.ExecReceivedFilled
            Case TordeRex.enumHistoryEvent.heReject : Return IOrder.enuOrderEvent.ExecReceivedRejected
            Case TordeRex.enumHistoryEvent.heCancel : Return IOrder.enuOrderEvent.OENTEVT_CANCELD
        End Select
        Return IOrder.enuOrderEvent.AckReceived
    End Function

    ''' <summary>
    ''' The desktop's symbol forms: "/ES..." is a future, "EUR/USD" forex, anything else a stock.
    ''' </summary>
    Public Shared Function GetSymbolType(ByVal oMBAccount As TordeRex.MiroliaAccount, ByVal sSymbol As String) As enuSymbolType
        If sSymbol.StartsWith("/") Then Return enuSymbolType.Futures
        If sSymbol.Contains("/") Then Return enuSymbolType.Forex
        Return enuSymbolType.Stock
    End Function

    ''' <summary>
    ''' The account is known by its MB account name; it is loaded once MB has it enabled.
    ''' </summary>
    Public Shared Sub SetAccountDetails(ByVal oAccount As IAccount, ByVal oMBAccount As TordeRex.MiroliaAccount)
        oAccount.AccountName = oMBAccount.Account
        oAccount.AccountNumber = oMBAccount.Account
        oAccount.PermedForEquities = oMBAccount.PermedForEquities
        oAccount.PermedForFutures = oMBAccount.PermedForFutures
        oAccount.PermedForForex = oMBAccount.PermedForForex
        oAccount.Loaded = (oMBAccount.State = TordeRex.enumAcctState.MIROLIA_ACCT_ENABLED)
    End Sub

    ''' <summary>
    ''' A working order as the desktop has it: side, type, time in force, quantities, prices and
    ''' route. It reads as acknowledged until shares fill.
    ''' </summary>
    Public Shared Sub SetOpenOrderDetails(ByVal oOrder As IOrder, ByVal oMBOpenOrder As TordeRex.MiroliaOpenOrder)
        With oMBOpenOrder
            oOrder.OrderNumber = .OrderNumber
            If String.IsNullOrEmpty(oOrder.Token) Then oOrder.Token = .OrderNumber
            Select Case .BuySell
                Case TordeRex.enumOrderValue.ovBuy : oOrder.OrderAction = IOrder.enuOrderAction.Buy
                Case TordeRex.enumOrderValue.ovSell : oOrder.OrderAction = IOrder.enuOrderAction.Sell
                Case TordeRex.enumOrderValue.ovSellShort : oOrder.OrderAction = IOrder.enuOrderAction.SellShort
            End Select
            Select Case .OrderType
                Case TordeRex.enumOrderValue.ovMarket : oOrder.OrderType = IOrder.enuOrderType.Market
                Case TordeRex.enumOrderValue.ovLimit : oOrder.OrderType = IOrder.enuOrderType.Limit
                Case TordeRex.enumOrderValue.ovStop : oOrder.OrderType = IOrder.enuOrderType.Stop
                Case TordeRex.enumOrderValue.ovStopLimit : oOrder.OrderType = IOrder.enuOrderType.StopLimit
                Case TordeRex.enumOrderValue.ovTrailingStop : oOrder.OrderType = IOrder.enuOrderType.TrailingStop
            End Select
            Select Case .TimeInForce
                Case TordeRex.enumOrderValue.ovDay : oOrder.TimeInForce = IOrder.enuTimeInForce.Day
                Case TordeRex.enumOrderValue.ovGTC : oOrder.TimeInForce = IOrder.enuTimeInForce.GoodTillCancel
                Case TordeRex.enumOrderValue.ovIOC : oOrder.TimeInForce = IOrder.enuTimeInForce.RightNow
                Case TordeRex.enumOrderValue.ovFOK : oOrder.TimeInForce = IOrder.enuTimeInForce.FillOrKill
            End Select
            oOrder.Quantity = .Quantity
            oOrder.QuantityFilled = .SharesFilled
            oOrder.QuantityRemaining = .Quantity - .SharesFilled
            oOrder.LimitPrice = If(COrderUtils.IsLimitOrder(oOrder.OrderType), .Price, 0)
            oOrder.StopPrice = .StopPrice
            oOrder.Route = .Market
            oOrder.Submitted = True
            oOrder.Acknowledged = True
            oOrder.Replaceable = True
            If oOrder.OrderDate = Date.MinValue Then oOrder.OrderDate = Now
            If .Quantity > 0 AndAlso .SharesFilled >= .Quantity Then
                oOrder.OrderEvent = IOrder.enuOrderEvent.ExecReceivedFilled
            ElseIf .SharesFilled > 0 Then
                oOrder.OrderEvent = IOrder.enuOrderEvent.ExecReceivedPartialyFilled
            Else
                oOrder.OrderEvent = IOrder.enuOrderEvent.AckReceived
            End If
        End With
    End Sub

    ''' <summary>
    ''' A history record of the order: a fill gives the shares filled so far (the last fill being
    ''' what they grew by) at its price; a rejection its reason.
    ''' </summary>
    Public Shared Sub SetHistOrderDetails(ByVal oOrder As IOrder, ByVal oMBHistOrder As TordeRex.MiroliaOrderHistory)
        Dim fFilledBefore As Single = oOrder.QuantityFilled

        With oMBHistOrder
            oOrder.OrderEvent = GetNSOrderEvent(.Event)
            oOrder.Message = .Message
            If .Event = TordeRex.enumHistoryEvent.heExecute Then
                oOrder.Quantity = .Quantity
                oOrder.QuantityFilled = .SharesFilled
                oOrder.QuantityFilledLast = .SharesFilled - fFilledBefore
                oOrder.QuantityRemaining = .Quantity - .SharesFilled
                oOrder.ExecutionPrice = .Price
                oOrder.ExecutionDate = Now
                oOrder.LastPrice = .Price
            End If
        End With
    End Sub

    ''' <summary>
    ''' The shares held, closeable and pending; the entry price is the client's to set.
    ''' </summary>
    Public Shared Sub SetPositionDetails(ByVal oSubPosition As IPosition, ByVal oMBPosition As TordeRex.MiroliaPosition)
        oSubPosition.AggregateQuantity = oMBPosition.AggregatePosition
        oSubPosition.CloseableQuantity = oMBPosition.CloseableShares
        oSubPosition.PendingBuyQuantity = oMBPosition.PendingBuyShares
        oSubPosition.PendingSellQuantity = oMBPosition.PendingSellShares
    End Sub

    ''' <summary>
    ''' The route's name and the order types and times in force the desktop says it takes.
    ''' </summary>
    Public Shared Sub SetRouteDetails(ByVal oRoute As IRoute, ByVal oMBRoute As TordeRex.MiroliaRoute)
        Dim oMBTradingRoute As CMBRoute = CType(oRoute, CMBRoute)
        Dim nMBCode As Integer

        oRoute.Name = oMBRoute.Name
        For Each nType As IOrder.enuOrderType In New IOrder.enuOrderType() {IOrder.enuOrderType.Market, IOrder.enuOrderType.MarketClose, IOrder.enuOrderType.Limit, IOrder.enuOrderType.Stop, IOrder.enuOrderType.StopLimit, _
                                                                          IOrder.enuOrderType.TrailingStop, IOrder.enuOrderType.PercentTrailingStop, IOrder.enuOrderType.TrailingStopLimit}
            nMBCode = GetMBOrderType(nType)
            oMBTradingRoute.AllowOrderType(nType, nMBCode <> 0 AndAlso oMBRoute.IsAllowableOrderType(nMBCode))
        Next
        For Each nTIF As IOrder.enuTimeInForce In New IOrder.enuTimeInForce() {IOrder.enuTimeInForce.Day, IOrder.enuTimeInForce.GoodTillCancel, IOrder.enuTimeInForce.RightNow, IOrder.enuTimeInForce.FillOrKill}
            oMBTradingRoute.AllowTIF(nTIF, oMBRoute.IsAllowableTif(GetMBTimeInForce(nTIF)))
        Next
        oRoute.AllowReplace = True
    End Sub

End Class
