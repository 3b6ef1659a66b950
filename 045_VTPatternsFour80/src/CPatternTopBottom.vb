Option Explicit On

''' <summary>
''' Double and triple tops: two (or three) swing highs about level, the bars between them falling
''' at least the least depth, and the first close below the lowest low between them: bearish.
''' Upside down they are double and triple bottoms, bullish. A triple counts before the double its
''' last two swings also make. The slope code is the depth (percent, 0-9), the time code the
''' length (tens of bars, 0-9). Measurements: depth percent, swings' difference percent, bars.
''' </summary>
<Runtime.InteropServices.ProgId("VTPatternsFour80.CPatternTopBottom")> _
Public Class CPatternTopBottom
    Inherits CPatternBase

    Private Shared ReadOnly masCodes() As String = {"DT", "DB", "TT", "TB"}
    Private Shared ReadOnly masDescriptions() As String = {"Double Top", "Double Bottom", "Triple Top", "Triple Bottom"}

    Public Sub New()
        msName = "Tops and Bottoms"
        msShortName = "Top/Bot"
        msUniqueID = "TopBottom"
        mbCPRM3 = True
        mnNumMeasurements = 3
        'Parameter 0 = bars on each side that make a swing
        'Parameter 1 = most the swings may differ, in percent of the highest
        'Parameter 2 = least bars between two swings
        'Parameter 3 = least fall between the swings, in percent of the highest
        masParamName = New String() {"Pivot Strength", "Tolerance %", "Min Bars Between", "Min Depth %"}
        mafParamValue = New Single() {3.0F, 2.0F, 5.0F, 3.0F}
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 1 Or mafParamValue(1) <= 0 Or mafParamValue(2) < 1 Or mafParamValue(3) <= 0 Then
            sErrorDescription = "Pivot Strength and Min Bars Between must be at least 1, Tolerance % and Min Depth % above 0."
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
        Dim aafHigh(1)() As Single, aafLow(1)() As Single, aafClose(1)() As Single
        Dim anPeak() As Integer, afHigh() As Single, afLow() As Single
        Dim nRec As Integer, nForm As Integer, nSwings As Integer, nStrength As Integer, nPeak As Integer, nTrough As Integer
        Dim fTop As Single, fBottom As Single, fDepth As Single, bFound As Boolean, bSpaced As Boolean

        Try
            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing
            aafHigh(0) = oDP.ArrHigh : aafLow(0) = oDP.ArrLow : aafClose(0) = oDP.ArrClose
            Mirror(oDP, aafHigh(1), aafLow(1), aafClose(1))
            nStrength = CInt(mafParamValue(0))

            For nRec = Math.Max(nStartRec, 3 * nStrength + 2) To nEndRec
                bFound = False
                ' Triple before double; the top on the series (form 0), the bottom upside down (form 1).
                For nSwings = 3 To 2 Step -1
                    For nForm = 0 To 1
                        afHigh = aafHigh(nForm) : afLow = aafLow(nForm)
                        anPeak = LastPeaks(afHigh, nRec, nStrength, nSwings)
                        If anPeak Is Nothing Then Continue For
                        fTop = Single.MinValue : fBottom = Single.MaxValue : bSpaced = True
                        For nPeak = 0 To nSwings - 1
                            fTop = Math.Max(fTop, afHigh(anPeak(nPeak)))
                            fBottom = Math.Min(fBottom, afHigh(anPeak(nPeak)))
                            If nPeak > 0 AndAlso anPeak(nPeak) - anPeak(nPeak - 1) < mafParamValue(2) Then bSpaced = False
                        Next
                        If Not bSpaced OrElse fTop - fBottom > Math.Abs(fTop) * mafParamValue(1) / 100.0F Then Continue For

                        nTrough = LowestRec(afLow, anPeak(0), anPeak(nSwings - 1))
                        fDepth = (fBottom - afLow(nTrough)) / Math.Abs(fTop) * 100.0F
                        If fDepth < mafParamValue(3) OrElse Not FirstCloseBeyond(aafClose(nForm), anPeak(nSwings - 1), nRec, afLow(nTrough), 0, False) Then Continue For

                        AppendPattern(atResults, oDP, PatternData(anPeak(0), nRec, masCodes(2 * (nSwings - 2) + nForm), If(nForm = 0, enuSignalSign.Bearish, enuSignalSign.Bullish), _
                                                                 CodeDigit(fDepth), CodeDigit((nRec - anPeak(0)) / 10.0F)), _
                                      New Single() {fDepth, (fTop - fBottom) / Math.Abs(fTop) * 100.0F, nRec - anPeak(0)}, True)
                        bFound = True
                        Exit For
                    Next
                    If bFound Then Exit For
                Next
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
        Return If(atResults, New CPatternBase.TypePatternResult() {})
    End Function
End Class
