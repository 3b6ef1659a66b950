''' <summary>
''' Checks shared numeric helpers: tolerant comparisons of prices, doubles and singles, the decimals
''' to show for a value or a bar, and building and parsing option symbols in the OSI and Dalriza
''' formats. Bar wraps four prices in a one-bar CSeriesDP for the precision checks.
''' </summary>
Public Class MathAndOptionsTests

    ''' Prices within a cent compare equal; doubles use the given precision or the default one.
    <Fact>
    Public Sub PricesCompared()
        ' Each comparison returns -1, 0 or 1. 10.005 is within a cent of 10.0, while 10.02 and
        ' 9.98 are two cents off.
        Assert.Equal(0, ComparePrices(10.005F, 10.0F))
        Assert.Equal(1, ComparePrices(10.02F, 10.0F))
        Assert.Equal(-1, ComparePrices(9.98F, 10.0F))
        ' A precision of 0 selects the default one, under which a gap of 0.000001 counts as equal.
        Assert.Equal(0, CompareDoubles(1.000001, 1.0, 0))
        Assert.Equal(1, CompareDoubles(1.1, 1.0, 0.05))
        Assert.Equal(0, CompareSinglesPct(100, 105.5F, 0.05F))
        Assert.Equal(1, CompareSinglesPct(100, 107, 0.05F))
        Assert.Equal(-1, CompareSinglesPct(100, 93, 0.05F))
    End Sub

    ''' Decimals to show for a bar: its own decimals, at least 4 under 2, 3 under 10, else 2.
    <Fact>
    Public Sub PricePrecision()
        Assert.Equal(2, NumDecimals(1.25))
        Assert.Equal(0, NumDecimals(3.0))
        ' One third has endless decimals, and NumDecimals stops at 8.
        Assert.Equal(8, NumDecimals(1.0 / 3.0))
        Assert.Equal(4, NumDecimals(5000.1234))
        Dim oCheap As CSeriesDP = Bar(1.5F, 1.75F, 1.25F, 1.5F)
        Dim oMid As CSeriesDP = Bar(5.5F, 6.0F, 5.0F, 5.5F)
        Dim oDear As CSeriesDP = Bar(50.0F, 51.125F, 49.5F, 50.5F)
        Assert.Equal(4, GetDPPricePrecission(oCheap, 0))
        Assert.Equal(3, GetDPPricePrecission(oMid, 0))
        Assert.Equal(3, GetDPPricePrecission(oDear, 0))
        ' With 0, the 50 bar gets 3 from the decimals of 51.125; with 1 as the second argument, it
        ' gets 2.
        Assert.Equal(2, GetDPPricePrecission(oDear, 1))
    End Sub

    ''' Option symbols in both formats are built and read back; other text is refused.
    <Fact>
    Public Sub OptionSymbolsParsedAndBuilt()
        Dim bCall As Boolean
        Dim sUnderlying As String = ""
        Dim dExpiration As Date
        Dim fStrike As Single

        Dim sOSI As String = BuildOptionSymbolOSI(True, "MSFT", #1/21/2022#, 25)
        ' OSI pads the root to six characters, then writes yymmdd, C or P, and the strike times
        ' 1000 in eight digits, so 25 becomes 00025000.
        Assert.Equal("MSFT  220121C00025000", sOSI)
        Assert.True(ParseOptionSymbol("." & sOSI, bCall, sUnderlying, dExpiration, fStrike))
        Assert.True(bCall)
        Assert.Equal("MSFT", sUnderlying)
        Assert.Equal(#1/21/2022#, dExpiration)
        Assert.Equal(25.0F, fStrike)

        Dim sDalriza As String = BuildOptionSymbolDalriza(False, "ibm", #3/18/2016#, 47.5F)
        ' The Dalriza form upper-cases the root and writes root/mmddyy, then P or C, then the
        ' strike as given.
        Assert.Equal("IBM/031816P47.5", sDalriza)
        Assert.True(ParseOptionSymbol(sDalriza, bCall, sUnderlying, dExpiration, fStrike))
        Assert.False(bCall)
        Assert.Equal("IBM", sUnderlying)
        Assert.Equal(#3/18/2016#, dExpiration)
        Assert.Equal(47.5F, fStrike)

        Assert.True(IsOptionSymbolDalrizaFormat("SPX/123120C3000"))
        Assert.False(IsOptionSymbolDalrizaFormat("MSFT"))
        ' Month 13 is refused here, and X in place of C or P is refused below.
        Assert.False(ParseOptionSymbol("IBM/133116P47.5", bCall, sUnderlying, dExpiration, fStrike))
        Assert.False(ParseOptionSymbol("MSFT  220121X00025000", bCall, sUnderlying, dExpiration, fStrike))
    End Sub

    Private Shared Function Bar(ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single) As CSeriesDP
        Bar = New CSeriesDP
        Bar.AddBar(fOpen, fHigh, fLow, fClose)
    End Function

End Class
