Option Explicit On

''' <summary>
''' Fibonacci retracements of a swing between two pivots to 38.2%, 50%, 61.8% or 78.6%, where
''' price holds on the swing's side of the level. Retracing a rise is bullish, a fall bearish. The
''' slope code is the swing's size (tens of percent, 0-9), the time code its length (fives of bars,
''' 0-9). Measurements: swing percent, swing bars, bars from the swing's end to the touch.
''' </summary>
<Runtime.InteropServices.ProgId("VTPatternsThree80.CPatternFibonacci3")> _
Public Class CPatternFibonacci3
    Inherits CPatternBase

    Private Shared ReadOnly masCodes() As String = {"38", "50", "62", "79"}
    Private Shared ReadOnly mafLevels() As Single = {0.382F, 0.5F, 0.618F, 0.786F}
    Private Shared ReadOnly masDescriptions() As String = {"38.2% Retracement", "50% Retracement", "61.8% Retracement", "78.6% Retracement"}

    Public Sub New()
        msName = "Fibonacci 3"
        msShortName = "Fib3"
        msUniqueID = "Fibonacci3"
        mbCPRM3 = True
        mnNumMeasurements = 3
        'Parameter 0 = bars on each side that make a pivot
        'Parameter 1 = least swing, in percent of its start
        'Parameter 2 = how near the level price must come, in percent of the swing
        masParamName = New String() {"Pivot Strength", "Min Swing %", "Tolerance %"}
        mafParamValue = New Single() {5.0F, 10.0F, 3.0F}
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 1 Or mafParamValue(1) <= 0 Or mafParamValue(2) <= 0 Or mafParamValue(2) >= 10 Then
            sErrorDescription = "Pivot Strength must be at least 1, Min Swing % above 0 and Tolerance % between 0 and 10."
            Return False
        End If
        Return True
    End Function

    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Dim nIndex As Integer = Array.IndexOf(masCodes, sCode)
        Return If(nIndex < 0, Nothing, masDescriptions(nIndex))
    End Function

    Public Overrides Function GetAllPatternCodes() As String()
        Return CType(masCodes.Clone, String())
    End Function

    Public Overrides ReadOnly Property UsesTerm() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, _
                                           ByVal atPrevResults() As CPatternBase.TypePatternResult, _
                                           ByVal nStartRec As Integer, ByVal nEndRec As Integer) As CPatternBase.TypePatternResult()
        Dim sNativeErrorInfo As String = String.Empty
        Dim atResults() As CPatternBase.TypePatternResult = Nothing
        Dim afHigh() As Single, afLow() As Single, afClose() As Single
        Dim nRec As Integer, nPivot As Integer, nLast As Integer, nFirst As Integer, nLevel As Integer, nBar As Integer, nStrength As Integer
        Dim bLastPeak As Boolean, bPeak As Boolean, bTrough As Boolean, bFirstTouch As Boolean
        Dim fHigh As Single, fLow As Single, fSwing As Single, fStart As Single, fTolerance As Single, fLevel As Single, fSwingPct As Single

        Try
            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing
            afHigh = oDP.ArrHigh : afLow = oDP.ArrLow : afClose = oDP.ArrClose
            nStrength = CInt(mafParamValue(0))

            For nRec = Math.Max(nStartRec, 2 * nStrength + 2) To nEndRec
                ' The last pivot this bar confirms, and the opposite pivot before it.
                nLast = -1 : nFirst = -1
                For nPivot = nRec - nStrength To nStrength Step -1
                    bPeak = IsPivot(afHigh, nPivot, nStrength, True)
                    bTrough = IsPivot(afLow, nPivot, nStrength, False)
                    If nLast < 0 And (bPeak Or bTrough) Then
                        nLast = nPivot
                        bLastPeak = bPeak
                    ElseIf nLast >= 0 And If(bLastPeak, bTrough, bPeak) Then
                        nFirst = nPivot
                        Exit For
                    End If
                Next
                If nFirst < 0 Then Continue For

                fHigh = If(bLastPeak, afHigh(nLast), afHigh(nFirst))
                fLow = If(bLastPeak, afLow(nFirst), afLow(nLast))
                fSwing = fHigh - fLow
                fStart = If(bLastPeak, fLow, fHigh)
                If fSwing <= 0 OrElse fSwing / fStart * 100.0F < mafParamValue(1) Then Continue For
                fSwingPct = fSwing / fStart * 100.0F
                fTolerance = fSwing * mafParamValue(2) / 100.0F

                ' The deepest level this bar reaches, touched for the first time since the swing
                ' ended, while the swing's end still stands.
                For nLevel = mafLevels.Length - 1 To 0 Step -1
                    fLevel = If(bLastPeak, fHigh - mafLevels(nLevel) * fSwing, fLow + mafLevels(nLevel) * fSwing)
                    If Math.Abs(If(bLastPeak, afLow(nRec), afHigh(nRec)) - fLevel) > fTolerance Then Continue For
                    If If(bLastPeak, afClose(nRec) <= fLevel, afClose(nRec) >= fLevel) Then Continue For

                    bFirstTouch = True
                    For nBar = nLast + 1 To nRec - 1
                        bFirstTouch = If(bLastPeak, afLow(nBar) > fLevel + fTolerance And afHigh(nBar) <= fHigh, _
                                                    afHigh(nBar) < fLevel - fTolerance And afLow(nBar) >= fLow)
                        If Not bFirstTouch Then Exit For
                    Next
                    If bFirstTouch Then
                        AppendPattern(atResults, oDP, PatternData(nFirst, nRec, masCodes(nLevel), If(bLastPeak, enuSignalSign.Bullish, enuSignalSign.Bearish), _
                                                                 CodeDigit(fSwingPct / 10), CodeDigit((nLast - nFirst) / 5.0F)), _
                                      New Single() {fSwingPct, nLast - nFirst, nRec - nLast}, True)
                    End If
                    Exit For
                Next
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
        Return If(atResults, New CPatternBase.TypePatternResult() {})
    End Function
End Class
