Imports VTBase80
Imports VTReportingEngine80

''' The tests share the program's globals (results database, profile), so they run one at a time.
<Collection("Profile")>
Public Class OrdersTests

    <Fact>
    Public Sub OrdersAreStoredPerSymbolAndReadBack()
        Dim oFixture As New OrdersFixture
        Dim oOpen As COrderStrategy = OrdersFixture.Trade(True, 52, 10, 58, 11)
        oOpen.nExitExecution = enuExecution.exNone
        OrdersFixture.Save("Trend", New CTestDP("MSFT", "NASDAQ"), New COrderStrategy() { _
            OrdersFixture.Trade(True, 5, 10, 10, 12, 0.5, "Breakout"), OrdersFixture.Trade(False, 15, 20, 18, 22, 0.5), _
            OrdersFixture.Trade(True, 45, 10, 50, 9, 0, "signal"), oOpen})
        OrdersFixture.Save("Trend", New CTestDP("IBM", "NYSE"), New COrderStrategy() {OrdersFixture.Trade(True, 30, 10, 35, 10.5)})
        OrdersFixture.Save("Trend", New CTestDP("XYZ", "NYSE"), New COrderStrategy() {OrdersFixture.Trade(True, 30, 10, 35, 10.5)})

        Dim oOrders As New COrders
        oOrders.Initialize("Trend", OrdersFixture.Settings())
        oOrders.LoadOrdersForSymbol("MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodDaily, 1)
        Dim oMSFT As COrderData = oOrders.OrderData(0)
        ' The open trade (no exit) is not kept; the others keep their bars, window and fills.
        Assert.Equal(3, oMSFT.aoOrders.Length)
        Assert.Equal(40, oMSFT.nBTLength)
        Assert.Equal(20, oMSFT.nFTLength)
        With oMSFT.aoOrders(0)
            Assert.Equal(#1/7/2020#, .dEntryDate)
            Assert.Equal(#1/12/2020#, .dExitDate)
            Assert.True(.bBackTest)
            Assert.Equal(8.0F, .fLowestLow)
            Assert.Equal("Breakout", .aoOrderTradePlan(0).sCondition)
            Assert.Equal("Exit", .aoOrderTradePlan(1).sCondition)
            Assert.Equal(0.5F, .aoOrderTradePlan(1).fCommissions)
        End With
        Assert.False(oMSFT.aoOrders(2).bBackTest)
        Assert.Equal("Signal", oMSFT.aoOrders(2).aoOrderTradePlan(0).sCondition)

        ' Each condition is stored once (in any letter case) and the fills keep its index.
        Dim rsConditions As dao.Recordset = VTDataStoreAPI80.goDBResults().OpenRecordset("SELECT [Condition] FROM [ConditionInfo] ORDER BY [ConditionIndex]")
        Dim asConditions As New List(Of String)
        Do While Not rsConditions.EOF
            asConditions.Add(CStr(rsConditions("Condition").Value))
            rsConditions.MoveNext()
        Loop
        Assert.Equal(New String() {"Breakout", "Exit", "Signal"}, asConditions.ToArray)

        ' Loading by time frame takes the focus list's symbols only (XYZ is not in it).
        oOrders.LoadOrders(enuPeriodicity.enuPeriodDaily, 1)
        Assert.Equal(4, oOrders.NumOrders(enuTradeTypes.enuBoth))
        Assert.Equal(1, oOrders.NumOrders(enuTradeTypes.enuShorts))
        Assert.Equal(New String() {"IBM", "MSFT"}, oOrders.GetSymbols(enuPeriodicity.enuPeriodDaily, 1))
        Assert.Equal(1, oOrders.NumberofTrades("IBM", True, enuTradeTypes.enuBoth))

        oOrders.DeleteSymbolOrders("IBM", "US", enuSymbolType.enuSymbolTypeStock)
        oOrders.LoadOrders(enuPeriodicity.enuPeriodDaily, 1)
        Assert.Equal(3, oOrders.NumOrders(enuTradeTypes.enuBoth))
        oOrders.Dispose()
        Assert.False(modOTError.ErrorOccurred())
    End Sub

End Class
