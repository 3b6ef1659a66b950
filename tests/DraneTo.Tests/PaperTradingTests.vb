Public Class PaperTradingTests

    ''' The broker window (View > Brokerage) of a paper account: an order placed in it stays open
    ''' below the market, is filled when edited to a limit above it, and further orders are
    ''' cancelled one by one and all at once for the account. What the window did is stored.
    <Fact>
    Public Sub OrdersFromTheBrokerWindow()
        Dim oWorld As New CPaperWorld
        Dim oClient As IBrokerClient = oWorld.Client
        Dim oWindow As VTBrokerageUI80.frmBrokerManager
        Dim sToken As String = ""

        oWorld.SetBars("ABC", {48, 51, 47, 49}, {49, 51, 48, 50})
        Assert.True(oClient.Connect("", "", "", "", 0, 0, 0, 0, "", "", ""))
        oWorld.AddAccount("Acct", 10000, 1)
        oClient.ShowOrderInfo()
        oWindow = CWindow.Open(Of VTBrokerageUI80.frmBrokerManager)()

        CWindow.WhenShown(Of VTBrokerageUI80.frmOrderSetup)(Sub(oDialog)
                                                                  CWindow.FieldAfter(oDialog, "Symbol:").Text = "abc"
                                                                  CType(CWindow.FieldAfter(oDialog, "Order type:"), ComboBox).SelectedItem = IOrder.enuOrderType.enuLimit
                                                                  CType(CWindow.FieldAfter(oDialog, "Action:"), ComboBox).SelectedItem = IOrder.enuOrderAction.enuBuy
                                                                  CWindow.FieldAfter(oDialog, "Quantity:").Text = "100"
                                                                  CWindow.FieldAfter(oDialog, "Limit price:").Text = "40"
                                                              End Sub)
        Assert.Empty(CWindow.MessagesOf(Sub() CWindow.Find(Of Button)(oWindow, "Place...").PerformClick()))
        Assert.Equal(1, oClient.OpenOrderCollection.NumOrders)
        Assert.Equal(IOrder.enuOrderEvent.enuOrderAcknowleged, oClient.OpenOrderCollection.Orders(0).OrderEvent)

        CWindow.WhenShown(Of VTBrokerageUI80.frmOrderSetup)(Sub(oDialog) CWindow.FieldAfter(oDialog, "Limit price:").Text = "55")
        CWindow.SelectFirst(oWindow, "Orders")
        Assert.Empty(CWindow.MessagesOf(Sub() CWindow.Find(Of Button)(oWindow, "Edit...").PerformClick()))
        Assert.Equal(0, oClient.OpenOrderCollection.NumOrders)
        Dim oFilled As IOrder = oClient.HistOrderCollection.Orders(0)
        Assert.Equal(IOrder.enuOrderEvent.enuOrderExecuted, oFilled.OrderEvent)
        ' The market was at 50, under the new limit: the buy fills there, paying 5 commission.
        Assert.Equal(50.0, oFilled.ExecutionPrice)
        Assert.Equal(100.0F, oClient.OpenPositionCollection.SubPositionsByAccount("Acct")(0).AggregateQuantity)
        Assert.Equal(4995.0, oClient.AccountCollection.Account("Acct").CurrentCash)

        Assert.True(oClient.PlaceOrder(CPaperWorld.Order("Acct", "ABC", IOrder.enuOrderAction.enuBuy, IOrder.enuOrderType.enuLimit, 10, 30), sToken))
        Assert.True(oClient.PlaceOrder(CPaperWorld.Order("Acct", "ABC", IOrder.enuOrderAction.enuBuy, IOrder.enuOrderType.enuLimit, 10, 31), sToken))
        CWindow.SelectFirst(oWindow, "Orders")
        CWindow.Find(Of Button)(oWindow, "Cancel").PerformClick()
        Assert.Equal(1, oClient.OpenOrderCollection.NumOrders)
        CWindow.Find(Of Button)(oWindow, "Cancel All").PerformClick()
        Assert.Equal(0, oClient.OpenOrderCollection.NumOrders)
        Assert.Equal(2, oClient.HistOrderCollection.Orders.FindAll(Function(o) o.OrderEvent = IOrder.enuOrderEvent.enuOrderCanceled).Count)

        ' Connecting again reads back what was stored.
        oClient.Disconnect()
        oClient.Connect("", "", "", "", 0, 0, 0, 0, "", "", "")
        Assert.Equal(3, oClient.HistOrderCollection.NumOrders)
        Assert.Equal(4995.0, oClient.AccountCollection.Account("Acct").CurrentCash)
        Assert.Equal(100.0F, oClient.OpenPositionCollection.SubPositions(0).AggregateQuantity)
        oClient.Dispose()
    End Sub

    ''' The broker window's New...: an account without a name is refused with the client's reason;
    ''' one named opens with its cash and the paper client's margin, and is read back when the
    ''' client connects again.
    <Fact>
    Public Sub NewAccountFromTheBrokerWindow()
        Dim oClient As IBrokerClient = New CPaperWorld().Client
        Dim oWindow As VTBrokerageUI80.frmBrokerManager

        oClient.Connect("", "", "", "", 0, 0, 0, 0, "", "", "")
        oClient.ShowAccountInfo()
        oWindow = CWindow.Open(Of VTBrokerageUI80.frmBrokerManager)()
        For Each sName As String In {"", "PaperA"}
            CWindow.WhenShown(Of Form)(Sub(oDialog)
                                           CWindow.FieldAfter(oDialog, "Account name:").Text = sName
                                           CWindow.FieldAfter(oDialog, "Starting cash:").Text = "100000"
                                       End Sub)
            Assert.Equal(If(sName = "", {"An account needs a name."}, {}), CWindow.MessagesOf(Sub() CWindow.Find(Of Button)(oWindow, "New...").PerformClick()))
        Next
        Assert.Equal({"PaperA"}, oClient.AccountCollection.Accounts.Select(Function(o) o.AccountName).ToArray())
        Assert.Equal(0.5, oClient.AccountCollection.Account("PaperA").Margin)

        oClient.Disconnect()
        oClient.Connect("", "", "", "", 0, 0, 0, 0, "", "", "")
        Assert.Equal(100000.0, oClient.AccountCollection.Account("PaperA").CurrentCash)
        oClient.Dispose()
    End Sub

    ''' A market buy fills at the last price and moves cash, equity and buying power (margin 50%);
    ''' a sell stop below the market waits for a bar that reaches it and closes the position with
    ''' its profit realized. Orders the paper broker refuses say why.
    <Fact>
    Public Sub FillsMovePositionsAndBalance()
        Dim oWorld As New CPaperWorld
        Dim oClient As IBrokerClient = oWorld.Client
        Dim oAccount As IAccount
        Dim sMessage As String = ""

        oWorld.SetBars("ABC", {48, 51, 47, 49}, {49, 51, 48, 50})
        oClient.Connect("", "", "", "", 0, 0, 0, 0, "", "", "")
        oWorld.AddAccount("Acct", 10000, 0.5)
        oAccount = oClient.AccountCollection.Account("Acct")

        Assert.False(oClient.PlaceOrder(CPaperWorld.Order("Acct", "ABC", IOrder.enuOrderAction.enuSell, IOrder.enuOrderType.enuMarket, 100), sMessage))
        Assert.Equal("There is no long position of 100 in 'ABC' to sell.", sMessage)
        Assert.False(oClient.PlaceOrder(CPaperWorld.Order("Acct", "ZZZ", IOrder.enuOrderAction.enuBuy, IOrder.enuOrderType.enuMarket, 100), sMessage))
        Assert.Equal("The entered symbol 'ZZZ' could not be found.", sMessage)

        Assert.True(oClient.PlaceOrder(CPaperWorld.Order("Acct", "ABC", IOrder.enuOrderAction.enuBuy, IOrder.enuOrderType.enuMarket, 100), sMessage))
        Assert.Equal(4995.0, oAccount.CurrentCash)
        Assert.Equal(9995.0, oAccount.CurrentEquity)
        Assert.Equal(14990.0, oAccount.CurrentBP)
        Assert.False(oClient.PlaceOrder(CPaperWorld.Order("Acct", "ABC", IOrder.enuOrderAction.enuBuy, IOrder.enuOrderType.enuMarket, 1000), sMessage))
        Assert.Equal("The buying power of account 'Acct' (14990.00) does not cover the order.", sMessage)

        Assert.True(oClient.PlaceOrder(CPaperWorld.Order("Acct", "ABC", IOrder.enuOrderAction.enuSell, IOrder.enuOrderType.enuStopMarket, 100, dStop:=45), sMessage))
        Assert.Equal(1, oClient.OpenOrderCollection.NumOrders)

        ' The next bar trades down through the stop, which fills at 45.
        oWorld.SetBars("ABC", {48, 51, 47, 49}, {49, 51, 48, 50}, {46, 47, 44, 45.5F})
        CType(oClient, INSAnalyzeNotify).NotifyVote("ABC", "US", "", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodDaily, 1, "", "", 0, 0, 0, 0, 0, 0, 0, 0)
        Assert.Equal(0, oClient.OpenOrderCollection.NumOrders)
        Assert.Equal(0, oClient.OpenPositionCollection.NumPositions)
        Dim oClosed As IPosition = oClient.HistPositionCollection.SubPositionsByAccount("Acct")(0)
        Assert.Equal(45.0, oClosed.ExitPrice)
        Assert.Equal(-510.0, oClosed.RealizedPL)
        Assert.Equal(9490.0, oAccount.CurrentCash)
        Assert.Equal(-510.0, oAccount.RealizedPL)
        Assert.Equal(18980.0, oAccount.CurrentBP)
        oClient.Dispose()
    End Sub

End Class
