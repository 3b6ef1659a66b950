Imports System.IO

''' Orders: built, classified by type, kept in the order collection and stored in their binary form.
Public Class OrderTests

    Private Shared Function NewOrder(ByVal sNumber As String, ByVal sAccount As String, ByVal sSymbol As String, ByVal nType As IOrder.enuOrderType) As IOrder
        Dim oOrder As IOrder = New COrder
        oOrder.OrderNumber = sNumber
        oOrder.Token = "T" & sNumber
        oOrder.AccountName = sAccount
        oOrder.Symbol = sSymbol
        oOrder.Country = "US"
        oOrder.Exchange = "NYSE"
        oOrder.SymbolType = enuSymbolType.enuSymbolTypeStock
        oOrder.UnderlyerSymbol = sSymbol
        oOrder.UnderlyerCountry = "US"
        oOrder.UnderlyerExchange = "NYSE"
        oOrder.UnderlyerSymbolType = enuSymbolType.enuSymbolTypeStock
        oOrder.OrderType = nType
        oOrder.OrderAction = IOrder.enuOrderAction.enuBuy
        oOrder.Quantity = 100
        Return oOrder
    End Function

    ''' A stop-limit is both a limit and a stop order; bar-on-open counts as market; only the trailing stop trails.
    <Fact>
    Public Sub OrderTypesAreClassified()
        Assert.True(COrderUtils.IsMarketOrder(IOrder.enuOrderType.enuMarket))
        Assert.True(COrderUtils.IsMarketOrder(IOrder.enuOrderType.enuBarOpen))
        Assert.False(COrderUtils.IsMarketOrder(IOrder.enuOrderType.enuLimit))
        Assert.True(COrderUtils.IsLimitOrder(IOrder.enuOrderType.enuStopLimit))
        Assert.True(COrderUtils.IsStopOrder(IOrder.enuOrderType.enuStopLimit))
        Assert.True(COrderUtils.IsLimitOrder(IOrder.enuOrderType.enuReserveDisc))
        Assert.False(COrderUtils.IsStopOrder(IOrder.enuOrderType.enuTrailingStop))
        Assert.True(COrderUtils.IsTrailingOrder(IOrder.enuOrderType.enuTrailingStop))
        Assert.True(COrderUtils.IsTTOOrder(IOrder.enuOrderType.enuTTOOrder))
        ' The close types the order helpers name apart are different members.
        Assert.Equal("Conditional Limit", COrderUtils.OrderTypeToString(IOrder.enuOrderType.enuCondOrdLimit))
        Assert.Equal("Limit on Close", COrderUtils.OrderTypeToString(IOrder.enuOrderType.enuLimitClose))
        Assert.Equal("Short", COrderUtils.OrderActionToString(IOrder.enuOrderAction.SellShort))
    End Sub

    ''' The collection finds orders by number, token and account, ignores a repeated number and lists executed orders from a date.
    <Fact>
    Public Sub OrdersAreKeptInTheCollection()
        Dim colOrders As IOrderCollection = New COrderCollection
        Dim oFilled As IOrder = NewOrder("2", "Acct", "XYZ", IOrder.enuOrderType.enuMarket)
        Dim oSecond As IOrder = NewOrder("1", "Other", "XYZ", IOrder.enuOrderType.enuLimit)

        colOrders.AddOrder("1", NewOrder("1", "Acct", "ABC", IOrder.enuOrderType.enuLimit))
        colOrders.AddOrder("1", oSecond)
        oFilled.OrderEvent = IOrder.enuOrderEvent.enuOrderExecuted
        oFilled.ExecutionDate = #3/2/2020#
        colOrders.AddOrder("2", oFilled)

        Assert.Equal(2, colOrders.NumOrders)
        Assert.Equal("ABC", colOrders.Order("1").Symbol)
        Assert.Null(colOrders.Order("3"))
        Assert.Same(oFilled, colOrders.OrderByToken("t2"))
        Assert.Equal(2, colOrders.OrdersByAccount("ACCT").Count)
        Assert.Single(colOrders.ExecutedOrdersByUnderlyer("Acct", "xyz", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, #3/2/2020#))
        Assert.Empty(colOrders.ExecutedOrdersByUnderlyer("Acct", "XYZ", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, #3/3/2020#))
        colOrders.RemoveOrder("1")
        Assert.False(colOrders.ContainsOrder("1"))
    End Sub

    ''' An order written and read back is equal to itself, option contract included.
    <Fact>
    Public Sub OrderIsStoredAndReadBack()
        Dim oOrder As IOrder = NewOrder("42", "Acct", "ABC", IOrder.enuOrderType.enuStopLimit)
        Dim oOption As IOption = New COption
        Dim oRead As IOrder = New COrder
        Dim oStream As New MemoryStream

        oOrder.SymbolType = enuSymbolType.enuSymbolTypeOption
        oOption.Symbol = "ABC 200619C00050000"
        oOption.Call = True
        oOption.StrikePrice = 50
        oOption.ExpirationDate = #6/19/2020#
        oOrder.OptionContract = oOption
        oOrder.LimitPrice = 51.25
        oOrder.StopPrice = 50.5
        oOrder.TimeInForce = IOrder.enuTimeInForce.enuGTC
        oOrder.OrderDate = #3/2/2020 10:30:00 AM#
        oOrder.Message = "working"

        Using oWriter As New BinaryWriter(oStream)
            oOrder.ToBinary(oWriter)
            oWriter.Flush()
            oStream.Position = 0
            Using oReader As New BinaryReader(oStream)
                oRead.FromBinary(oReader)
                Assert.Equal(oStream.Length, oStream.Position)
            End Using
        End Using

        Assert.Equal(0, oRead.CompareTo(oOrder))
        Assert.Equal(51.25, oRead.LimitPrice)
        Assert.Equal(IOrder.enuTimeInForce.enuGTC, oRead.TimeInForce)
        Assert.Equal(#3/2/2020 10:30:00 AM#, oRead.OrderDate)
        Assert.Equal(0, oRead.OptionContract.CompareTo(oOption))
        ' A fresh order reads back equal as well (its empty dates are ones the binary form holds).
        Dim oEmpty As IOrder = New COrder
        Dim oStream2 As New MemoryStream
        Dim oCopy As IOrder = New COrder
        oEmpty.ToBinary(New BinaryWriter(oStream2))
        oStream2.Position = 0
        oCopy.FromBinary(New BinaryReader(oStream2))
        Assert.Equal(0, oCopy.CompareTo(oEmpty))
    End Sub

    ''' Simulated fills: a stop that the bar gaps through fills at the open, a buy limit below an open fills at the limit.
    <Fact>
    Public Sub FillPricesFollowTheOrderRules()
        Dim nSell As IOrder.enuOrderAction = IOrder.enuOrderAction.enuSell
        Dim nBuy As IOrder.enuOrderAction = IOrder.enuOrderAction.enuBuy

        Assert.Equal(29.0, COrderUtils.GetFillPrice(IOrder.enuOrderType.enuStopMarket, nSell, False, 30, 0, 0, 29, 29.5, 28, 29.2, False))
        Assert.Equal(30.0, COrderUtils.GetFillPrice(IOrder.enuOrderType.enuStopMarket, nSell, False, 30, 0, 0, 31, 31.5, 29, 29.2, False))
        Assert.Equal(20.0, COrderUtils.GetFillPrice(IOrder.enuOrderType.enuLimit, nBuy, False, 0, 20, 0, 21, 21.5, 19, 20.5, False))
        Assert.Equal(19.5, COrderUtils.GetFillPrice(IOrder.enuOrderType.enuLimit, nBuy, False, 0, 20, 0, 19.5, 21, 19, 20, False))
        ' Long position, loss stop at 48, bar opening at 50 and reaching 47: filled at the stop.
        Assert.Equal(48.0, COrderUtils.GetFillPrice(IOrder.enuOrderType.enuMarket, nSell, False, 48, 0, 100, 50, 51, 47, 49, False))
        ' The plain overload prices no stop-limit; the class overload does.
        Assert.Equal(0.0, COrderUtils.GetFillPrice(IOrder.enuOrderType.enuStopLimit, nBuy, False, 19, 20, 0, 19.5, 21, 19, 20, False))
        Assert.Equal(19.5, COrderUtils.GetFillPrice(IOrder.enuOrderClass.enuStockFuture, IOrder.enuOrderType.enuStopLimit, nBuy, False, False, False, 19, 20, 0, 19.5, 21, 19, 20, False))
        Assert.Equal(10.0, COrderUtils.RoundPrice(10.125, 0.25))
    End Sub

    ''' Paper order support: bonds take only market-type orders, stocks all seven types.
    <Fact>
    Public Sub BaseOrderSupportLimitsBondsToMarketOrders()
        Dim oSupport As IOrderSupport = COrderUtils.GetBaseOrderSupport()

        Assert.True(oSupport.PaperBased)
        Assert.Equal(7, oSupport.NumSupportedOrderTypes(enuSymbolType.enuSymbolTypeStock))
        Assert.True(oSupport.IsOrderTypeSupported(enuSymbolType.enuSymbolTypeComposite, IOrder.enuOrderType.enuMarketClose))
        Assert.False(oSupport.IsOrderTypeSupported(enuSymbolType.enuSymbolTypeComposite, IOrder.enuOrderType.enuLimit))
        Assert.True(oSupport.IsOrderTIFSupported(enuSymbolType.enuSymbolTypeStock, IOrder.enuOrderType.enuLimit, IOrder.enuTimeInForce.enuGTC))
        Assert.False(oSupport.IsOrderTIFSupported(enuSymbolType.enuSymbolTypeStock, IOrder.enuOrderType.enuLimit, IOrder.enuTimeInForce.enuIOC))
        Assert.True(oSupport.IsOrderRouteSupported(enuSymbolType.enuSymbolTypeStock, IOrder.enuOrderType.enuMarket, "default"))
    End Sub

End Class
