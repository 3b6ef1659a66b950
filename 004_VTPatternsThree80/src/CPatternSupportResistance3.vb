Option Explicit On

''' <summary>
''' Support and resistance: a level at the extreme of the lookback bars that swing highs
''' (resistance) or swing lows (support) touched at least the least number of times. A close
''' through resistance is a breakout (bullish), through support a breakdown (bearish); a bar that
''' reaches resistance and closes down below it is a rejection (bearish), one that reaches support
''' and closes up above it a bounce (bullish). The slope code is the touches (0-9), the time code
''' the bars since the first touch (tens, 0-9). Measurements: touches, level, close's distance from
''' the level in percent.
''' </summary>
<Runtime.InteropServices.ProgId("VTPatternsThree80.CPatternSupportResistance3")> _
Public Class CPatternSupportResistance3
    Inherits CPatternBase

    Private Const PIVOT_STRENGTH As Integer = 2
    Private Shared ReadOnly masCodes() As String = {"B", "D", "S", "R"}
    Private Shared ReadOnly masDescriptions() As String = {"Resistance Breakout", "Support Breakdown", "Support Bounce", "Resistance Rejection"}

    Public Sub New()
        msName = "Support and Resistance 3"
        msShortName = "S/R3"
        msUniqueID = "SupportResistance3"
        mbCPRM3 = True
        mnNumMeasurements = 3
        'Parameter 0 = bars looked back for the level
        'Parameter 1 = least swings that touch the level
        'Parameter 2 = how near a swing must come to the level, in percent of it
        masParamName = New String() {"Lookback Bars", "Min Touches", "Tolerance %"}
        mafParamValue = New Single() {40.0F, 3.0F, 1.0F}
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 10 Or mafParamValue(1) < 2 Or mafParamValue(2) <= 0 Then
            sErrorDescription = "Lookback Bars must be at least 10, Min Touches at least 2 and Tolerance % above 0."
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
        Dim afOpen() As Single, afHigh() As Single, afLow() As Single, afClose() As Single
        Dim nRec As Integer, nCode As Integer, nSide As Integer, nTouches As Integer, nFirstTouch As Integer
        Dim fLevel As Single, fTolerance As Single

        Try
            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing
            afOpen = oDP.ArrOpen : afHigh = oDP.ArrHigh : afLow = oDP.ArrLow : afClose = oDP.ArrClose

            For nRec = Math.Max(nStartRec, CInt(mafParamValue(0)) + 1) To nEndRec
                nCode = -1
                ' Resistance (side 0) before support (side 1).
                For nSide = 0 To 1
                    fLevel = Level(If(nSide = 0, afHigh, afLow), nRec, nSide = 0, nTouches, nFirstTouch)
                    If nTouches < mafParamValue(1) Then Continue For
                    fTolerance = Math.Abs(fLevel) * mafParamValue(2) / 100.0F
                    If nSide = 0 Then
                        If afClose(nRec) > fLevel And afClose(nRec - 1) <= fLevel Then
                            nCode = 0
                        ElseIf afHigh(nRec) >= fLevel - fTolerance And afClose(nRec) < fLevel - fTolerance And afClose(nRec) < afOpen(nRec) Then
                            nCode = 3
                        End If
                    Else
                        If afClose(nRec) < fLevel And afClose(nRec - 1) >= fLevel Then
                            nCode = 1
                        ElseIf afLow(nRec) <= fLevel + fTolerance And afClose(nRec) > fLevel + fTolerance And afClose(nRec) > afOpen(nRec) Then
                            nCode = 2
                        End If
                    End If
                    If nCode >= 0 Then Exit For
                Next
                If nCode < 0 Then Continue For

                AppendPattern(atResults, oDP, PatternData(nFirstTouch, nRec, masCodes(nCode), If(nCode = 0 Or nCode = 2, enuSignalSign.Bullish, enuSignalSign.Bearish), _
                                                         CodeDigit(nTouches), CodeDigit((nRec - nFirstTouch) / 10.0F)), _
                              New Single() {nTouches, fLevel, (afClose(nRec) - fLevel) / fLevel * 100.0F}, True)
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
        Return If(atResults, New CPatternBase.TypePatternResult() {})
    End Function

    ''' <summary>
    ''' The highest high (bResistance) or lowest low of the lookback bars before nRec, with the
    ''' swings confirmed before nRec that touch it and the first of them.
    ''' </summary>
    Private Function Level(ByVal afValue() As Single, ByVal nRec As Integer, ByVal bResistance As Boolean, ByRef nTouches As Integer, ByRef nFirstTouch As Integer) As Single
        Dim nBar As Integer, fLevel As Single = If(bResistance, Single.MinValue, Single.MaxValue), fTolerance As Single

        For nBar = nRec - CInt(mafParamValue(0)) To nRec - 1
            fLevel = If(bResistance, Math.Max(fLevel, afValue(nBar)), Math.Min(fLevel, afValue(nBar)))
        Next
        fTolerance = Math.Abs(fLevel) * mafParamValue(2) / 100.0F
        nTouches = 0
        For nBar = nRec - CInt(mafParamValue(0)) To nRec - 1 - PIVOT_STRENGTH
            If IsPivot(afValue, nBar, PIVOT_STRENGTH, bResistance) AndAlso Math.Abs(afValue(nBar) - fLevel) <= fTolerance Then
                If nTouches = 0 Then nFirstTouch = nBar
                nTouches += 1
            End If
        Next
        Return fLevel
    End Function
End Class
