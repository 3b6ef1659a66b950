''' <summary>
''' Exercises CPeriod's conversions between a period and its encoded forms: field-name prefixes,
''' packed compression codes, parameter strings, descriptions in each format and loose user text.
''' Each test builds a form from known values and checks that reading it back gives the same
''' periodicity, compression, unit or value.
''' </summary>
Public Class CPeriodTests

    ''' Field prefixes and packed compressions come back as the periods they were made from.
    <Fact>
    Public Sub PeriodCodesEncodedAndDecoded()
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim sField As String = ""

        Assert.Equal("d5_", CPeriod.FieldPrefix(enuPeriodicity.Daily, 5))
        ' Daily at compression 1 drops the number, while Minute keeps it even at 1.
        Assert.Equal("d_", CPeriod.FieldPrefix(enuPeriodicity.Daily, 1))
        Assert.Equal("m1_", CPeriod.FieldPrefix(enuPeriodicity.Minute, 1))
        ' The prefix is split off at the underscore, so m120_Close gives Minute, 120 and the field
        ' Close.
        Assert.True(CPeriod.DeductPrefix("m120_Close", nPeriodicity, nCompression, sField))
        Assert.Equal(enuPeriodicity.Minute, nPeriodicity)
        Assert.Equal(120S, nCompression)
        Assert.Equal("Close", sField)
        ' A prefix with no number, such as o_, reads as compression 1.
        Assert.True(CPeriod.DeductPrefix("o_Volume", nPeriodicity, nCompression, sField))
        Assert.Equal(enuPeriodicity.Monthly, nPeriodicity)
        Assert.Equal(1S, nCompression)
        ' No underscore after the code: not a prefix, the name comes back whole.
        Assert.False(CPeriod.DeductPrefix("m1Open", nPeriodicity, nCompression, sField))
        Assert.Equal("m1Open", sField)

        Dim nUnit As enuPriceUnit
        Dim fValue As Single
        Dim nCode As Short = CPeriod.CodeCompression(enuPriceUnit.enuPriceUnitATR, 2.5F)
        ' 8217 is 8192 + 25: the value in tenths, 25, sits in the low 13 bits, and 1 sits in the
        ' bits above for the ATR unit.
        Assert.Equal(8217S, nCode)
        Assert.True(CPeriod.DecodeCompression(nCode, nUnit, fValue))
        Assert.Equal(enuPriceUnit.enuPriceUnitATR, nUnit)
        Assert.Equal(2.5F, fValue, 3)
        ' All 13 value bits come back: 500 is 5000 tenths.
        Assert.True(CPeriod.DecodeCompression(CPeriod.CodeCompression(enuPriceUnit.enuPriceUnitATR, 500), nUnit, fValue))
        Assert.Equal(500.0F, fValue, 3)

        Dim nATR As Integer
        Dim fUser As Single
        ' The string is built from value, unit, ATR length and user value, and it is parsed back
        ' into unit, value, ATR length and user value, which is a different argument order.
        CPeriod.ParsePeriodParams(CPeriod.BuildPeriodParamsString(1.5F, enuPriceUnit.enuPriceUnitPercent, 14, 2), nUnit, fValue, nATR, fUser)
        Assert.Equal(enuPriceUnit.enuPriceUnitPercent, nUnit)
        Assert.Equal(1.5F, fValue, 3)
        Assert.Equal(14, nATR)
        Assert.Equal(2.0F, fUser, 3)
    End Sub

    ''' Every description format reads back as the period it describes, in any letter case.
    <Fact>
    Public Sub DescriptionsRoundTrip()
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        For Each nSource As enuPeriodicity In New enuPeriodicity() {enuPeriodicity.Tick, enuPeriodicity.Shares, enuPeriodicity.Range, enuPeriodicity.Minute, enuPeriodicity.Daily, enuPeriodicity.Weekly, enuPeriodicity.Monthly, enuPeriodicity.Quarterly, enuPeriodicity.Yearly}
            For nFormat As CPeriod.enuCPeriodDescription = CPeriod.enuCPeriodDescription.enuRegular To CPeriod.enuCPeriodDescription.enuXShortTL
                For Each nSourceCompression As Short In New Short() {1, 2, 15}
                    ' Each description is lower-cased before parsing, so GetTimeframe is expected
                    ' to ignore case. This holds for every periodicity listed, every format from
                    ' enuRegular to enuXShortTL, and compressions 1, 2 and 15.
                    CPeriod.GetTimeframe(LCase(CPeriod.GetDescription(nSource, nSourceCompression, nFormat)), nFormat, nPeriodicity, nCompression)
                    Assert.Equal(nSource, nPeriodicity)
                    Assert.Equal(nSourceCompression, nCompression)
                Next
            Next
        Next

        Dim oPeriod As New CPeriod
        oPeriod.Initialize(enuPeriodicity.Minute, 15)
        Assert.Equal("15 MINUTES", oPeriod.Description)
        Assert.Equal("15 M", oPeriod.XShortDescription)
        ' Setting Description parses the text, so 3 weeks gives Weekly with compression 3.
        oPeriod.Description = "3 weeks"
        Assert.Equal(enuPeriodicity.Weekly, CType(oPeriod.Periodicity, enuPeriodicity))
        Assert.Equal(3S, oPeriod.Compression)
    End Sub

    ''' Loose user text finds its period; only minutes keep a compression, at most 1000.
    <Theory>
    <InlineData("15 min", enuPeriodicity.enuPeriodMinutes, 15)>
    <InlineData("Daily", enuPeriodicity.enuPeriodDaily, 1)>
    <InlineData("2 W", enuPeriodicity.enuPeriodWeekly, 1)>
    <InlineData("mo", enuPeriodicity.enuPeriodMonthly, 1)>
    <InlineData("2000M", enuPeriodicity.enuPeriodMinutes, 1000)>
    <InlineData("abc", enuPeriodicity.enuPeriodInvalid, 1)>
    Public Sub FuzzyDescriptionsParsed(ByVal sText As String, ByVal nExpected As enuPeriodicity, ByVal nCompression As Short)
        Dim oPeriod As New CPeriod
        ' 2 W gives compression 1, and 2000M is capped at 1000. Text that matches nothing gives
        ' enuPeriodInvalid with compression 1, and BasePeriodicity is expected to match
        ' Periodicity.
        oPeriod.SetPCFromFuzzyDescription(sText)
        Assert.Equal(nExpected, CType(oPeriod.Periodicity, enuPeriodicity))
        Assert.Equal(nCompression, oPeriod.Compression)
        Assert.Equal(nExpected, CType(oPeriod.BasePeriodicity, enuPeriodicity))
    End Sub

End Class
