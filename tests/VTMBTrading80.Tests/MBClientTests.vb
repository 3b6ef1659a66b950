Public Class MBClientTests

    ''' Connecting logs on to the desktop's quote and order servers, loads its accounts and
    ''' takes the desktop's default account as the client's.
    <Fact>
    Public Sub ConnectLoadsAccounts()
        Dim oWorld As New CDesktopWorld
        Dim sError As String = Nothing

        Assert.True(oWorld.Client.Connect("trader", "pa55", "My MB", "", 0, 0, 5, 0, "", "", sError), sError)
        Assert.True(oWorld.Client.Connected)
        Assert.Equal(New String() {"A1", "A2"}, oWorld.Client.AccountCollection.Accounts.Select(Function(o) o.AccountName).ToArray())
        Assert.Equal("A2", oWorld.Client.DefaultAccount.AccountName)
        Assert.True(oWorld.Client.AccountCollection.Account("A2").PermedForFutures)
        oWorld.Client.Disconnect()
        Assert.False(oWorld.Client.Connected)
    End Sub

    ''' A refused logon gives the client's own message.
    <Fact>
    Public Sub RefusedLogon()
        Dim oWorld As New CDesktopWorld
        Dim sError As String = Nothing

        Assert.False(oWorld.Client.Connect("trader", "wrong", "My MB", "", 0, 0, 5, 0, "", "", sError))
        Assert.Equal("Login failure, invalid User ID and/or Password given or connection could not be established.", sError)
        Assert.False(oWorld.Client.Connected)
    End Sub

    ''' A previous session of the same user, found at connect, is logged off and the client logs on.
    <Fact>
    Public Sub ConnectOverPreviousSession()
        Dim oWorld As New CDesktopWorld
        Dim oPrevious As New MiroliaDesktop.ComMgr
        Dim sError As String = Nothing

        Assert.True(oPrevious.DoLogin(1027, "trader", "pa55", ""))
        Assert.True(oWorld.Client.Connect("trader", "pa55", "My MB", "", 0, 0, 5, 0, "", "", sError), sError)
        oWorld.Client.Disconnect()
    End Sub

    ''' The order server closing after the quote server still ends the order session: the client's
    ''' open orders go.
    <Fact>
    Public Sub OrderServerCloseAfterQuoteServerClose()
        Dim oWorld As New CDesktopWorld
        Dim oClient As IBrokerClient = oWorld.Client
        Dim sError As String = Nothing

        Assert.True(oClient.Connect("trader", "pa55", "My MB", "", 0, 0, 5, 0, "", "", sError), sError)
        MiroliaDesktop.Desktop.DropServer(TelleRo.enumServerIndex.siQuotes)
        Assert.True(CDesktopWorld.Pump(Function() Not oClient.Connected))
        MiroliaDesktop.Desktop.DropServer(TelleRo.enumServerIndex.siOrders)
        Assert.True(CDesktopWorld.Pump(Function() oClient.OpenOrderCollection Is Nothing))
        oClient.Disconnect()
    End Sub

    ''' Submit, replace and cancel go to the desktop; its acknowledge, execute and reject events
    ''' move the client's open orders and positions, and closing the position sells what is held.
    <Fact>
    Public Sub OrdersAndPositions()
        Dim oWorld As New CDesktopWorld
        Dim oClient As IBrokerClient = oWorld.Client
        Dim sError As String = Nothing
        Dim sNumber As String = Nothing

        Assert.True(oClient.Connect("trader", "pa55", "My MB", "", 0, 0, 5, 0, "", "", sError), sError)

        ' A buy limit under the market stays open, acknowledged.
        Assert.True(oClient.PlaceOrder(CDesktopWorld.Order("A1", IOrder.enuOrderAction.Buy, IOrder.enuOrderType.Limit, 100, 45), sNumber))
        Assert.True(CDesktopWorld.Pump(Function() oClient.OpenOrderCollection.ContainsOrder(sNumber) AndAlso oWorld.Events.Lines.Contains("Acknowledged " & sNumber)))
        Assert.Equal(IOrder.enuOrderEvent.AckReceived, oClient.OpenOrderCollection.Order(sNumber).OrderEvent)

        ' Replaced above the market, it fills at 50 and opens the position.
        Assert.True(oClient.ReplaceOrder(sNumber, CDesktopWorld.Order("A1", IOrder.enuOrderAction.Buy, IOrder.enuOrderType.Limit, 100, 55), sError), sError)
        Assert.True(CDesktopWorld.Pump(Function() oWorld.Events.Lines.Contains("Executed " & sNumber)))
        Assert.False(oClient.OpenOrderCollection.ContainsOrder(sNumber))
        Dim oPosition As IPosition = oClient.OpenPositionCollection.SubPositionsByAccount("A1")(0)
        Assert.Equal(100.0F, oPosition.AggregateQuantity)
        Assert.Equal(50.0, oPosition.EntryPrice)

        ' A sell above the market is cancelled.
        Assert.True(oClient.PlaceOrder(CDesktopWorld.Order("A1", IOrder.enuOrderAction.Sell, IOrder.enuOrderType.Limit, 100, 60), sNumber))
        Assert.True(CDesktopWorld.Pump(Function() oClient.OpenOrderCollection.ContainsOrder(sNumber)))
        Assert.True(oClient.CancelOrder(sNumber, sError), sError)
        Assert.Contains("Removed " & sNumber, oWorld.Events.Lines)

        ' The desktop rejects an order for nothing; the client drops it with the reason.
        Assert.True(oClient.PlaceOrder(CDesktopWorld.Order("A1", IOrder.enuOrderAction.Buy, IOrder.enuOrderType.Limit, 0, 49), sNumber))
        Assert.True(CDesktopWorld.Pump(Function() oWorld.Events.Lines.Contains("Removed " & sNumber)))
        Assert.False(oClient.OpenOrderCollection.ContainsOrder(sNumber))

        ' Closing the position sells the 100 at the market; the position moves to the history.
        MiroliaDesktop.Desktop.GivePrice("ABC", 52)
        Assert.True(oClient.CloseEntirePosition("A1", "ABC", "US", "", enuSymbolType.enuSymbolTypeStock, False, sError), sError)
        Assert.True(CDesktopWorld.Pump(Function() oClient.OpenPositionCollection.NumPositions = 0))
        Dim oClosed As IPosition = oClient.HistPositionCollection.SubPositionsByAccount("A1")(0)
        Assert.Equal(52.0, oClosed.ExitPrice)
        Assert.Equal(2, oClosed.NumTransactions)

        ' Disconnected right after a fill, the client connects again.
        Assert.True(oClient.PlaceOrder(CDesktopWorld.Order("A1", IOrder.enuOrderAction.Buy, IOrder.enuOrderType.Market, 10), sNumber))
        Assert.True(CDesktopWorld.Pump(Function() oWorld.Events.Lines.Contains("Executed " & sNumber)))
        oClient.Disconnect()
        Assert.True(oClient.Connect("trader", "pa55", "My MB", "", 0, 0, 5, 0, "", "", sError), sError)
        oClient.Disconnect()
    End Sub

End Class
