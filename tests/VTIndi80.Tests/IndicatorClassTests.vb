' Checks two indicator classes through GetEntryFilterData, which fills a long-entry series, a
' short-entry series and a flag telling whether the two differ, on data packs and commodity
' reports from the test data module.
Imports VTBase80
Imports VTIndi80

''' <summary>The indicator classes the script functions compute through, on a data pack.</summary>
Public Class IndicatorClassTests

    <Fact>
    Public Sub COTIndexPlacesTheCommercialNetLongsInTheirRange()
        ' Net longs per bar -30, -30, 20, 20, and 0 past the last report; 2-bar range positions.
        Dim oCOT As CCOTCommodityDataBase = MakeCOT({#1/2/2024#, #1/9/2024#, #1/16/2024#},
            {New Single() {100, 130, 50, 25, 10, 5}, New Single() {120, 100, 40, 60, 8, 8}, New Single() {1, 1, 1, 1, 1, 1}})
        Dim afPrice() As Single = {1, 1, 1, 1, 1}
        Dim oDP As COTDPBase = MakeDP({#1/2/2024#, #1/5/2024#, #1/9/2024#, #1/10/2024#, #1/16/2024#}, afPrice, afPrice, afPrice, afPrice, Nothing, oCOT)
        Dim oIndex As New CCOTIndex
        Dim afValues() As Single = Nothing, afFilter() As Single = Nothing, bSeparate As Boolean
        oIndex.ParameterValue(0) = 2
        Assert.True(oIndex.GetEntryFilterData(oDP, New CIndicatorLib, afValues, afFilter, bSeparate))
        ' With a 2-bar range: bar 2 sits at the top of -30..20 and gives 100, bar 4 at the bottom
        ' of 20..0 gives 0, and a flat window such as bar 1 gives 50.
        AssertSeries({0, 50, 100, 50, 0}, afValues)
        Assert.False(bSeparate)
        ' When bSeparate is False, one array serves both sides.
        Assert.Same(afValues, afFilter)
        ' Without reports there is nothing to compute.
        Assert.False(New CCOTNetLongs().GetEntryFilterData(MakeDP(#1/2/2024#, afPrice), New CIndicatorLib, afValues, afFilter, bSeparate))
    End Sub

    <Fact>
    Public Sub BandIndicatorGivesUpperForLongsAndLowerForShorts()
        Dim oBands As New CBollingerBands
        Dim afUpper() As Single = Nothing, afLower() As Single = Nothing, bSeparate As Boolean
        oBands.ParameterValue(0) = 3
        Assert.True(oBands.GetEntryFilterData(MakeDP(#1/2/2024#, {1, 2, 3}), New CIndicatorLib, afUpper, afLower, bSeparate))
        Assert.True(bSeparate)
        ' Upper 2 + 2 x 0.8165 = 3.633 and lower 2 - 1.633 = 0.367; the first two bars stay 0
        ' until the 3-bar window fills.
        AssertSeries({0, 0, 3.633}, afUpper)
        AssertSeries({0, 0, 0.367}, afLower)
    End Sub

End Class
