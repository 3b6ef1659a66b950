Public Class ProfitTests

    Private Shared Function NewProfitData(ByVal nType As enuSymbolType, ByVal dPriceFactor As Double, ByVal dMargin As Double) As CProfitData
        Dim oData As New CProfitData
        oData.SymbolType = nType
        oData.PriceFactor = dPriceFactor
        oData.DefaultMargin = dMargin
        oData.DefaultExchangeRate = 1
        oData.Leverage = 100
        Return oData
    End Function

    ''' A stock trade's commissions and its gross, net and yearly returns.
    <Fact>
    Public Sub StockCommissionsAndProfit()
        Dim oData As CProfitData = NewProfitData(enuSymbolType.enuSymbolTypeStock, 1, 0)
        Dim tCommissions As TypeTradeCommissions
        tCommissions.nCalculationMethod = enuCalculationMethod.enuPercentOfPrice
        tCommissions.fEntryCommission = 0.1
        tCommissions.fExitCommission = 0.1
        tCommissions.fSlippage = 0.2
        Assert.Equal(0.205, CalculateCommissions(tCommissions, oData, 50, 55), 4)
        ' Trade plan side: per unit, slippage on entry only, times the absolute quantity.
        tCommissions.fEntryCommission = 0.5
        tCommissions.fSlippage = 0.1
        Assert.Equal(12.0F, CalcTradePlanCommissions(tCommissions, oData, 20, -100, True), 3)
        Assert.Equal(2.0F, CalcTradePlanCommissions(tCommissions, oData, 20, -100, False), 3)

        tCommissions.nCalculationMethod = enuCalculationMethod.enuFixedAmount
        tCommissions.fEntryCommission = 1
        tCommissions.fExitCommission = 1
        tCommissions.fSlippage = 0
        Dim dCommissions As Double = CalculateCommissions(tCommissions, oData, 100, 110)
        Assert.Equal(2.0, dCommissions, 4)

        Dim tProfit As New TypeProfit
        tProfit.Calculate(5, 250, oData, dCommissions, enuSigSign.enuLong, 0, 100, 5, 110)
        Assert.Equal(10.0F, tProfit.fPctGross)
        Assert.Equal(8.0F, tProfit.fPctNet)
        Assert.Equal(400.0F, tProfit.fAPRNet)

        tProfit.Calculate(5, 250, oData, dCommissions, enuSigSign.enuShort, 0, 100, 5, 110)
        Assert.Equal(-10.0F, tProfit.fPctGross)
        Assert.Equal(-12.0F, tProfit.fPctNet)

        tProfit.Calculate(5, 250, oData, dCommissions, enuSigSign.enuNone, 0, 100, 5, 110)
        Assert.Equal(0.0F, tProfit.fPctNet)
    End Sub

    ''' A forex trade: the spread is the commission, the margin is the capital and profit is in
    ''' the account currency.
    ''' 3 wins in 4 trades: 5 of the 16 outcomes have 3 or more wins, so the rating is 68.75; with
    ''' 1 win it is the chance of 3 or more losses.
    <Fact>
    Public Sub SignificanceRatingIsTheBinomialTail()
        Assert.Equal(68.75, TypeProfitStats.SignificanceRating(4, 3), 2)
        Assert.Equal(31.25, TypeProfitStats.SignificanceRating(4, 1), 2)
    End Sub

    <Fact>
    Public Sub ForexCommissionsAndProfit()
        Dim oData As CProfitData = NewProfitData(enuSymbolType.Forex, 100000, 1000)
        oData.Pip = 0.0001
        oData.Spread = 2
        oData.CurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyCounter
        Dim tCommissions As TypeTradeCommissions
        Dim dCommissions As Double = CalculateCommissions(tCommissions, oData, 1.1F, 1.105F)
        Assert.Equal(20.0, dCommissions, 3)
        ' With the other indicator the spread is priced in the base currency.
        oData.CurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyBase
        Assert.Equal(20.0 / 1.25, CalculateForexCommissions(oData, 1.25F), 3)

        oData.SetCalculatedFields(1000, 1)
        Dim tProfit As New TypeProfit
        tProfit.Calculate(2, 250, oData, dCommissions, enuSigSign.enuLong, -1, 1.1F, -1, 1.105F)
        Assert.Equal(50.0F, tProfit.fPctGross, 1)
        Assert.Equal(48.0F, tProfit.fPctNet, 1)

        ' A quote in another currency is turned into the account currency by the exchange rate.
        oData.SetCalculatedFields(1000, 2)
        tProfit.Calculate(2, 250, oData, 0, enuSigSign.enuShort, -1, 1.1F, -1, 1.105F)
        Assert.Equal(-25.0F, tProfit.fPctGross, 1)
    End Sub

End Class
