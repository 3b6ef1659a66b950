Option Explicit On

''' <summary>
''' Consolidations: at least the least number of bars trading in a narrow range, then a close
''' beyond it; above is a bullish breakout, below a bearish one. The slope code is the range's
''' width (half percents, 0-9), the time code its length (fives of bars, 0-9). Measurements: range
''' percent, bars, how far the close broke out (percent of the range's edge).
''' </summary>
<Runtime.InteropServices.ProgId("VTPatternsThree80.CPatternConsolidations3")> _
Public Class CPatternConsolidations3
    Inherits CPatternBase

    Private Shared ReadOnly masCodes() As String = {"U", "D"}

    Public Sub New()
        msName = "Consolidations 3"
        msShortName = "Consol3"
        msUniqueID = "Consolidations3"
        mbCPRM3 = True
        mnNumMeasurements = 3
        'Parameter 0 = least bars in the range
        'Parameter 1 = widest range, in percent of its average close
        masParamName = New String() {"Min Bars", "Max Range %"}
        mafParamValue = New Single() {10.0F, 5.0F}
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 3 Or mafParamValue(1) <= 0 Then
            sErrorDescription = "Min Bars must be at least 3 and Max Range % above 0."
            Return False
        End If
        Return True
    End Function

    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Select Case sCode
            Case "U"
                Return "Upside Breakout"
            Case "D"
                Return "Downside Breakout"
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
        Dim nRec As Integer, nBar As Integer, nBars As Integer
        Dim fTop As Single, fBottom As Single, fSum As Single, fNewTop As Single, fNewBottom As Single, fRangePct As Single, fBreak As Single

        Try
            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing
            afHigh = oDP.ArrHigh : afLow = oDP.ArrLow : afClose = oDP.ArrClose

            For nRec = Math.Max(nStartRec, CInt(mafParamValue(0))) To nEndRec
                ' Widen the range back from the bar before this one while it stays narrow.
                fTop = Single.MinValue : fBottom = Single.MaxValue : fSum = 0 : nBars = 0
                For nBar = nRec - 1 To 0 Step -1
                    If nBars >= mnNumBarsToRun Then Exit For
                    fNewTop = Math.Max(fTop, afHigh(nBar))
                    fNewBottom = Math.Min(fBottom, afLow(nBar))
                    If (fNewTop - fNewBottom) / ((fSum + afClose(nBar)) / (nBars + 1)) * 100.0F > mafParamValue(1) Then Exit For
                    fTop = fNewTop : fBottom = fNewBottom
                    fSum += afClose(nBar)
                    nBars += 1
                Next
                If nBars < mafParamValue(0) Then Continue For
                If afClose(nRec) <= fTop And afClose(nRec) >= fBottom Then Continue For

                fRangePct = (fTop - fBottom) / (fSum / nBars) * 100.0F
                fBreak = If(afClose(nRec) > fTop, (afClose(nRec) - fTop) / fTop, (fBottom - afClose(nRec)) / fBottom) * 100.0F
                AppendPattern(atResults, oDP, PatternData(nRec - nBars, nRec, If(afClose(nRec) > fTop, "U", "D"), If(afClose(nRec) > fTop, enuSignalSign.Bullish, enuSignalSign.Bearish), _
                                                         CodeDigit(fRangePct * 2), CodeDigit(nBars / 5.0F)), _
                              New Single() {fRangePct, nBars, fBreak}, True)
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
        Return If(atResults, New CPatternBase.TypePatternResult() {})
    End Function
End Class
