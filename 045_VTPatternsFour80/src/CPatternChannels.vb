Option Explicit On

''' <summary>
''' Channels: at least the least bars held between two parallel lines around the closes' trend
''' line, no wider than the widest channel, then a close beyond them; above is bullish, below
''' bearish. The code says whether the channel rose, fell or kept level. Of the lengths that hold,
''' the longest counts. The slope code is the slope (tenths of a percent a bar, 0-9), the time
''' code the length (tens of bars, 0-9). Measurements: slope in percent a bar, width percent, bars.
''' </summary>
<Runtime.InteropServices.ProgId("VTPatternsFour80.CPatternChannels")> _
Public Class CPatternChannels
    Inherits CPatternBase

    Private Shared ReadOnly masCodes() As String = {"A", "D", "H"}
    Private Shared ReadOnly masDescriptions() As String = {"Ascending Channel", "Descending Channel", "Horizontal Channel"}

    Public Sub New()
        msName = "Channels"
        msShortName = "Channel"
        msUniqueID = "Channels"
        mbCPRM3 = True
        mnNumMeasurements = 3
        'Parameter 0 = least bars in the channel (up to three times as many are tried)
        'Parameter 1 = widest channel, in percent of its average close
        'Parameter 2 = slope, in percent a bar, under which the channel counts as level
        masParamName = New String() {"Min Bars", "Max Width %", "Level Slope %"}
        mafParamValue = New Single() {20.0F, 8.0F, 0.05F}
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 5 Or mafParamValue(1) <= 0 Or mafParamValue(2) < 0 Then
            sErrorDescription = "Min Bars must be at least 5, Max Width % above 0 and Level Slope % not negative."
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
        Dim nRec As Integer, nBars As Integer, nStart As Integer, nBar As Integer, nCode As Integer, nMinBars As Integer
        Dim fSlope As Single, fIntercept As Single, fUpper As Single, fLower As Single, fAverage As Single, fWidth As Single, fLine As Single, fSlopePct As Single

        Try
            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing
            afHigh = oDP.ArrHigh : afLow = oDP.ArrLow : afClose = oDP.ArrClose
            nMinBars = CInt(mafParamValue(0))

            For nRec = Math.Max(nStartRec, nMinBars) To nEndRec
                For nBars = 3 * nMinBars To nMinBars Step -5
                    nStart = nRec - nBars
                    If nStart < 0 Then Continue For
                    FitLine(afClose, nStart, nRec - 1, fSlope, fIntercept)
                    fUpper = Single.MinValue : fLower = Single.MaxValue : fAverage = 0
                    For nBar = nStart To nRec - 1
                        fLine = fIntercept + fSlope * (nBar - nStart)
                        fUpper = Math.Max(fUpper, afHigh(nBar) - fLine)
                        fLower = Math.Min(fLower, afLow(nBar) - fLine)
                        fAverage += afClose(nBar) / nBars
                    Next
                    fWidth = (fUpper - fLower) / fAverage * 100.0F
                    If fWidth > mafParamValue(1) Then Continue For

                    fLine = fIntercept + fSlope * (nRec - nStart)
                    If afClose(nRec) <= fLine + fUpper And afClose(nRec) >= fLine + fLower Then Exit For
                    fSlopePct = fSlope / fAverage * 100.0F
                    nCode = If(Math.Abs(fSlopePct) <= mafParamValue(2), 2, If(fSlopePct > 0, 0, 1))
                    AppendPattern(atResults, oDP, PatternData(nStart, nRec, masCodes(nCode), If(afClose(nRec) > fLine + fUpper, enuSignalSign.Bullish, enuSignalSign.Bearish), _
                                                             CodeDigit(Math.Abs(fSlopePct) * 10), CodeDigit(nBars / 10.0F)), _
                                  New Single() {fSlopePct, fWidth, nBars}, True)
                    Exit For
                Next
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
        Return If(atResults, New CPatternBase.TypePatternResult() {})
    End Function
End Class
