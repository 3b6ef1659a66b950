Option Explicit On

''' <summary>
''' Trendlines through the last two falling swing highs (downtrend line) or rising swing lows
''' (uptrend line). The first close beyond a downtrend line is a break up (bullish), beyond an
''' uptrend line a break down (bearish). A down bar that reaches an unbroken downtrend line and
''' closes below it is a rejection (bearish); an up bar that reaches an unbroken uptrend line and
''' closes above it a bounce (bullish). The slope code is the line's slope (tenths of a percent a
''' bar, 0-9), the time code its length (tens of bars, 0-9). Measurements: the line at its first
''' swing, the line at the pattern's last bar, its slope in percent a bar.
''' </summary>
<Runtime.InteropServices.ProgId("VTPatternsThree80.CPatternTrendlines3")> _
Public Class CPatternTrendlines3
    Inherits CPatternBase

    Private Shared ReadOnly masCodes() As String = {"U", "D", "S", "R"}
    Private Shared ReadOnly masDescriptions() As String = {"Downtrend Line Break", "Uptrend Line Break", "Uptrend Line Bounce", "Downtrend Line Rejection"}

    Public Sub New()
        msName = "Trendlines 3"
        msShortName = "Trend3"
        msUniqueID = "Trendlines3"
        mbCPRM3 = True
        mnNumMeasurements = 3
        'Parameter 0 = bars on each side that make a swing
        'Parameter 1 = least bars between the two swings
        'Parameter 2 = how near a bar must come to the line, in percent of it
        masParamName = New String() {"Pivot Strength", "Min Bars Between", "Tolerance %"}
        mafParamValue = New Single() {3.0F, 5.0F, 0.5F}
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 1 Or mafParamValue(1) < 1 Or mafParamValue(2) <= 0 Then
            sErrorDescription = "Pivot Strength and Min Bars Between must be at least 1 and Tolerance % above 0."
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
        Dim nRec As Integer, nSide As Integer, nCode As Integer, nFirst As Integer
        Dim fStartLine As Single, fSlope As Single, fLine As Single, fTolerance As Single
        Dim bHighs As Boolean

        Try
            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing
            afOpen = oDP.ArrOpen : afHigh = oDP.ArrHigh : afLow = oDP.ArrLow : afClose = oDP.ArrClose

            For nRec = Math.Max(nStartRec, 2 * CInt(mafParamValue(0)) + 2) To nEndRec
                nCode = -1
                ' The downtrend line (side 0) before the uptrend line (side 1).
                For nSide = 0 To 1
                    bHighs = (nSide = 0)
                    If Not UnbrokenLine(If(bHighs, afHigh, afLow), afClose, nRec, bHighs, nFirst, fStartLine, fSlope) Then Continue For
                    fLine = fStartLine + fSlope * (nRec - nFirst)
                    fTolerance = Math.Abs(fLine) * mafParamValue(2) / 100.0F
                    If bHighs Then
                        If afClose(nRec) > fLine Then
                            nCode = 0
                        ElseIf afHigh(nRec) >= fLine - fTolerance And afClose(nRec) < afOpen(nRec) Then
                            nCode = 3
                        End If
                    Else
                        If afClose(nRec) < fLine Then
                            nCode = 1
                        ElseIf afLow(nRec) <= fLine + fTolerance And afClose(nRec) > afOpen(nRec) Then
                            nCode = 2
                        End If
                    End If
                    If nCode >= 0 Then Exit For
                Next
                If nCode < 0 Then Continue For

                AppendPattern(atResults, oDP, PatternData(nFirst, nRec, masCodes(nCode), If(nCode = 0 Or nCode = 2, enuSignalSign.Bullish, enuSignalSign.Bearish), _
                                                         CodeDigit(Math.Abs(fSlope / fStartLine * 1000.0F)), CodeDigit((nRec - nFirst) / 10.0F)), _
                              New Single() {fStartLine, fLine, fSlope / fStartLine * 100.0F}, True)
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
        Return If(atResults, New CPatternBase.TypePatternResult() {})
    End Function

    ''' <summary>The line from its first swing to the pattern's last bar.</summary>
    Public Overrides Sub PlotSpecificPattern(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
                                             ByVal tResult As CPatternBase.TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim nDir As Integer = If(tResult.nDirection = enuSignalSign.Bullish, 1, 0)

        oPlot.PlotPriceLine(nStartRec, tResult.afMeasurements(0), nEndRec, tResult.afMeasurements(1), manLineColor(nDir), manLineStyle(nDir), manLineWidth(nDir))
    End Sub

    ''' <summary>
    ''' True when the last two swings confirmed before nRec make a falling (bHighs) or rising line
    ''' that no close broke after its second swing and before nRec; gives its first swing, its value
    ''' there and its slope a bar.
    ''' </summary>
    Private Function UnbrokenLine(ByVal afValue() As Single, ByVal afClose() As Single, ByVal nRec As Integer, ByVal bHighs As Boolean, _
                                  ByRef nFirst As Integer, ByRef fStartLine As Single, ByRef fSlope As Single) As Boolean
        Dim nStrength As Integer = CInt(mafParamValue(0))
        Dim nPivot As Integer, nSecond As Integer = -1, nBar As Integer

        nFirst = -1
        For nPivot = nRec - 1 - nStrength To nStrength Step -1
            If IsPivot(afValue, nPivot, nStrength, bHighs) Then
                If nSecond < 0 Then
                    nSecond = nPivot
                ElseIf nSecond - nPivot >= mafParamValue(1) Then
                    nFirst = nPivot
                    Exit For
                End If
            End If
        Next
        If nFirst < 0 OrElse If(bHighs, afValue(nFirst) <= afValue(nSecond), afValue(nFirst) >= afValue(nSecond)) Then Return False

        fStartLine = afValue(nFirst)
        fSlope = (afValue(nSecond) - afValue(nFirst)) / (nSecond - nFirst)
        For nBar = nSecond + 1 To nRec - 1
            If If(bHighs, afClose(nBar) > fStartLine + fSlope * (nBar - nFirst), afClose(nBar) < fStartLine + fSlope * (nBar - nFirst)) Then Return False
        Next
        Return True
    End Function
End Class
