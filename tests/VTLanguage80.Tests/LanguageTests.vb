Imports VTIndi80

''' <summary>
''' The script language's functions evaluated as the host runs a script: a context pushed for a
''' data pack, functions called on it, the context popped. One class, so the shared state
''' (indicator library, plug-in list, data cache) is used by one test at a time.
''' </summary>
Public Class LanguageTests

    Private Const NYSE As CIndicatorLibBase.enuMarketBreadthExchange = CIndicatorLibBase.enuMarketBreadthExchange.NYSE

    Public Sub New()
        _modMain._Initialize(Nothing)
        _modIndicators._Initialize(New CIndicatorLib)
    End Sub

    ' Daily closes from 6 Jan 2020, one a day.
    Private Shared Function Days(ByVal sSymbol As String, ByVal oWorld As CScriptWorld, ByVal ParamArray afClose() As Single) As CScriptDP
        Dim oDP As New CScriptDP(sSymbol, oWorld)
        For i As Integer = 0 To afClose.Length - 1
            oDP.AddClose(#1/6/2020#.AddDays(i), afClose(i))
        Next
        Return oDP
    End Function

    ''' Contexts stack: an inner run has its own data, scores and failure flag, and popping it
    ''' gives the outer run back; with nothing pushed the flag reads False.
    <Fact>
    Public Sub ScriptContextPushedAndPopped()
        Dim oWorld As New CScriptWorld
        Dim oOuter As CScriptDP = Days("OUT", oWorld, 10, 11, 12, 13, 14)
        Dim oInner As CScriptDP = Days("IN", oWorld, 20, 21, 22)

        _modMain._PushObjects(enumVBAScriptType.enuStop, oOuter, Nothing, Nothing, enuSignals.enuSignalsNone, 1, 3, 11.0F, New Short() {0, 2, 4, 0, 1}, New Short() {0, 0, 0, 3, 0})
        Assert.Same(oOuter, _modMain.SymbolData)
        Assert.Equal(1, Signal.EntryRecord)
        Assert.Equal(New Single() {0, 2, 4, 0, 1}, _modMain.LongAdvisor())
        Assert.Equal(New Single() {0, 0, 0, 3, 0}, _modMain.ShortAdvisor())

        _modMain._PushObjects(enumVBAScriptType.enuIndicator, oInner)
        Assert.Same(oInner, _modMain.SymbolData)
        Assert.Equal(-1, Signal.EntryRecord)
        Assert.Equal(New Single(2) {}, _modMain.LongAdvisor())
        _modMain._SetVBAFailure(True)
        Assert.True(_modMain._GetVBAFailure())
        _modMain._PopObjects()

        Assert.Same(oOuter, _modMain.SymbolData)
        Assert.False(_modMain._GetVBAFailure())
        Assert.Equal(3, Signal.ExitRecord)
        _modMain._PopObjects()

        modOTError.ResetError()
        Assert.False(_modMain._GetVBAFailure())
        Assert.True(modOTError.ErrorOccurred())
    End Sub

    ''' Indicator, math and market-breadth functions give what the indicator library gives; where
    ''' it can't compute, a zero series and the failure flag.
    <Fact>
    Public Sub IndicatorMathAndBreadthFunctions()
        Dim oDP As CScriptDP = Days("IND", New CScriptWorld, 10, 12, 11, 13, 15, 14, 16)
        _modMain._PushObjects(enumVBAScriptType.enuIndicator, oDP)
        Try
            Dim afExpected() As Single = Nothing
            Assert.True(New CIndicatorLib().indSimpleMovAvg(0, 7, oDP.ArrClose, 3, afExpected))
            Dim afSMA() As Single = _modIndicators.MovingAverageSimple(3)
            Assert.Equal(afExpected, afSMA)
            Assert.Equal(13.0F, afSMA(4))
            Assert.Equal(New Single() {0, 0, 33, 36, 39, 42, 45}, _modIndicators.Summation(3))
            Assert.False(_modMain._GetVBAFailure())

            ' More periods than bars; the log of a negative number.
            Assert.Equal(New Single(6) {}, _modIndicators.MovingAverageSimple(20))
            Assert.True(_modMain._GetVBAFailure())
            _modMain._SetVBAFailure(False)
            Assert.Equal(New Single() {0, 0}, _modIndicators.Logarithm(New Single() {-1, 1}))
            Assert.True(_modMain._GetVBAFailure())
            _modMain._SetVBAFailure(False)

            ' No breadth data reaches the library: a zero series for every bar, and the flag.
            Assert.False(New CIndicatorLib().indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.ADLINE, NYSE, oDP, Nothing, 0, 0))
            Assert.Equal(New Single(6) {}, _modIndicators.MB_AdvanceDeclineLine(NYSE))
            Assert.True(_modMain._GetVBAFailure())
        Finally
            _modMain._PopObjects()
        End Try
    End Sub

    ''' A plug-in function creates the plug-in registered under its name and returns its series;
    ''' a plug-in that isn't loaded gives zeros and the failure flag.
    <Fact>
    Public Sub PluginFunctionsReturnThePluginsValues()
        Dim nTicks As enuMoneyZoneUnit = enuMoneyZoneUnit.enuMoneyZoneUnitTicksPerIncrement
        CLanguageLib.mcolIndicators("Money Zone") = "VTMoneyZone80.CMoneyZone"
        _modMain._PushObjects(enumVBAScriptType.enuIndicator, ThreeSessions())
        Try
            Assert.Equal(New Single() {0, 0, 0, 0, 0, 15}, _modIndicators.MoneyZone_Upper(1, nTicks, 20, 1))
            Assert.Equal(New Single() {0, 0, 0, 0, 0, 13}, _modIndicators.MoneyZone_Lower(1, nTicks, 20, 1))
            Assert.False(_modMain._GetVBAFailure())

            Assert.Equal(New Single(5) {}, _modIndicators.CallVolume())
            Assert.True(_modMain._GetVBAFailure())
        Finally
            _modMain._PopObjects()
        End Try
    End Sub

    ''' FloorPivot(level) gives that level of the bar before's floor pivots: after high 12, low 10 and
    ''' close 11, pivot 11, S1 = 22 - 12 = 10, R2 = 11 + (12 - 10) = 13; level 6 is sent as 0.
    <Fact>
    Public Sub FloorPivotGivesTheLevelAskedFor()
        _modMain._PushObjects(enumVBAScriptType.enuIndicator, ThreeSessions(enuPeriodicity.enuPeriodDaily))
        Try
            Assert.Equal(13.0F, _modIndicators.FloorPivot(3)(1))
            Assert.Equal(10.0F, _modIndicators.FloorPivot(2)(1))
            Assert.Equal(11.0F, _modIndicators.FloorPivot(6)(1))
        Finally
            _modMain._PopObjects()
        End Try
    End Sub

    ''' Another symbol's closes line up with the current symbol's bars by date (a missing day
    ''' carries the last close on, a day before its first stays 0); an unknown symbol gives zeros.
    ''' InList is -1 on every bar for a member of the list and 0 otherwise.
    <Fact>
    Public Sub CrossSymbolData()
        Dim oWorld As New CScriptWorld
        Dim oMain As CScriptDP = Days("MAIN", oWorld, 10, 11, 12, 13, 14)
        Dim oOther As New CScriptDP("OTHER", oWorld)
        oOther.AddClose(#1/7/2020#, 20)
        oOther.AddClose(#1/8/2020#, 22)
        oOther.AddClose(#1/10/2020#, 23)
        oWorld.colLists("Watch") = New HashSet(Of String) From {"OTHER"}

        _modMain._PushObjects(enumVBAScriptType.enuIndicator, oMain)
        Try
            Assert.Equal(New Single() {0, 20, 22, 22, 23}, _modMain.GetClose("OTHER"))
            Assert.Equal(New Single() {0, 20, 22, 22, 23}, _modMain.GetClose("OTHER"))
            Assert.Equal(New Single(4) {}, _modMain.GetClose("NONE"))
            Assert.Equal(New Single() {-1, -1, -1, -1, -1}, _modMain.InList("Watch", "OTHER"))
            Assert.Equal(New Single(4) {}, _modMain.InList("Watch", "NONE"))
        Finally
            _modMain._PopObjects()
        End Try
    End Sub

End Class
