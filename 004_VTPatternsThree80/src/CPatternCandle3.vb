' Finds candlestick reversal patterns in a price series and returns one result for each match.
' FindPatterns walks the records from nStartRec to nEndRec and asks Classify which pattern, if
' any, ends at each record and how many bars it spans. For each match it then measures the prior
' trend into the pattern's first bar and compares the last bar's volume with the average of the
' bars before it. Each result carries the code letter, a bullish or bearish sign, two code digits
' and three measurements. Both methods read the four parameters in mafParamValue, which
' ValidParameters checks.
Option Explicit On

''' <summary>
''' Candlestick reversal patterns, classified by the trend they end and the volume they come on:
''' hammer, hanging man, inverted hammer, shooting star, engulfing, piercing line, dark cloud
''' cover, morning and evening star. The slope code is the size of the prior trend (percent, 0-9),
''' the time code the volume against its average (halves, 0-9).
''' </summary>
<Runtime.InteropServices.ProgId("VTPatternsThree80.CPatternCandle3")> _
Public Class CPatternCandle3
    Inherits CPatternBase

    ''' <summary>
    ''' Classify returns an index into this array. Even indices are bullish and odd ones bearish,
    ''' because FindPatterns takes the sign from the index's parity, so the pairs must keep this
    ''' order. masDescriptions must also match it position by position.
    ''' </summary>
    Private Shared ReadOnly masCodes() As String = {"H", "G", "I", "S", "E", "F", "P", "D", "M", "V"}
    Private Shared ReadOnly masDescriptions() As String = {"Hammer", "Hanging Man", "Inverted Hammer", "Shooting Star", "Bullish Engulfing", _
                                                          "Bearish Engulfing", "Piercing Line", "Dark Cloud Cover", "Morning Star", "Evening Star"}

    Public Sub New()
        msName = "Candlesticks 3"
        msShortName = "Candle3"
        msUniqueID = "Candle3"
        mbCPRM3 = True
        ' The three measurements are, in the order FindPatterns writes them: the trend in percent,
        ' the last bar's body as a percent of its range, and the volume ratio.
        mnNumMeasurements = 3
        'Parameter 0 = bars over which the prior trend is measured
        'Parameter 1 = largest body, in percent of the bar's range, that counts as small
        'Parameter 2 = least ratio of the long shadow to the body
        'Parameter 3 = bars the average volume is taken over
        masParamName = New String() {"Trend Bars", "Small Body %", "Shadow Ratio", "Volume Bars"}
        mafParamValue = New Single() {5.0F, 30.0F, 2.0F, 10.0F}
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 1 Or mafParamValue(1) <= 0 Or mafParamValue(1) >= 100 Or mafParamValue(2) <= 0 Or mafParamValue(3) < 1 Then
            sErrorDescription = "Trend Bars and Volume Bars must be at least 1, Small Body % between 0 and 100 and Shadow Ratio above 0."
            Return False
        End If
        Return True
    End Function

    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        ' An unknown code gives Nothing rather than raising an error.
        Dim nIndex As Integer = Array.IndexOf(masCodes, sCode)
        Return If(nIndex < 0, Nothing, masDescriptions(nIndex))
    End Function

    Public Overrides Function GetAllPatternCodes() As String()
        ' A copy is returned so that callers cannot alter the shared array.
        Return CType(masCodes.Clone, String())
    End Function

    Public Overrides Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, _
                                           ByVal atPrevResults() As CPatternBase.TypePatternResult, _
                                           ByVal nStartRec As Integer, ByVal nEndRec As Integer) As CPatternBase.TypePatternResult()
        Dim sNativeErrorInfo As String = String.Empty
        Dim atResults() As CPatternBase.TypePatternResult = Nothing
        Dim afOpen() As Single, afHigh() As Single, afLow() As Single, afClose() As Single, afVolume() As Single
        Dim nRec As Integer, nCode As Integer, nBars As Integer, nTrendBars As Integer, nVolumeBars As Integer
        Dim fTrend As Single, fVolumeRatio As Single, fAverage As Single, fRange As Single

        Try
            ' With no data the result is Nothing. A run that finds no match instead returns an
            ' empty array.
            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing
            afOpen = oDP.ArrOpen : afHigh = oDP.ArrHigh : afLow = oDP.ArrLow : afClose = oDP.ArrClose : afVolume = oDP.ArrVolume
            nTrendBars = CInt(mafParamValue(0))
            nVolumeBars = CInt(mafParamValue(3))

            ' Classify reads back as far as nRec - 3 - nTrendBars, and the volume average reads
            ' the nVolumeBars bars before nRec. The first record is chosen so that both start at
            ' index 0 or later. With the defaults of 5 and 10 this is record 10 or nStartRec,
            ' whichever is greater.
            For nRec = Math.Max(nStartRec, Math.Max(nTrendBars + 3, nVolumeBars)) To nEndRec
                nCode = Classify(afOpen, afHigh, afLow, afClose, nRec, nBars)
                If nCode < 0 Then Continue For

                ' The trend into the pattern's first bar, and the volume of its last bar.
                fTrend = (afClose(nRec - nBars) - afClose(nRec - nBars - nTrendBars)) / afClose(nRec - nBars - nTrendBars) * 100.0F
                ' The average covers the nVolumeBars bars before nRec and excludes nRec itself.
                ' For example, ten bars of volume 100 average 100, so a last bar of 250 gives a
                ' ratio of 2.5.
                fAverage = 0
                For nBar As Integer = nRec - nVolumeBars To nRec - 1
                    fAverage += afVolume(nBar) / nVolumeBars
                Next
                ' A zero average gives a ratio of 0 instead of dividing by zero.
                fVolumeRatio = If(fAverage > 0, afVolume(nRec) / fAverage, 0)
                fRange = afHigh(nRec) - afLow(nRec)

                ' The pattern spans nRec - nBars + 1 to nRec, so a morning star found at record 20
                ' covers records 18 to 20. The time digit is in halves: a ratio of 2.5 is passed
                ' as 5.
                AppendPattern(atResults, oDP, PatternData(nRec - nBars + 1, nRec, masCodes(nCode), If(nCode Mod 2 = 0, enuSignalSign.Bullish, enuSignalSign.Bearish), _
                                                         CodeDigit(Math.Abs(fTrend)), CodeDigit(fVolumeRatio * 2)), _
                              New Single() {fTrend, If(fRange > 0, Math.Abs(afClose(nRec) - afOpen(nRec)) / fRange * 100.0F, 0), fVolumeRatio}, True)
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
        ' Callers always receive an array after a run, including when an exception was logged.
        Return If(atResults, New CPatternBase.TypePatternResult() {})
    End Function

    ''' <summary>
    ''' The index into masCodes of the pattern ending at nRec (-1 for none) and its bars. Three-bar
    ''' stars come first, then two-bar patterns, then one-bar shapes; each must end the trend it
    ''' reverses.
    ''' </summary>
    Private Function Classify(ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nRec As Integer, ByRef nBars As Integer) As Integer
        Dim nTrendBars As Integer = CInt(mafParamValue(0))
        Dim fSmall As Single = mafParamValue(1) / 100.0F
        Dim fBody As Single = Math.Abs(afClose(nRec) - afOpen(nRec)), fRange As Single = afHigh(nRec) - afLow(nRec)
        Dim fLowerShadow As Single = Math.Min(afOpen(nRec), afClose(nRec)) - afLow(nRec)
        Dim fUpperShadow As Single = afHigh(nRec) - Math.Max(afOpen(nRec), afClose(nRec))
        Dim fPrevBody As Single = Math.Abs(afClose(nRec - 1) - afOpen(nRec - 1))
        Dim fPrevMid As Single = (afOpen(nRec - 1) + afClose(nRec - 1)) / 2
        Dim fFirstMid As Single = (afOpen(nRec - 2) + afClose(nRec - 2)) / 2
        ' The first bar of a star is long when its body is at least half its range. For example,
        ' open 10, close 8, high 10.5 and low 7.5 give a body of 2 against a half-range of 1.5.
        Dim bLongFirst As Boolean = Math.Abs(afClose(nRec - 2) - afOpen(nRec - 2)) >= 0.5F * (afHigh(nRec - 2) - afLow(nRec - 2)) And afHigh(nRec - 2) > afLow(nRec - 2)
        Dim bSmallMiddle As Boolean = fPrevBody <= fSmall * (afHigh(nRec - 1) - afLow(nRec - 1))
        ' Each trend ends on the bar just before its pattern's first bar (nRec-3 for stars, nRec-2
        ' for pairs, nRec-1 for single bars). This matches the fTrend that FindPatterns reports.
        Dim nTrend3 As Integer = Math.Sign(afClose(nRec - 3) - afClose(nRec - 3 - nTrendBars))
        Dim nTrend2 As Integer = Math.Sign(afClose(nRec - 2) - afClose(nRec - 2 - nTrendBars))
        Dim nTrend1 As Integer = Math.Sign(afClose(nRec - 1) - afClose(nRec - 1 - nTrendBars))
        Dim bPrevDown As Boolean = afClose(nRec - 1) < afOpen(nRec - 1), bPrevUp As Boolean = afClose(nRec - 1) > afOpen(nRec - 1)
        Dim bUp As Boolean = afClose(nRec) > afOpen(nRec), bDown As Boolean = afClose(nRec) < afOpen(nRec)

        ' The first match returns, so a three-bar star takes precedence over a pair or a single
        ' bar ending at the same record. nBars is set before each group so that the value passed
        ' back ByRef fits the returned code.
        nBars = 3
        ' Morning star: the middle body lies wholly below the first close, and the last bar closes
        ' above the first body's midpoint. For example, with a first bar opening at 10 and closing
        ' at 8 (midpoint 9), a middle body between 7.6 and 7.8 and a last close of 9.2 make a
        ' match.
        If nTrend3 < 0 And bLongFirst And bSmallMiddle And afClose(nRec - 2) < afOpen(nRec - 2) And _
           Math.Max(afOpen(nRec - 1), afClose(nRec - 1)) < afClose(nRec - 2) And bUp And afClose(nRec) > fFirstMid Then Return 8
        If nTrend3 > 0 And bLongFirst And bSmallMiddle And afClose(nRec - 2) > afOpen(nRec - 2) And _
           Math.Min(afOpen(nRec - 1), afClose(nRec - 1)) > afClose(nRec - 2) And bDown And afClose(nRec) < fFirstMid Then Return 9

        nBars = 2
        ' Engulfing is tested before piercing. A piercing line opens below the previous low and
        ' closes between the previous body's midpoint and its open, so it never engulfs.
        If nTrend2 < 0 And bPrevDown And bUp Then
            If afOpen(nRec) <= afClose(nRec - 1) And afClose(nRec) >= afOpen(nRec - 1) And fBody > fPrevBody Then Return 4
            If afOpen(nRec) < afLow(nRec - 1) And afClose(nRec) > fPrevMid And afClose(nRec) < afOpen(nRec - 1) Then Return 6
        End If
        If nTrend2 > 0 And bPrevUp And bDown Then
            If afOpen(nRec) >= afClose(nRec - 1) And afClose(nRec) <= afOpen(nRec - 1) And fBody > fPrevBody Then Return 5
            If afOpen(nRec) > afHigh(nRec - 1) And afClose(nRec) < fPrevMid And afClose(nRec) > afOpen(nRec - 1) Then Return 7
        End If

        nBars = 1
        ' Single-bar shapes need a small body. With the default of 30 percent, a range of 2 allows
        ' a body of at most 0.6.
        If fRange <= 0 Or fBody > fSmall * fRange Then Return -1
        ' The body is floored at 1 percent of the range, so a doji still needs a real shadow. For
        ' example, with a range of 2, a body of 0.2, a lower shadow of 1.7 and an upper shadow of
        ' 0.1, 1.7 ≥ 0.4 and 0.1 ≤ 0.2, which makes a hammer. A flat trend (sign 0) yields no
        ' pattern.
        If fLowerShadow >= mafParamValue(2) * Math.Max(fBody, 0.01F * fRange) And fUpperShadow <= Math.Max(fBody, 0.1F * fRange) Then
            If nTrend1 < 0 Then Return 0
            If nTrend1 > 0 Then Return 1
        ElseIf fUpperShadow >= mafParamValue(2) * Math.Max(fBody, 0.01F * fRange) And fLowerShadow <= Math.Max(fBody, 0.1F * fRange) Then
            If nTrend1 < 0 Then Return 2
            If nTrend1 > 0 Then Return 3
        End If
        Return -1
    End Function
End Class
