Option Explicit On

''' <summary>
''' Head and shoulders: three swing highs, the middle (head) above the other two (shoulders) which
''' are about level, and the first close below the neckline through the lows between them: a top,
''' bearish. Upside down it is an inverse head and shoulders, a bottom, bullish. The slope code is
''' the head's height over the neckline (percent, 0-9), the time code the pattern's length (tens
''' of bars, 0-9). Measurements: head height percent, shoulder difference percent, neckline slope
''' in percent a bar.
''' </summary>
<Runtime.InteropServices.ProgId("VTPatternsFour80.CPatternHeadShoulders")> _
Public Class CPatternHeadShoulders
    Inherits CPatternBase

    Private Shared ReadOnly masCodes() As String = {"T", "B"}

    Public Sub New()
        msName = "Head and Shoulders"
        msShortName = "H&S"
        msUniqueID = "HeadShoulders"
        mbCPRM3 = True
        mnNumMeasurements = 3
        'Parameter 0 = bars on each side that make a swing
        'Parameter 1 = most the shoulders may differ, in percent of the head
        'Parameter 2 = least the head must stand above each shoulder, in percent of it
        masParamName = New String() {"Pivot Strength", "Shoulder Tolerance %", "Min Head %"}
        mafParamValue = New Single() {3.0F, 3.0F, 2.0F}
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 1 Or mafParamValue(1) <= 0 Or mafParamValue(2) <= 0 Then
            sErrorDescription = "Pivot Strength must be at least 1, Shoulder Tolerance % and Min Head % above 0."
            Return False
        End If
        Return True
    End Function

    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Select Case sCode
            Case "T"
                Return "Head and Shoulders Top"
            Case "B"
                Return "Inverse Head and Shoulders"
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
        Dim aafHigh(1)() As Single, aafLow(1)() As Single, aafClose(1)() As Single
        Dim anPeak() As Integer, afHigh() As Single, afLow() As Single
        Dim nRec As Integer, nForm As Integer, nStrength As Integer, nLeftLow As Integer, nRightLow As Integer
        Dim fSlope As Single, fHead As Single, fShoulders As Single

        Try
            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing
            aafHigh(0) = oDP.ArrHigh : aafLow(0) = oDP.ArrLow : aafClose(0) = oDP.ArrClose
            Mirror(oDP, aafHigh(1), aafLow(1), aafClose(1))
            nStrength = CInt(mafParamValue(0))

            For nRec = Math.Max(nStartRec, 4 * nStrength + 3) To nEndRec
                ' The top on the series (form 0), the bottom on it upside down (form 1).
                For nForm = 0 To 1
                    afHigh = aafHigh(nForm) : afLow = aafLow(nForm)
                    anPeak = LastPeaks(afHigh, nRec, nStrength, 3)
                    If anPeak Is Nothing Then Continue For
                    fHead = Math.Abs(afHigh(anPeak(1)))
                    If afHigh(anPeak(1)) - Math.Max(afHigh(anPeak(0)), afHigh(anPeak(2))) < fHead * mafParamValue(2) / 100.0F Then Continue For
                    fShoulders = Math.Abs(afHigh(anPeak(0)) - afHigh(anPeak(2))) / fHead * 100.0F
                    If fShoulders > mafParamValue(1) Then Continue For

                    nLeftLow = LowestRec(afLow, anPeak(0), anPeak(1))
                    nRightLow = LowestRec(afLow, anPeak(1), anPeak(2))
                    fSlope = (afLow(nRightLow) - afLow(nLeftLow)) / (nRightLow - nLeftLow)
                    If Not FirstCloseBeyond(aafClose(nForm), anPeak(2), nRec, afLow(nLeftLow) + fSlope * (anPeak(2) - nLeftLow), fSlope, False) Then Continue For

                    fHead = (afHigh(anPeak(1)) - afLow(nLeftLow) - fSlope * (anPeak(1) - nLeftLow)) / fHead * 100.0F
                    AppendPattern(atResults, oDP, PatternData(anPeak(0), nRec, masCodes(nForm), If(nForm = 0, enuSignalSign.Bearish, enuSignalSign.Bullish), _
                                                             CodeDigit(fHead), CodeDigit((nRec - anPeak(0)) / 10.0F)), _
                                  New Single() {fHead, fShoulders, If(nForm = 0, 1, -1) * fSlope / Math.Abs(afLow(nLeftLow)) * 100.0F}, True)
                    Exit For
                Next
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
        Return If(atResults, New CPatternBase.TypePatternResult() {})
    End Function
End Class
