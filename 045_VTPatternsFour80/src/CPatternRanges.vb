Option Explicit On

''' <summary>
''' Trading ranges: at least the least bars between a top and a bottom that swing highs and swing
''' lows each touched at least the least number of times, the range between the narrowest and the
''' widest, then a close beyond it; above is bullish, below bearish. The slope code is the width
''' (percent, 0-9), the time code the length (tens of bars, 0-9). Measurements: width percent,
''' bars, touches on both sides.
''' </summary>
<Runtime.InteropServices.ProgId("VTPatternsFour80.CPatternRanges")> _
Public Class CPatternRanges
    Inherits CPatternBase

    Private Const PIVOT_STRENGTH As Integer = 2
    Private Shared ReadOnly masCodes() As String = {"U", "D"}

    Public Sub New()
        msName = "Trading Ranges"
        msShortName = "Range"
        msUniqueID = "Ranges"
        mbCPRM3 = True
        mnNumMeasurements = 3
        'Parameter 0 = least bars in the range
        'Parameter 1 = least swings touching each side
        'Parameter 2 = narrowest range, in percent of its average close
        'Parameter 3 = widest range, in percent of its average close
        'Parameter 4 = how near a swing must come to a side, in percent of it
        masParamName = New String() {"Min Bars", "Min Touches", "Min Width %", "Max Width %", "Tolerance %"}
        mafParamValue = New Single() {20.0F, 2.0F, 4.0F, 15.0F, 1.0F}
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 5 Or mafParamValue(1) < 1 Or mafParamValue(2) <= 0 Or mafParamValue(3) <= mafParamValue(2) Or mafParamValue(4) <= 0 Then
            sErrorDescription = "Min Bars must be at least 5, Min Touches at least 1, Min Width % above 0 and below Max Width %, Tolerance % above 0."
            Return False
        End If
        Return True
    End Function

    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Select Case sCode
            Case "U"
                Return "Range Breakout"
            Case "D"
                Return "Range Breakdown"
        End Select
        Return Nothing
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
        Dim nRec As Integer, nBar As Integer, nBars As Integer, nTopTouches As Integer, nBottomTouches As Integer
        Dim fTop As Single, fBottom As Single, fSum As Single, fNewTop As Single, fNewBottom As Single, fWidth As Single

        Try
            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing
            afHigh = oDP.ArrHigh : afLow = oDP.ArrLow : afClose = oDP.ArrClose

            For nRec = Math.Max(nStartRec, CInt(mafParamValue(0))) To nEndRec
                ' Widen the range back from the bar before this one while it stays within the widest.
                fTop = Single.MinValue : fBottom = Single.MaxValue : fSum = 0 : nBars = 0
                For nBar = nRec - 1 To 0 Step -1
                    If nBars >= mnNumBarsToRun Then Exit For
                    fNewTop = Math.Max(fTop, afHigh(nBar))
                    fNewBottom = Math.Min(fBottom, afLow(nBar))
                    If (fNewTop - fNewBottom) / ((fSum + afClose(nBar)) / (nBars + 1)) * 100.0F > mafParamValue(3) Then Exit For
                    fTop = fNewTop : fBottom = fNewBottom
                    fSum += afClose(nBar)
                    nBars += 1
                Next
                If nBars < mafParamValue(0) OrElse (afClose(nRec) <= fTop And afClose(nRec) >= fBottom) Then Continue For
                fWidth = (fTop - fBottom) / (fSum / nBars) * 100.0F
                If fWidth < mafParamValue(2) Then Continue For

                nTopTouches = 0 : nBottomTouches = 0
                For nBar = nRec - nBars + PIVOT_STRENGTH To nRec - 1 - PIVOT_STRENGTH
                    If IsPivot(afHigh, nBar, PIVOT_STRENGTH, True) AndAlso fTop - afHigh(nBar) <= fTop * mafParamValue(4) / 100.0F Then nTopTouches += 1
                    If IsPivot(afLow, nBar, PIVOT_STRENGTH, False) AndAlso afLow(nBar) - fBottom <= fBottom * mafParamValue(4) / 100.0F Then nBottomTouches += 1
                Next
                If nTopTouches < mafParamValue(1) OrElse nBottomTouches < mafParamValue(1) Then Continue For

                AppendPattern(atResults, oDP, PatternData(nRec - nBars, nRec, If(afClose(nRec) > fTop, "U", "D"), If(afClose(nRec) > fTop, enuSignalSign.Bullish, enuSignalSign.Bearish), _
                                                         CodeDigit(fWidth), CodeDigit(nBars / 10.0F)), _
                              New Single() {fWidth, nBars, nTopTouches + nBottomTouches}, True)
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
        Return If(atResults, New CPatternBase.TypePatternResult() {})
    End Function
End Class
