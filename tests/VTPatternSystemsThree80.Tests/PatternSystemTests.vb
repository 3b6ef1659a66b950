' Tests the pattern-system helpers against the version-3 gap finder. CTestSignals and CTestPlot
' record each call as a string, so the output can be compared as arrays. GapAfterAFall builds the
' series, and RunSignals, RunSystemMeasurements and PlotSignals are then called on it in turn; a
' pattern manager is made before these calls and disposed after them. A separate test checks that
' the timed message box blocks until its timeout and then hides.
Imports VTPatternsThree80
Imports VTPatternSystemsThree80
Imports TResult = VTBase80.CPatternBase.TypePatternResult

''' <summary>The pattern systems' helpers as a system calls them, on the version-3 gap finder.</summary>
<Collection("Pattern systems")>
Public Class PatternSystemTests

    ''' <summary>31 bars falling ever faster, then two bars gapping up over the last: a breakaway gap ending on bar 32.</summary>
    Private Shared Function GapAfterAFall() As CTestSeries
        Dim oDP As New CTestSeries
        For nBar As Integer = 0 To 30
            ' Closes follow 150 - 0.05·n²: bar 0 is 150 and bar 30 is 105, and each step is
            ' 0.05·(2n-1), so the last step (29 to 30) drops 2.95.
            oDP.AddClose(150.0F - 0.05F * nBar * nBar)
        Next
        ' Bar 31 opens at 110.6 with a low of 110.3, well above bar 30's close of 105, which makes
        ' the gap; bar 32 closes at 111.8, the value the buy signal carries.
        oDP.AddBar(110.6, 111.5, 110.3, 111.2)
        oDP.AddBar(111.2, 112, 110.8, 111.8)
        Return oDP
    End Function

    ''' A system's signals: a buy on the last bar of each complete pattern within the length window
    ''' and at least the system's strength (ranked by the classifications database), none outside
    ''' the window or the strength; its measurements on the patterns' last bars; and its plot: the
    ''' patterns with the finder's lines, then the signals.
    <Fact>
    Public Sub SignalsMeasurementsAndPlotOfAPatternSystem()
        Dim oApp As New CPatternApp
        Dim oMgr As VTPatternEngine80.CPatternManager = oApp.NewManager()
        Dim oDP As CTestSeries = GapAfterAFall()
        Dim oGap As New CPatternGap3
        Dim oSignals As CSignalsBase = New CTestSignals
        Dim oPlot As New CTestPlot
        Dim atResults() As TResult

        ' The records run from 0 to 32, plotting is on, the strength asked for is 5, and 1 and 5
        ' bound the length window; the single result comes back with strength 5.
        atResults = modPatternSystemUtils.RunSignals(0, 32, oDP, oSignals, New CSeriesIndicators, oPlot, True, oGap, enuPatternPower.enuPatternPower5, 1, 5)
        ' The entry has the three-field form AddSignalToPlot writes: the signal number, record 32
        ' and the close 111.8.
        Assert.Equal(New String() {CInt(enuSignals.BuySignal) & " 32 111.8"}, CType(oSignals, CTestSignals).Signals.ToArray())
        Assert.Equal("+_B", atResults.Single().sPatternKey.Substring(0, 3))
        Assert.Equal(enuPatternPower.enuPatternPower5, atResults.Single().nStrength)

        ' With the window's lower bound raised to 3, no pattern qualifies and RunSignals returns
        ' Nothing.
        Assert.Null(modPatternSystemUtils.RunSignals(0, 32, oDP, New CTestSignals, New CSeriesIndicators, oPlot, True, oGap, enuPatternPower.enuPatternPower5, 3, 5))
        ' When the records end at 31, the gap ending on bar 32 is outside the run, so even
        ' strength 1 gives Nothing.
        Assert.Null(modPatternSystemUtils.RunSignals(0, 31, oDP, New CTestSignals, New CSeriesIndicators, oPlot, True, oGap, enuPatternPower.enuPatternPower1, 1, 5))

        Dim afMeasurements() As Single = modPatternSystemUtils.RunSystemMeasurements(0, 32, oDP, New CSeriesIndicators, oGap, 0)
        Assert.Equal(34, afMeasurements.Length)
        Assert.Equal(atResults.Single().afMeasurements(0), afMeasurements(32))
        ' Bar 31 holds 0 because no pattern ends there; only the pattern's last bar carries its
        ' measurement.
        Assert.Equal(0.0F, afMeasurements(31))

        modPatternSystemUtils.PlotSignals(atResults, oDP, oSignals, New CSeriesIndicators, oPlot, True, oGap)
        ' The pattern's rectangle over bars 30 to 32 is drawn first and the signals after it, the
        ' order the test's summary gives.
        Assert.Equal(New String() {"Rect 30 32", "Signals " & CInt(enuSignals.BuySignal) & " 32"}, oPlot.Calls.ToArray())
        oMgr.Dispose()
        Assert.False(modOTError.ErrorOccurred(), oApp.LogText())
    End Sub

    ''' The timed message box shows its message and closes itself when its time is up.
    <Fact>
    Public Sub MessageBoxClosesItselfAfterItsTimeout()
        Dim oBox As New frmMsgBox
        Dim dStart As Date = Now

        ' The last argument is the timeout in seconds; Activate_Form returns only after the box
        ' has closed, so the elapsed time is measured across it.
        oBox.Activate_Form("Pattern Systems", "The system has no signals." & vbCr & "Try another pattern.", 1)
        Assert.InRange((Now - dStart).TotalSeconds, 1.0, 10.0)
        Assert.Equal("Pattern Systems", oBox.Text)
        Assert.Equal("The system has no signals." & vbCr & "Try another pattern.", oBox.lblMessage.Text)
        Assert.False(oBox.Visible)
    End Sub

End Class

''' <summary>A system's signals, kept as "signal (its number) record value".</summary>
Public Class CTestSignals
    Inherits CSignalsExBase

    ''' <summary>
    ''' Each entry is either "signal record" or "signal record value"; ArrPlotAtValues reads the
    ''' third field, so it works only when every entry came from AddSignalToPlot.
    ''' </summary>
    Public ReadOnly Signals As New List(Of String)

    Public Overrides Property AcceptableSignals() As enumAcceptableSignals
    Public Overrides Sub Reset()
        Signals.Clear()
    End Sub
    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer)
        Signals.Add(String.Format("{0} {1}", CInt(nSignal), nRec))
    End Sub
    ''' <summary>
    ''' The overloads with a value or positions drop those extras and record only the signal and the
    ''' record.
    ''' </summary>
    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
        AddSignal(nSignal, nRec)
    End Sub
    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
        AddSignal(nSignal, nRec)
    End Sub
    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer)
        AddSignal(nSignal, nRec)
    End Sub
    Public Overrides Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
        Signals.Add(String.Format("{0} {1} {2}", CInt(nSignal), nRec, fPlotAtValue))
    End Sub
    Public Overrides Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean
        ' Returns no trades, so a caller stepping through trades stops at once.
        Return False
    End Function
    Public Overrides ReadOnly Property NumberOfSignals() As Integer
        Get
            Return Signals.Count
        End Get
    End Property
    Public Overrides ReadOnly Property ArrPlotAtValues() As Single()
        Get
            Return Signals.Select(Function(s) CSng(s.Split(" "c)(2))).ToArray
        End Get
    End Property
    Public Overrides ReadOnly Property ArrRecordNumbers() As Integer()
        Get
            Return Signals.Select(Function(s) CInt(s.Split(" "c)(1))).ToArray
        End Get
    End Property
    Public Overrides ReadOnly Property ArrSignals() As enuSignals()
        Get
            Return Signals.Select(Function(s) CType(CInt(s.Split(" "c)(0)), enuSignals)).ToArray
        End Get
    End Property
    Public Overrides ReadOnly Property ArrZone() As enuPCDChartZone()
        Get
            ' One default zone per signal, so the array's length matches the other arrays.
            Return New enuPCDChartZone(Signals.Count - 1) {}
        End Get
    End Property
    Public Overrides ReadOnly Property LastSignal() As enuSignals
        Get
            ' Last throws when no signal has been recorded.
            Return ArrSignals.Last
        End Get
    End Property
End Class

''' <summary>A system's chart plot that keeps what is drawn on it.</summary>
Public Class CTestPlot
    Inherits CSystemPlotExBase

    Public ReadOnly Calls As New List(Of String)

    Public Overrides ReadOnly Property PlotType() As enuPlotType
        Get
            Return enuPlotType.enuPlotTypeSystem
        End Get
    End Property
    Public Overrides Property Name() As String = "Pattern System"
    Public Overrides Sub PlotPriceSignals(ByVal oSignals As CSignalsBase)
        Dim oEx As CSignalsExBase = CType(oSignals, CSignalsExBase)
        ' One entry per call, joining "signal record" pairs with commas, for example "Signals 1
        ' 32" when the buy signal's number is 1.
        Calls.Add("Signals " & String.Join(",", Enumerable.Range(0, oEx.NumberOfSignals).Select(Function(n) CInt(oEx.ArrSignals(n)) & " " & oEx.ArrRecordNumbers(n))))
    End Sub
    ''' <summary>
    ''' The line, rectangle and marker overrides keep only the record numbers, which is all the
    ''' asserts compare.
    ''' </summary>
    Public Overrides Sub PlotPriceLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
        Calls.Add(String.Format("Line {0} {1}", lStartRecord, lEndRecord))
    End Sub
    Public Overrides Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Calls.Add(String.Format("Rect {0} {1}", lStartRec, lEndRec))
    End Sub
    Public Overrides Sub PlotPriceVerticalMarker(ByVal lRecords As Integer, ByVal fHigh As Single, ByVal fLow As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
        Calls.Add(String.Format("Marker {0}", lRecords))
    End Sub
End Class
