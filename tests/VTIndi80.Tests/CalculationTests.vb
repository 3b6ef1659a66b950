Imports VTBase80
Imports VTIndi80

''' <summary>Each calculation a data pack holds, on a small series worked out by hand.</summary>
Public Class CalculationTests

    <Fact>
    Public Sub MedianMovAvgSmoothsTheHighLowMedian()
        ' Medians of high and low (not open and close): 14.5, 15.5, 15, 16, 17; their 3-bar average from bar 2: 15, 15.5, 16.
        Dim oDP As COTDPBase = MakeDP({#1/2/2024#, #1/3/2024#, #1/4/2024#, #1/5/2024#, #1/8/2024#},
                                      {10, 12, 11, 13, 15}, {20, 20, 20, 20, 20}, {9, 11, 10, 12, 14}, {12, 14, 13, 15, 17})
        Dim oCalc As New CCalc_DPMedian
        oCalc.ParameterValue(0) = 3
        oCalc.Calculate(oDP, 0)
        Assert.Equal(5, oCalc.ArrayNumRec(0))
        AssertSeries({0, 0, 15, 15.5, 16}, oCalc.ArraySingleData(0))
    End Sub

    <Fact>
    Public Sub VolatilityIsWildersAverageTrueRange()
        ' True ranges 2, 2, 2, 4, 4; Wilder's 3-bar average: 2 at bar 2, then 2 + 2/3, then 2.6667 + 1.3333/3.
        Dim oDP As COTDPBase = MakeDP({#1/2/2024#, #1/3/2024#, #1/4/2024#, #1/5/2024#, #1/8/2024#},
                                      {9, 10, 11, 10, 12}, {10, 11, 12, 12, 13}, {8, 9, 10, 8, 10}, {9, 10, 11, 9, 12})
        Dim oCalc As New CCalc_DPVolatility
        oCalc.Calculate(oDP, 0)
        Assert.Null(oCalc.ArraySingleData(0))     ' no period set yet: nothing computed
        oCalc.ParameterValue(0) = 3
        oCalc.Calculate(oDP, 0)
        AssertSeries({0, 0, 2, 2.6667, 3.1111}, oCalc.ArraySingleData(0))
    End Sub

    <Fact>
    Public Sub ZigZagsPointEachBarAtTheLatestKnownPeakAndValley()
        ' With 2 bars each side, the peak at bar 2 is known at bar 4 and the valley at bar 4 at bar 6.
        Dim afHigh() As Single = {1, 2, 5, 2, 1, 2, 3}
        Dim afLow() As Single = {0, 1, 4, 1, 0, 1, 2}
        Dim oDP As COTDPBase = MakeDP({#1/1/2024#, #1/2/2024#, #1/3/2024#, #1/4/2024#, #1/5/2024#, #1/6/2024#, #1/7/2024#}, afLow, afHigh, afLow, afLow)
        Dim oCalc As New CCalc_DPZigZags
        oCalc.ParameterValue(0) = 2
        oCalc.Calculate(oDP, 0)
        Assert.Equal({-1, -1, -1, -1, 2, 2, 2}, oCalc.ArrayIntegerData(0))
        Assert.Equal({-1, -1, -1, -1, -1, -1, 4}, oCalc.ArrayIntegerData(1))
        Assert.Equal(2, oCalc.IntegerData(0, 5))
    End Sub

    <Fact>
    Public Sub COTDataGivesEachBarItsReportsNetLongs()
        ' Report 1 (2 Jan): commercial 100-130, non-commercial 50-25, small traders 10-5.
        ' Report 2 (9 Jan): 120-100, 40-60, 8-8. Bars from the last report on get nothing.
        Dim oCOT As CCOTCommodityDataBase = MakeCOT({#1/2/2024#, #1/9/2024#, #1/16/2024#},
            {New Single() {100, 130, 50, 25, 10, 5}, New Single() {120, 100, 40, 60, 8, 8}, New Single() {1, 1, 1, 1, 1, 1}})
        Dim afPrice() As Single = {1, 1, 1, 1, 1}
        Dim oDP As COTDPBase = MakeDP({#1/2/2024#, #1/5/2024#, #1/9/2024#, #1/10/2024#, #1/16/2024#}, afPrice, afPrice, afPrice, afPrice, Nothing, oCOT)
        Dim oCalc As New CCalc_DPCOTData
        oCalc.Calculate(oDP, 0)
        Assert.Equal(4, oCalc.ArrayNumRec(0))
        AssertSeries({-30, -30, 20, 20}, oCalc.ArraySingleData(0))
        AssertSeries({25, 25, -20, -20}, oCalc.ArraySingleData(1))
        AssertSeries({5, 5, 0, 0}, oCalc.ArraySingleData(2))
        AssertSeries({-30, -30, -20, -20}, oCalc.ArraySingleData(3))
        AssertSeries({25, 25, 20, 20}, oCalc.ArraySingleData(4))
        Assert.Equal({0, 2}, oCalc.ArrayIntegerData(5))
    End Sub

    <Fact>
    Public Sub EquityCurveTakesDatesEquityAndPercentInvestedFromItsDataPack()
        Dim adDate() As Date = {#3/1/2024#, #3/4/2024#, #3/5/2024#}
        Dim afEquity() As Single = {100, 105, 103}
        Dim oDP As COTDPBase = MakeDP(adDate, afEquity, afEquity, afEquity, afEquity, {0, 50, 100})
        Dim oCalc As New CCalc_EquityCurve
        oCalc.Calculate(oDP, 0)
        Assert.Equal(3, oCalc.ArrayNumRec(1))
        Assert.Equal(adDate, oCalc.ArrayDateData(0))
        AssertSeries({100, 105, 103}, oCalc.ArraySingleData(1))
        AssertSeries({0, 50, 100}, oCalc.ArraySingleData(2))
    End Sub

    <Fact>
    Public Sub SeasonalityCompoundsTheGeometricMeanChangeOfEachDayOfTheYear()
        ' Changes: 2021 days 0 and 1 +10% each, 2022 day 0 -10% and day 1 0%. Day factors are
        ' sqrt(1.1 x 0.9) and sqrt(1.1 x 1.0), compounded over the years from the second one.
        Dim oDP As COTDPBase = MakeDP({#12/31/2020#, #1/4/2021#, #1/5/2021#, #1/3/2022#, #1/4/2022#},
                                      {100, 110, 121, 108.9, 108.9}, {100, 110, 121, 108.9, 108.9}, {100, 110, 121, 108.9, 108.9}, {100, 110, 121, 108.9, 108.9})
        Dim oCalc As New CCalc_SeasonalityModule
        oCalc.Calculate(oDP, 0)
        AssertSeries({0, -0.5013, 4.3551, 3.832, 8.9}, oCalc.ArraySingleData(0))
        AssertSeries({-0.5013, 4.3551}, oCalc.ArraySingleData(1))
    End Sub

    <Fact>
    Public Sub SwingLevelsFlagBarsThatReachTheLatestSwingHighOrLow()
        ' With 2 bars each side: swing high 5 (bar 2) known from bar 4, swing low 0.5 (bar 4) from bar 6.
        Dim afHigh() As Single = {1, 2, 5, 2, 1, 2, 3, 6}
        Dim afLow() As Single = {0, 1, 4, 1, 0.5, 1, 2, -1}
        Dim adDate(7) As Date
        For i As Integer = 0 To 7
            adDate(i) = #1/1/2024#.AddDays(i)
        Next
        Dim oCalc As New CCalc_DPSWLevels
        oCalc.ParameterValue(0) = 2
        oCalc.Calculate(MakeDP(adDate, afLow, afHigh, afLow, afLow), 0)
        Assert.Equal({0, 0, 0, 0, 0, 0, 0, 1}, oCalc.ArrayIntegerData(0))
        AssertSeries({0, 0, 0, 0, 5, 5, 5, 5}, oCalc.ArraySingleData(1))
        Assert.Equal({0, 0, 0, 0, 0, 0, 0, 1}, oCalc.ArrayIntegerData(2))
        AssertSeries({0, 0, 0, 0, 0, 0, 0.5, 0.5}, oCalc.ArraySingleData(3))
    End Sub

    <Fact>
    Public Sub TrendLinesJoinSuccessivePivotsUntilACloseBreaksThem()
        ' With 2 bars each side: peaks 5 (bar 2) and 6 (bar 7), known at bar 9, slope 0.2, broken at
        ' bar 12 (close 8 above 5 + 0.2 x 10 = 7); valleys 0.5 (bar 4) and 0.8 (bar 10), known at bar 12.
        Dim afHigh() As Single = {1, 2, 5, 2, 1, 2, 3, 6, 3, 2, 1, 2, 8}
        Dim afLow() As Single = {0, 1, 4, 1, 0.5, 1, 2, 5, 2, 1, 0.8, 1, 7}
        Dim oCalc As New CCalc_DPTrendLines
        oCalc.ParameterValue(0) = 2
        oCalc.Calculate(MakeDP(Enumerable.Range(0, 13).Select(Function(i) #1/1/2024#.AddDays(i)).ToArray, afLow, afHigh, afLow, afHigh), 0)
        Assert.Equal(0, oCalc.TrendLineDataByRecord(True, 8).nValid)
        Dim tUpper As tTrendLine = oCalc.TrendLineDataByRecord(True, 9)
        Assert.Equal({2, 7, 12}, {tUpper.nStart, tUpper.nStop, tUpper.nBroken})
        Assert.Equal(0.2, tUpper.fSlope, 4)
        Assert.Equal(0, oCalc.TrendLineDataByRecord(False, 11).nValid)
        Dim tLower As tTrendLine = oCalc.TrendLineDataByRecord(False, 12)
        Assert.Equal({4, 10, -1}, {tLower.nStart, tLower.nStop, tLower.nBroken})
        Assert.Equal(0.05, tLower.fSlope, 4)
    End Sub

End Class
