' Tests the version-3 pattern finders on small synthetic price series, each shaped so that a
' chosen record should or should not carry a given pattern. The shared helpers build a series
' (Series, Line, Path), run a finder over every record (Find) and match results by end record, key
' code and direction (Code, Has). Each fact then checks one finder against a positive series and a
' contrasting one.
Imports VTPatternsThree80
Imports TResult = VTBase80.CPatternBase.TypePatternResult
Imports Sign = VTBase80.CPatternBase.enuSignalSign

''' <summary>Each version-3 finder on a series built to hold its pattern, and on one that doesn't.</summary>
Public Class PatternFinderTests
    ''' <summary>
    ''' Adds only closes, so each record's other fields are whatever AddClose gives it; tests that
    ''' need a full bar append it with AddBar.
    ''' </summary>
    Private Shared Function Series(ByVal afClose As IEnumerable(Of Single)) As CSeriesDP
        Dim oDP As New CSeriesDP
        For Each fClose As Single In afClose
            oDP.AddClose(fClose)
        Next
        Return oDP
    End Function

    ''' <summary>
    ''' Yields nCount evenly stepped values, e.g. Line(30, -1, 10) gives 30 down to 21.
    ''' </summary>
    Private Shared Function Line(ByVal fFrom As Single, ByVal fStep As Single, ByVal nCount As Integer) As IEnumerable(Of Single)
        Return Enumerable.Range(0, nCount).Select(Function(n) fFrom + fStep * n)
    End Function

    ''' <summary>Closes through the points (bar, close, bar, close...), straight between them.</summary>
    Private Shared Function Path(ByVal ParamArray afPoints() As Single) As CSeriesDP
        Dim oDP As New CSeriesDP
        ' Each pass draws one segment, from point nPoint to the next, interpolating linearly;
        ' later segments start one bar past their first point so a joining bar is not added twice,
        ' and Path(0, 100, 5, 90) gives bar 2 the close 96.
        For nPoint As Integer = 0 To afPoints.Length - 4 Step 2
            For nBar As Integer = CInt(afPoints(nPoint)) + If(nPoint = 0, 0, 1) To CInt(afPoints(nPoint + 2))
                oDP.AddClose(afPoints(nPoint + 1) + (afPoints(nPoint + 3) - afPoints(nPoint + 1)) * (nBar - afPoints(nPoint)) / (afPoints(nPoint + 2) - afPoints(nPoint)))
            Next
        Next
        Return oDP
    End Function

    Private Shared Function Find(ByVal oPattern As CPatternBase, ByVal oDP As CSeriesDP) As TResult()
        ' Scans the whole series, record 0 to the last, with an empty indicator set.
        Return oPattern.FindPatterns(oDP, New CSeriesIndicators, Nothing, 0, oDP.NumRec - 1)
    End Function

    Private Shared Function Code(ByVal tResult As TResult) As String
        ' The key's second underscore-separated part; a key without an underscore makes the index
        ' throw.
        Return tResult.sPatternKey.Split("_"c)(1)
    End Function

    Private Shared Function Has(ByVal atResults() As TResult, ByVal oDP As CSeriesDP, ByVal nEndRec As Integer, ByVal sCode As String, ByVal nDirection As Sign) As Boolean
        ' Matches the end record through the end date, so series must have distinct dates per
        ' record.
        Return atResults.Any(Function(t) oDP.FindRecordByDate(t.dEndDate) = nEndRec AndAlso Code(t) = sCode AndAlso t.nDirection = nDirection)
    End Function

    <Fact>
    Public Sub GapAfterAFallIsBreakawayAfterALongRiseCommon()
        ' 31 closes falling from 150 to 105 at record 30, then two bars from 110.6 upward, records
        ' 31 and 32.
        Dim oFall As CSeriesDP = Series(Enumerable.Range(0, 31).Select(Function(t) 150.0F - 0.05F * t * t))
        oFall.AddBar(110.6, 111.5, 110.3, 111.2)
        oFall.AddBar(111.2, 112, 110.8, 111.8)
        ' The rise reaches 156.8 at record 44 before the bars at 160.4, records 45 and 46.
        Dim oRise As CSeriesDP = Series(Enumerable.Range(0, 45).Select(Function(t) 60.0F + 0.05F * t * t))
        oRise.AddBar(160.4, 161.4, 160.2, 161.1)
        oRise.AddBar(161.1, 162, 160.7, 161.7)

        Dim atFall() As TResult = Find(New CPatternGap3, oFall)
        Dim atRise() As TResult = Find(New CPatternGap3, oRise)

        Assert.True(Has(atFall, oFall, 32, "B", Sign.Bullish))
        Assert.Equal("Breakaway Gap", atFall.Last.sDescription)
        Assert.Equal(30, oFall.FindRecordByDate(atFall.Last.dStartDate))
        Assert.True(Has(atRise, oRise, 46, "C", Sign.Bullish))
        Assert.DoesNotContain(atRise, Function(t) Code(t) = "B")
    End Sub

    <Fact>
    Public Sub CandlePiercingLineOnlyAfterADecline()
        Dim oDown As CSeriesDP = Series(Line(30, -1, 10))
        ' The first bar falls from 21 to 19.2; the second opens at 18.8, below that close, and
        ' closes at 20.5, above the body's midpoint of 20.1.
        oDown.AddBar(21, 21.2, 19, 19.2)
        oDown.AddBar(18.8, 20.6, 18.7, 20.5)
        ' Same two bars after a rise from 10 to 19 instead of a fall.
        Dim oUp As CSeriesDP = Series(Line(10, 1, 10))
        oUp.AddBar(21, 21.2, 19, 19.2)
        oUp.AddBar(18.8, 20.6, 18.7, 20.5)

        Dim atDown() As TResult = Find(New CPatternCandle3, oDown)

        Assert.True(Has(atDown, oDown, 11, "P", Sign.Bullish))
        Assert.Equal(3, atDown.Last.afMeasurements.Length)
        Assert.DoesNotContain(Find(New CPatternCandle3, oUp), Function(t) Code(t) = "P")
    End Sub

    <Fact>
    Public Sub FibonacciDeepRetracementOfARise()
        ' Low 100 at record 7, high 150 at record 17, then a fall to 114 at record 26.
        Dim afCloses() As Single = {110, 108.5, 107, 105.5, 104, 102.5, 101, 100, 105, 110, 115, 120, 125, 130, 135, 140, 145, 150, 146, 142, 138, 134, 130, 126, 122, 118, 114}
        Dim oDeep As CSeriesDP = Series(afCloses)
        ' Record 27's low of 110.3 retraces (150 - 110.3) / 50, about 79% of the rise.
        oDeep.AddBar(114, 114.5, 110.3, 112)
        Dim oBetween As CSeriesDP = Series(afCloses)
        oBetween.AddBar(114, 114.5, 116, 115)

        Dim atDeep() As TResult = Find(New CPatternFibonacci3, oDeep)

        Assert.True(Has(atDeep, oDeep, 27, "79", Sign.Bullish))
        Assert.Equal(10.0F, atDeep.Last.afMeasurements(1))
        Assert.DoesNotContain(Find(New CPatternFibonacci3, oBetween), Function(t) oBetween.FindRecordByDate(t.dEndDate) = 27)
    End Sub

    <Fact>
    Public Sub SaucerTopOfAnyLength()
        ' A ten-bar climb to 98, then a parabola peaking at 106 at record 30 and easing to about
        ' 98.8 at record 49.
        Dim oDP As CSeriesDP = Series(Line(80, 2, 10).Concat(Enumerable.Range(0, 40).Select(Function(t) 98.0F - 0.02F * ((t - 20) * (t - 20) - 400))))

        Dim atResults() As TResult = Find(New CPatternSaucer3, oDP)

        Assert.Contains(atResults, Function(t) Code(t) = "T" AndAlso t.nDirection = Sign.Bearish AndAlso t.afMeasurements(2) >= 30)
        Assert.DoesNotContain(atResults, Function(t) Code(t) = "B")
        Assert.Empty(Find(New CPatternSaucer3, Series(Line(150, -1, 70))))
    End Sub

    <Fact>
    Public Sub VolumeSellingClimaxNeedsACloseUp()
        Dim oClimax As CSeriesDP = Series(Line(120, -0.5, 25))
        ' Falls to 104 on 3000 volume but closes at 107, near its high of 107.6; the weak bar
        ' closes at 104.2, near its low.
        oClimax.AddBar(107.5, 107.6, 104, 107, 3000)
        Dim oWeak As CSeriesDP = Series(Line(120, -0.5, 25))
        oWeak.AddBar(107.5, 107.6, 104, 104.2, 3000)

        Assert.True(Has(Find(New CPatternVolume3, oClimax), oClimax, 25, "S", Sign.Bullish))
        Dim atWeak() As TResult = Find(New CPatternVolume3, oWeak)
        Assert.True(Has(atWeak, oWeak, 25, "D", Sign.Bearish))
        Assert.DoesNotContain(atWeak, Function(t) Code(t) = "S")
    End Sub

    <Fact>
    Public Sub ResistanceRejectionSupportBounceThenBreakdown()
        Dim afCycle() As Single = {100, 102, 104, 105, 104, 102, 100, 98, 96, 95, 96, 98}
        ' Four 12-bar cycles between 95 and 105, then 93 at record 48, below every earlier trough.
        Dim oDP As CSeriesDP = Series(Enumerable.Range(0, 48).Select(Function(n) afCycle(n Mod 12)).Concat(New Single() {93}))

        Dim atResults() As TResult = Find(New CPatternSupportResistance3, oDP)

        Assert.Equal(3, atResults.Length)
        ' Record 41 (102) follows the peak of 105 at record 39; record 46 (96) follows the trough
        ' of 95 at record 45.
        Assert.True(Has(atResults, oDP, 41, "R", Sign.Bearish))
        Assert.True(Has(atResults, oDP, 46, "S", Sign.Bullish))
        Assert.True(Has(atResults, oDP, 48, "D", Sign.Bearish))
        Assert.Equal(3.0F, atResults(1).afMeasurements(0))
    End Sub

    <Fact>
    Public Sub ConsolidationBrokenDownward()
        ' A fall from 120 to 104, a 15-bar range alternating 100 and 101 (records 5 to 19), then
        ' 95 at record 20.
        Dim oDP As CSeriesDP = Series(Line(120, -4, 5).Concat(Enumerable.Range(0, 15).Select(Function(n) If(n Mod 2 = 0, 100.0F, 101.0F))).Concat(New Single() {95}))

        Dim atResults() As TResult = Find(New CPatternConsolidations3, oDP)

        Assert.True(Has(atResults, oDP, 20, "D", Sign.Bearish))
        Assert.Equal(15.0F, atResults.Last.afMeasurements(1))
        Assert.Empty(Find(New CPatternConsolidations3, Series(Line(100, 1.5, 40))))
    End Sub

    <Fact>
    Public Sub UptrendLineBounceOrBreak()
        ' Lows at bar 5 (90) and bar 15 (95) set a line rising 0.5 per bar, which stands at 100 at
        ' bar 25.
        Dim oBounce As CSeriesDP = Path(0, 100, 5, 90, 10, 105, 15, 95, 20, 110, 24, 101)
        ' Dips to 99.9 but closes at 101.8, above the line; the break bar closes at 98.5, below
        ' it.
        oBounce.AddBar(101, 102, 99.9, 101.8)
        Dim oBreak As CSeriesDP = Path(0, 100, 5, 90, 10, 105, 15, 95, 20, 110, 24, 101)
        oBreak.AddBar(101, 101.2, 98.3, 98.5)

        Dim atBreak() As TResult = Find(New CPatternTrendlines3, oBreak)

        Assert.True(Has(Find(New CPatternTrendlines3, oBounce), oBounce, 25, "S", Sign.Bullish))
        Assert.True(Has(atBreak, oBreak, 25, "D", Sign.Bearish))
        Assert.DoesNotContain(atBreak, Function(t) Code(t) = "S")
    End Sub

    <Fact>
    Public Sub EveryFinderIsCreatedByItsProgIdAsAVersionThreeFinder()
        For Each sClass As String In {"Candle3", "Fibonacci3", "Gap3", "Saucer3", "Volume3", "SupportResistance3", "Consolidations3", "Trendlines3"}
            ' Created by COM ProgId, the class name appended to the library prefix, so each class
            ' must be registered under that name.
            Dim oPattern As CPatternBase = CType(CreateObject("VTPatternsThree80.CPattern" & sClass), CPatternBase)
            Assert.Equal(sClass, oPattern.UniqueID)
            Assert.True(oPattern.CPRM3)
        Next
    End Sub
End Class
