Imports VTBase80

Public Class WoodiesCCITests

    ' Typical price = close (high and low one point either side). Worked by hand with CCI 3, TCCI 2,
    ' LSMA 3: CCI = 0, 0, 100, 100, 100, 28.57, -100, -100; TCCI > 0 on records 1-4, < 0 on 5-7;
    ' LSMA = -, -, 12.83, 15.83, 19.83, 19.83, 17.17, 14.17.
    Private Shared Function MakeDP() As CSeriesDP
        Dim afClose() As Single = {10, 11, 13, 16, 20, 19, 17, 14}
        Dim nNum As Integer = afClose.Length
        Dim adDate(nNum - 1) As Date
        Dim afHigh(nNum - 1), afLow(nNum - 1), afVolume(nNum - 1) As Single
        For i As Integer = 0 To nNum - 1
            adDate(i) = #1/1/2024#.AddDays(i)
            afHigh(i) = afClose(i) + 1
            afLow(i) = afClose(i) - 1
        Next
        Return New CSeriesDP(adDate, afClose, afHigh, afLow, afClose, afVolume, enuPeriodicity.enuPeriodDaily, 0.01)
    End Function

    ' As the script function WoodiesCCI does: the class by its ProgID, its four parameters, then
    ' computed with the indicator library. Nothing when it can't be computed.
    Private Shared Function Compute(ByVal afParams() As Single, ByRef afShort() As Single) As Single()
        Dim oIndicator As CIndicatorBase = CType(CreateObject("VTWoodiesCCI80.CWoodiesCCI"), CIndicatorBase)
        Assert.Equal("Woodies CCI", oIndicator.Name)
        Assert.Equal(4, oIndicator.NumParameters)
        For i As Integer = 0 To 3
            oIndicator.ParameterValue(i) = afParams(i)
        Next
        Dim afLong() As Single = Nothing
        Dim bSeperate As Boolean
        If Not oIndicator.GetEntryFilterData(MakeDP(), New VTIndi80.CIndicatorLib(), afLong, afShort, bSeperate) Then Return Nothing
        Assert.True(bSeperate)
        Return afLong
    End Function

    ''' The CCI stands in the long series where the CCI has been above zero for the trend periods,
    ''' the turbo CCI is above zero and the close is above the LSMA; in the short series the mirror.
    <Fact>
    Public Sub ComputesForItsFourParameters()
        Dim afShort() As Single = Nothing
        Dim afLong() As Single = Compute(New Single() {3, 2, 3, 2}, afShort)
        Assert.Equal(New Single() {0, 0, 0, 100, 100, 0, 0, 0}, Rounded(afLong))
        Assert.Equal(New Single() {0, 0, 0, 0, 0, 0, 0, -100}, Rounded(afShort))

        ' A one-bar trend turns at once: record 2 joins the longs and record 6 the shorts.
        afLong = Compute(New Single() {3, 1, 3, 2}, afShort)
        Assert.Equal(New Single() {0, 0, 100, 100, 100, 0, 0, 0}, Rounded(afLong))
        Assert.Equal(New Single() {0, 0, 0, 0, 0, 0, -100, -100}, Rounded(afShort))

        ' An LSMA of two closes ends on the close itself, so no close is beyond it.
        afLong = Compute(New Single() {3, 1, 2, 2}, afShort)
        Assert.True(afLong.Concat(afShort).All(Function(f) f = 0))

        ' A CCI longer than the data: nothing to give.
        Assert.Null(Compute(New Single() {20, 2, 3, 2}, afShort))
    End Sub

    Private Shared Function Rounded(ByVal af() As Single) As Single()
        Return af.Select(Function(f) CSng(Math.Round(f, 2))).ToArray()
    End Function

End Class
