' Builds close-only series with Series and Path, runs each CPRM4 finder over all records with
' Find, and picks one result by end record, code and direction with StartOf. Code takes the part
' of a result's key after its first underscore. Each test pairs a series built to hold the pattern
' with a near miss that must not yield it.
Imports VTPatternsFour80
Imports TResult = VTBase80.CPatternBase.TypePatternResult
Imports Sign = VTBase80.CPatternBase.enuSignalSign

''' <summary>Each CPRM4 finder on a series built to hold its pattern, and on one that doesn't.</summary>
Public Class PatternFinderTests
    Private Shared Function Series(ByVal afClose As IEnumerable(Of Single)) As CSeriesDP
        Dim oDP As New CSeriesDP
        For Each fClose As Single In afClose
            oDP.AddClose(fClose)
        Next
        Return oDP
    End Function

    ''' <summary>Closes through the points (bar, close, bar, close...), straight between them.</summary>
    Private Shared Function Path(ByVal ParamArray afPoints() As Single) As CSeriesDP
        Dim oDP As New CSeriesDP
        ' The points come as bar/close pairs, so the loop steps by 2, and each pass joins one
        ' point to the next.
        For nPoint As Integer = 0 To afPoints.Length - 4 Step 2
            ' The first segment includes its start bar; later segments skip it, because the
            ' previous segment has already added that bar. For example, Path(0,100,5,110) gives
            ' six bars rising by 2 from 100 to 110.
            For nBar As Integer = CInt(afPoints(nPoint)) + If(nPoint = 0, 0, 1) To CInt(afPoints(nPoint + 2))
                oDP.AddClose(afPoints(nPoint + 1) + (afPoints(nPoint + 3) - afPoints(nPoint + 1)) * (nBar - afPoints(nPoint)) / (afPoints(nPoint + 2) - afPoints(nPoint)))
            Next
        Next
        Return oDP
    End Function

    Private Shared Function Find(ByVal oPattern As CPatternBase, ByVal oDP As CSeriesDP) As TResult()
        ' Runs over every record from 0 to NumRec - 1, with fresh indicators and no third
        ' argument.
        Return oPattern.FindPatterns(oDP, New CSeriesIndicators, Nothing, 0, oDP.NumRec - 1)
    End Function

    Private Shared Function Code(ByVal tResult As TResult) As String
        ' The key must contain an underscore, or the index throws.
        Return tResult.sPatternKey.Split("_"c)(1)
    End Function

    ''' <summary>The one result ending at nEndRec with the code and direction, with its start record.</summary>
    Private Shared Function StartOf(ByVal atResults() As TResult, ByVal oDP As CSeriesDP, ByVal nEndRec As Integer, ByVal sCode As String, ByVal nDirection As Sign) As Integer
        ' Single requires exactly one result matching the end record, code and direction.
        Dim tResult As TResult = atResults.Single(Function(t) oDP.FindRecordByDate(t.dEndDate) = nEndRec AndAlso Code(t) = sCode AndAlso t.nDirection = nDirection)
        Return oDP.FindRecordByDate(tResult.dStartDate)
    End Function

    <Fact>
    Public Sub HeadAndShouldersTopBreaksItsNeckline()
        ' The shoulders peak at 110 on bars 5 and 25, the head at 116 on bar 15, and the neckline
        ' sits at 104 on bars 10, 20 and 30. Bar 31 is about 102.67, the first close below the
        ' neckline, and the pattern starts at the left shoulder, bar 5.
        Dim oTop As CSeriesDP = Path(0, 100, 5, 110, 10, 104, 15, 116, 20, 104, 25, 110, 30, 104, 33, 100)
        Dim atTop() As TResult = Find(New CPatternHeadShoulders, oTop)
        ' The right shoulder is raised to 114, so the shoulders are uneven.
        Dim atUneven() As TResult = Find(New CPatternHeadShoulders, Path(0, 100, 5, 110, 10, 104, 15, 116, 20, 104, 25, 114, 30, 104, 33, 100))

        Assert.Equal(5, StartOf(atTop, oTop, 31, "T", Sign.Bearish))
        Assert.Equal("Head and Shoulders Top", atTop.Single.sDescription)
        Assert.Empty(atUneven)
    End Sub

    <Fact>
    Public Sub DoubleBottomOnlyWhenTheLowsAreLevel()
        ' Lows of 100 on bars 5 and 15 sit around a peak of 106 on bar 10. Bar 20 is about 106.67,
        ' the first close above that peak.
        Dim oLevel As CSeriesDP = Path(0, 110, 5, 100, 10, 106, 15, 100, 18, 104, 21, 108)

        Assert.Equal(5, StartOf(Find(New CPatternTopBottom, oLevel), oLevel, 20, "DB", Sign.Bullish))
        ' The second low drops to 95, so the lows are not level.
        Assert.DoesNotContain(Find(New CPatternTopBottom, Path(0, 110, 5, 100, 10, 106, 15, 95, 18, 104, 21, 108)), Function(t) Code(t) = "DB")
    End Sub

    <Fact>
    Public Sub CupWithHandleBreaksOutUnlessTheHandleIsDeep()
        ' Bars 0 to 4 rise from 110 to 118, then bars 5 to 35 follow 120 - 20·sin, going from 120
        ' down to 100 at bar 20 and back to 120.
        Dim afCup As IEnumerable(Of Single) = Enumerable.Range(0, 5).Select(Function(t) 110.0F + 2 * t) _
            .Concat(Enumerable.Range(5, 31).Select(Function(t) CSng(120 - 20 * Math.Sin(Math.PI * (t - 5) / 30))))
        ' The handle closes at 118, 116, 115, 116 and 118 on bars 36 to 40, and bar 41 breaks out
        ' at 122.
        Dim oCup As CSeriesDP = Series(afCup.Concat(New Single() {118, 116, 115, 116, 118, 122}))
        ' This handle dips to 105, too deep for the pattern.
        Dim oDeep As CSeriesDP = Series(afCup.Concat(New Single() {114, 108, 105, 110, 118, 122}))

        Dim atCup() As TResult = Find(New CPatternCupHandle, oCup)

        Assert.Equal(5, StartOf(atCup, oCup, 41, "C", Sign.Bullish))
        Assert.Equal(New Single() {30, 5}, atCup.Single.afMeasurements.Skip(1).ToArray)
        Assert.Empty(Find(New CPatternCupHandle, oDeep))
    End Sub

    <Fact>
    Public Sub AscendingChannelBrokenUpward()
        ' The closes follow 100 + 0.5t, alternating +1 and -1: bar 38 is 120 and bar 39 is 118.5.
        Dim afChannel As IEnumerable(Of Single) = Enumerable.Range(0, 40).Select(Function(t) 100 + 0.5F * t + If(t Mod 2 = 0, 1, -1))
        ' Bar 40 closes at 125, above the channel's top line of about 121.
        Dim oDP As CSeriesDP = Series(afChannel.Concat(New Single() {125}))

        Assert.Equal(0, StartOf(Find(New CPatternChannels, oDP), oDP, 40, "A", Sign.Bullish))
        Assert.Empty(Find(New CPatternChannels, Series(afChannel)))
    End Sub

    <Fact>
    Public Sub AscendingScallopOnAJCurveNotOnALine()
        ' Ten flat bars at 100 come first; then 100 - 1.5t + 0.125t² bottoms at 95.5 (t = 6) and
        ' climbs to 120 (t = 20), a J shape.
        Dim oDP As CSeriesDP = Series(Enumerable.Repeat(100.0F, 10).Concat(Enumerable.Range(0, 21).Select(Function(t) 100 - 1.5F * t + 0.125F * t * t)))

        Dim atResults() As TResult = Find(New CPatternScallops, oDP)

        Assert.Contains(atResults, Function(t) Code(t) = "A" AndAlso t.nDirection = Sign.Bullish)
        Assert.DoesNotContain(atResults, Function(t) Code(t) = "I")
        Assert.Empty(Find(New CPatternScallops, Series(Enumerable.Range(0, 40).Select(Function(t) 100.0F + t))))
    End Sub

    <Fact>
    Public Sub TradingRangeBrokenUpward()
        Dim afCycle() As Single = {100, 102, 104, 105, 104, 102, 100, 98, 96, 95, 96, 98}
        ' Four 12-bar cycles run between 95 and 105, then bar 48 closes at 108, above the range's
        ' top.
        Dim oDP As CSeriesDP = Series(Enumerable.Range(0, 48).Select(Function(n) afCycle(n Mod 12)).Concat(New Single() {108}))

        Dim atResults() As TResult = Find(New CPatternRanges, oDP)

        Assert.Equal(0, StartOf(atResults, oDP, 48, "U", Sign.Bullish))
        Assert.Single(atResults)
        Assert.Empty(Find(New CPatternRanges, Series(Enumerable.Range(0, 60).Select(Function(t) 100.0F + t))))
    End Sub

    <Fact>
    Public Sub EveryFinderIsCreatedByItsProgId()
        For Each sClass As String In {"HeadShoulders", "TopBottom", "CupHandle", "Channels", "Scallops", "Ranges"}
            ' CreateObject resolves each finder by its ProgID, and the finder's UniqueID equals
            ' the class name without its CPattern prefix.
            Assert.Equal(sClass, CType(CreateObject("VTPatternsFour80.CPattern" & sClass), CPatternBase).UniqueID)
        Next
    End Sub
End Class
