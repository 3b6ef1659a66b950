Imports VTBase80
Imports VTIndi80

''' <summary>CIndicatorLib's computations as its callers use them, on small series worked out by hand.</summary>
Public Class IndicatorLibTests

    Private ReadOnly moLib As CIndicatorLibBase = New CIndicatorLib
    Private ReadOnly mafData() As Single = {2, 4, 6, 8, 12, 10}

    <Fact>
    Public Sub MovingAveragesSimpleExponentialAndWeighted()
        Dim afOut() As Single = Nothing
        Assert.True(moLib.indSimpleMovAvg(0, mafData.Length, mafData, 3, afOut))
        AssertSeries({0, 0, 4, 6, 8.6667, 10}, afOut)
        afOut = Nothing
        ' Exponential: seeded with the first 3-bar average, then halfway to each new value.
        Assert.True(moLib.indExpMovAvg(0, mafData.Length, mafData, 3, afOut))
        AssertSeries({0, 0, 4, 6, 9, 9.5}, afOut)
        afOut = Nothing
        ' Weighted 1, 2, 3 over 6.
        Assert.True(moLib.indWeightedMovAvg(0, mafData.Length, mafData, 3, afOut))
        AssertSeries({0, 0, 4.6667, 6.6667, 9.6667, 10.3333}, afOut)
    End Sub

    <Fact>
    Public Sub LaterStartWritesOnlyItsBarsAndTooFewBarsFails()
        ' An update from bar 4 keeps what the earlier bars hold.
        Dim afOut() As Single = {-1, -1, -1, -1, -1, -1}
        Assert.True(moLib.indSimpleMovAvg(4, 2, mafData, 3, afOut))
        AssertSeries({-1, -1, -1, -1, 8.6667, 10}, afOut)
        ' A period longer than the data: False and no output, so the script gets its zero series.
        Dim afNone() As Single = Nothing
        Assert.False(moLib.indSimpleMovAvg(0, mafData.Length, mafData, 7, afNone))
        Assert.Null(afNone)
        Assert.False(moLib.indRelStrengthIndex(0, 3, mafData, 3, afNone))
        Assert.Null(moLib.indMovingMaximum(0, mafData.Length, 0, mafData))
    End Sub

    <Fact>
    Public Sub RelativeStrengthIndexUsesWildersAverages()
        ' Rises 1, 1, 0, 2 and falls 0, 0, 1, 0: averages (1, 0), (0.5, 0.5), (1.25, 0.25).
        Dim afOut() As Single = Nothing
        Assert.True(moLib.indRelStrengthIndex(0, 5, {1, 2, 3, 2, 4}, 2, afOut))
        AssertSeries({0, 0, 100, 50, 83.3333}, afOut)
    End Sub

    <Fact>
    Public Sub StochasticKAndD()
        ' %K where the close stands in the 3-bar range: (4-1)/6 and (8-2)/6; %D their 2-bar average.
        Dim afK() As Single = Nothing, afD() As Single = Nothing
        Assert.True(moLib.indStochastic(0, 4, {5, 6, 7, 8}, {1, 2, 3, 4}, {3, 6, 4, 8}, 3, 1, 2, afK, afD))
        AssertSeries({0, 0, 50, 100}, afK)
        AssertSeries({0, 0, 0, 75}, afD)
    End Sub

    <Fact>
    Public Sub BollingerBandsComeBackInUpperDeviationMiddleLowerOrder()
        ' 1, 2, 3: average 2, population deviation sqrt(2/3) = 0.8165.
        Dim afUpper() As Single = Nothing, afDev() As Single = Nothing, afMiddle() As Single = Nothing, afLower() As Single = Nothing
        Assert.True(moLib.indBollingerBands(0, 3, {1, 2, 3}, 3, 2, afUpper, afDev, afMiddle, afLower))
        AssertSeries({0, 0, 3.633}, afUpper)
        AssertSeries({0, 0, 0.8165}, afDev)
        AssertSeries({0, 0, 2}, afMiddle)
        AssertSeries({0, 0, 0.367}, afLower)
    End Sub

    <Fact>
    Public Sub CommodityChannelIndex()
        ' Typical prices 1, 2, 3 around their average 2, mean deviation 2/3: (3 - 2) / (0.015 x 2/3).
        Dim afPrice() As Single = {1, 2, 3, 4}
        Dim afOut() As Single = Nothing
        Assert.True(moLib.indCCI(0, 4, afPrice, afPrice, afPrice, 3, afOut))
        AssertSeries({0, 0, 100, 100}, afOut)
    End Sub

    <Fact>
    Public Sub MomentumAndRateOfChange()
        Dim afData() As Single = {10, 11, 12, 9}
        Dim afOut() As Single = Nothing
        Assert.True(moLib.indMomentum(0, 4, afData, 2, afOut))
        AssertSeries({0, 0, 2, -2}, afOut)
        afOut = Nothing
        Assert.True(moLib.indPriceRateOfChange(0, 4, afData, 2, afOut))
        AssertSeries({0, 0, 20, -18.1818}, afOut)
    End Sub

    <Fact>
    Public Sub RegressionCurveLineAndForecast()
        ' Windows 1,3,2 (slope 0.5, end 2.5) and 3,2,5 (slope 1, end 4.3333).
        Dim afData() As Single = {1, 3, 2, 5}
        Dim afCurve() As Single = Nothing, afLine() As Single = Nothing, afForecast() As Single = Nothing
        Assert.True(moLib.indLinearRegressionCurve(0, 4, afData, 3, afCurve))
        AssertSeries({0, 0, 2.5, 4.3333}, afCurve)
        ' The line through the last 3 bars, drawn over them.
        Assert.True(moLib.indLinearRegressionLine(0, 4, afData, 3, afLine))
        AssertSeries({0, 2.3333, 3.3333, 4.3333}, afLine)
        ' The forecast functions take the last index, not a count.
        Assert.True(moLib.indTimeSeriesForecast(0, 3, 3, afData, afForecast))
        AssertSeries({0, 0, 3, 5.3333}, afForecast)
    End Sub

    <Fact>
    Public Sub OnBalanceVolume()
        Dim afOut() As Single = Nothing
        Assert.True(moLib.indOnBalanceVol(0, 5, {10, 11, 10, 10, 12}, {100, 200, 300, 400, 500}, afOut))
        AssertSeries({0, 200, -100, -100, 400}, afOut)
    End Sub

    <Fact>
    Public Sub MathRunsToTheLastIndexAndCleanDataFlagsWhatItReplaces()
        Dim afOut() As Single = Nothing
        Assert.True(moLib.indSquareRoot(0, 2, {4, 9, 16}, afOut))
        AssertSeries({2, 3, 4}, afOut)
        afOut = Nothing
        Assert.True(moLib.indLog(0, 1, {1, -1}, afOut))
        Assert.False(CIndicatorLib.CleanData(afOut))
        AssertSeries({0, 0}, afOut)
        Assert.True(CIndicatorLib.CleanData(afOut))
    End Sub

    <Fact>
    Public Sub SeasonalityPerDayAveragesEachDayOfTheYear()
        ' 2021: +10% on days 0 and 1; 2022: -10% on day 0, 0% on day 1.
        Dim afClose() As Single = {100, 110, 121, 108.9, 108.9}
        Dim oDP As COTDPBase = MakeDP({#12/31/2020#, #1/4/2021#, #1/5/2021#, #1/3/2022#, #1/4/2022#}, afClose, afClose, afClose, afClose)
        Dim afData() As Single = Nothing
        Assert.True(New CIndicatorLib().SeasonalityPerDay(oDP, 2021, 2022, afData))
        AssertSeries({0, 5}, afData)
        Assert.Equal(2, afData.Length)
        Assert.False(New CIndicatorLib().SeasonalityPerDay(oDP, 2023, 2024, afData))
    End Sub

End Class
