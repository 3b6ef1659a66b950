' Finds price gaps between neighbouring bars and labels each one as a breakaway, measured,
' exhaustion or common gap. The trend is taken from the sign of a MACD histogram, and a count of
' bars since that sign last flipped goes with it. FindPatterns and FindAllPatterns run the same
' scan: MovingAverageGap builds rolling averages of positive gaps, each bar's gap is marked large
' or not, and AddPattern or AddExhaustion then classifies the gap and appends it. Both add
' routines grow the arrays before deciding, so callers raise their count only when an add returns
' True, and a final ReDim trims the spare slot. PlotAllPatterns reruns FindAllPatterns and draws a
' rectangle around each pattern.
Option Explicit On

Imports VTBase80
Imports VTPatternsThree80.modPatternUtils

<Runtime.InteropServices.ProgId("VTPatternsThree80.CPatternGap3")> _
Public Class CPatternGap3
    Inherits CPatternBase
#Region "Variable Declarations"
    ''' <summary>
    ''' Parameter 0 is compared to these members after CInt, so their order fixes its meaning: 0
    ''' all, 1 breakaway, 2 measured, 3 exhaustion, 4 common.
    ''' </summary>
    Private Enum enuGapType
        All
        BreakawayOnly
        MeasuredOnly
        ExhaustionOnly
        CommonOnly
    End Enum

    ''' <summary>
    ''' One flag per entry of masParamName, in the same order; NumUserParms and ParameterEditable
    ''' read it, so its length must match the parameter list.
    ''' </summary>
    Public mabParmIsEditable() As Boolean
    Private mnNumUserEditable As Integer

    ''' <summary>
    ''' Descriptions that PatternDescriptionFromCode returns for the codes B, M, E and C.
    ''' </summary>
    Private Const BREAKAWAY As String = "Breakaway Gap"
    Private Const MEASURED As String = "Measured Gap"
    Private Const EXHAUSTION As String = "Exhaustion Gap"
    Private Const COMMON As String = "Common Gap"
#End Region

#Region "Construction"
    ''' <summary>
    ''' Names the finder and sets its nine parameters to the values the parameter notes in
    ''' FindPatterns give; all of them can be edited.
    ''' </summary>
    Public Sub New()
        msName = "Gaps 3"
        msShortName = "Gap3"
        msUniqueID = "Gap3"
        mbCPRM3 = True
        ' The three measurements are the afMeasurements slots 0 to 2 filled by AddPattern and
        ' AddExhaustion: gap type number, gap size in percent and MACD histogram at the pattern
        ' start.
        mnNumMeasurements = 3
        masParamName = New String() {"Gap Type", "Min Bars Breakaway", "Min Bars Measured", "Max Bars Measured", "Bars Back", _
                                     "Large Gap Factor", "Average Gap Bars", "Large Gap Threshold", "Large Gap Ceiling"}
        ' With these defaults a gap counts as large when it is over 2 times the 10-bar average gap
        ' or over 1.5%, but not over 3%; a breakaway needs 5 bars of prior trend, and a measured
        ' gap needs at least 3 and fewer than 10.
        mafParamValue = New Single() {0.0F, 5.0F, 3.0F, 10.0F, 1.0F, 2.0F, 10.0F, 1.5F, 3.0F}
        mabParmIsEditable = New Boolean() {True, True, True, True, True, True, True, True, True}
    End Sub
#End Region

#Region "CPatternBase Overrides"
    ''' <summary>
    ''' Returns True only when every value passes the range check below; otherwise it sets the error
    ''' text and returns False.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sNativeErrorInfo As String = String.Empty

        Try
            ' Parameter 0 may be 0 (all gap types); the other eight must be strictly positive.
            If Me.mafParamValue(0) >= 0.0F And Me.mafParamValue(1) > 0.0F And Me.mafParamValue(2) > 0.0F And _
               Me.mafParamValue(3) > 0.0F And Me.mafParamValue(4) > 0.0F And Me.mafParamValue(5) > 0.0F And _
               Me.mafParamValue(6) > 0.0F And Me.mafParamValue(7) > 0.0F And Me.mafParamValue(8) > 0.0F Then
                ValidParameters = True
            Else
                sErrorDescription = "Not all parameters are set!"
                ValidParameters = False
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            ' When FilterNativeException accepts the exception it is logged, and the function ends
            ' with its default return value, here False; the other members handle errors the same
            ' way.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Turns a one-letter pattern code back into its display text; any other code leaves
    ''' sDescription unset, so the result is Nothing.
    ''' </summary>
    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Dim sNativeErrorInfo As String = String.Empty
        Dim sDescription As String

        Try
            Select Case sCode
                Case "B"
                    sDescription = BREAKAWAY
                Case "M"
                    sDescription = MEASURED
                Case "E"
                    sDescription = EXHAUSTION
                Case "C"
                    sDescription = COMMON
            End Select

            PatternDescriptionFromCode = sDescription
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
    End Function

    Public Overrides Function GetAllPatternCodes() As String()
        Dim sNativeErrorInfo As String = String.Empty

        Try
            ' The position of each code here matches the value AddPattern and AddExhaustion store
            ' in measurement 0: B is 0, M is 1, E is 2 and C is 3.
            GetAllPatternCodes = New String() {"B", "M", "E", "C"}
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
    End Function

    Public Overrides Function GetPatternCodeFromKey(ByVal sKey As String) As String
        Dim sNativeErrorInfo As String = String.Empty

        Dim sCode As String, lStartRec As String, lEndRec As String, sSignType As String

        Try
            ' Only the code that ParseThePatternKey hands back is returned; the sign type and
            ' record values it fills are ignored.
            Call ParseThePatternKey(sKey, sSignType, sCode, lStartRec, lEndRec)
            GetPatternCodeFromKey = sCode
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Counts the True flags in mabParmIsEditable; with the constructor's array that is 9.
    ''' </summary>
    Public ReadOnly Property NumUserParms() As Integer
        Get
            Dim sNativeErrorInfo As String = String.Empty

            Dim lP As Integer
            Dim lCount As Integer

            Try
                For lP = 0 To UBound(Me.mabParmIsEditable)
                    If mabParmIsEditable(lP) Then
                        lCount = lCount + 1
                    End If
                Next

                NumUserParms = lCount
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Scans records nStartRec to nEndRec and returns one result per accepted gap, in the same
    ''' order as the pattern data built beside it.
    ''' </summary>
    Public Overrides Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, _
                                           ByVal atPrevResults() As CPatternBase.TypePatternResult, _
                                           ByVal nStartRec As Integer, ByVal nEndRec As Integer) As CPatternBase.TypePatternResult()
        Dim sNativeErrorInfo As String = String.Empty

        Dim nIndex As Integer, adSig() As Single
        Dim adAvgGapDown() As Single, adAvgGapUp() As Single
        Dim atPatternData() As CPatternBase.TypePatternData, atptrResult() As CPatternBase.TypePatternResult
        Dim nNumPatterns As Integer, lExhaustion As Integer

        Try
            Dim oOTDP As COTDPBase = CType(oDP, COTDPBase)

            ' No data source or no records gives Nothing rather than an empty array.
            If oDP Is Nothing Then Return Nothing
            If oDP.NumRec = 0 Then Return Nothing
            ' Histogram values for records 0 to nEndRec + 1, with arguments 8, 24 and 5, fill
            ' adSig; if the indicator call fails, no patterns are returned.
            If oIndicatorLib.indMACDHistogram(0, nEndRec + 1, oDP.ArrClose, 8, 24, 5, adSig) = False Then Return Nothing

            ' Per-record work arrays are indexed by record number up to nEndRec. Records before
            ' the loop start keep their defaults, so their direction is 0, their bar count is 0
            ' and they have no gap.
            Dim anDir(nEndRec) As enuDirection, anNumBars(nEndRec) As Integer, adGapUp(nEndRec) As Single, adGapDown(nEndRec) As Single
            Dim abGapUp(nEndRec) As Boolean, abGapDown(nEndRec) As Boolean
            Dim adLow() As Single, adHigh() As Single

            adHigh = oDP.ArrHigh
            adLow = oDP.ArrLow

            'Determine moving average of gap between consecutive highs and lows
            Call MovingAverageGap(nStartRec, nEndRec, adHigh, adLow, adAvgGapUp, adAvgGapDown)

            'Get the direction and the gaps
            For nIndex = Math.Max(nStartRec, CInt(mafParamValue(6)) + CInt(mafParamValue(4))) To nEndRec

                ' The loop starts at Average Gap Bars + Bars Back, which is 11 with the defaults,
                ' so every backward index used below stays at 0 or higher. Direction is 1 while
                ' the histogram is above zero and 0 otherwise.
                anDir(nIndex) = IIf(adSig(nIndex) > 0, 1, 0)

                ' anNumBars counts bars since the direction last changed. For directions 0, 1, 1,
                ' 1 the counts for the last three bars are 0, 1 and 2.
                If nIndex > 0 Then
                    anNumBars(nIndex) = anNumBars(nIndex - 1) + 1
                    If anDir(nIndex - 1) <> anDir(nIndex) Then anNumBars(nIndex) = 0
                End If

                'Parameters
                'Parameter 0 = pattern type (0 = all, 1 = breakaway only, 2 = measured only, 3 = exhaustion only, 4 = common only)
                'Parameter 1 = minimum number of bars before a breakaway gap
                'Parameter 2 = minimum number of bars before a measured gap
                'Parameter 3 = maximum number of bars before a measured gap, minimum number of bars before an exhaustion gap
                'Parameter 4 = number of bars back at which the gap is measured
                'Parameter 5 = Factor used to determine whether gap is large
                'Parameter 6 = number of bars used to determine "large gap"
                'Parameter 7 = Absolute threshold for large gap (1.5 = 1.5%)
                'Parameter 8 = Absolute ceiling for large gap (3 = 3.0%)

                If (oOTDP.ArrTBO(nIndex) - oOTDP.ArrTBO(nIndex - 1)) <= 1 Then

                    ' The gap is measured Bars Back bars before nIndex. With k = nIndex - Bars
                    ' Back, the up gap is bar k's low minus bar k-1's high, as a percent of that
                    ' high, capped at 100. A high of 100 followed by a low of 102 gives 2%. A
                    ' negative value means there was no up gap.
                    adGapUp(nIndex) = Math.Min(((adLow(nIndex - CInt(mafParamValue(4))) - adHigh(nIndex - CInt(mafParamValue(4)) - 1)) / adHigh(nIndex - CInt(mafParamValue(4)) - 1)) * 100.0F, 100.0F)
                    ' The down gap mirrors the up gap: bar k-1's low minus bar k's high, as a
                    ' percent of that low. A low of 50 followed by a high of 49 gives 2%.
                    adGapDown(nIndex) = Math.Min(((adLow(nIndex - CInt(mafParamValue(4)) - 1) - adHigh(nIndex - CInt(mafParamValue(4)))) / adLow(nIndex - CInt(mafParamValue(4)) - 1)) * 100.0F, 100.0F)

                    ' A gap is large when it beats Large Gap Factor times the average gap up to
                    ' bar k-1, or beats the absolute threshold, and does not exceed the ceiling.
                    ' With the defaults and an average of 0.5%, a 1.2% gap passes because it is
                    ' over 1.0%, while a 3.5% gap is rejected by the 3% ceiling.
                    abGapUp(nIndex) = (adGapUp(nIndex) > mafParamValue(5) * adAvgGapUp(nIndex - CInt(mafParamValue(4)) - 1) Or _
                                       adGapUp(nIndex) > mafParamValue(7)) And Not (adGapUp(nIndex) > mafParamValue(8))

                    abGapDown(nIndex) = (adGapDown(nIndex) > mafParamValue(5) * adAvgGapDown(nIndex - CInt(mafParamValue(4)) - 1) Or _
                                         adGapDown(nIndex) > mafParamValue(7)) And Not (adGapDown(nIndex) > mafParamValue(8))

                    ' At most one pattern is tried per bar. An up gap on this bar comes first.
                    ' Next, an up gap on one of the three previous bars is tested as an
                    ' exhaustion. Then the same two checks are made for down gaps.
                    If abGapUp(nIndex) Then
                        ' The count rises only when the add succeeds; otherwise the slot
                        ' AddPattern already allocated is reused by the next attempt.
                        If AddPattern(atPatternData, atptrResult, nNumPatterns, oDP, nIndex, 1, adGapUp(nIndex), adSig, anDir, anNumBars) Then nNumPatterns += 1
                    ElseIf nIndex > 2 AndAlso (abGapUp(nIndex - 1) Or abGapUp(nIndex - 2) Or abGapUp(nIndex - 3)) Then
                        ' The three assignments run from nearest to farthest, so when several of
                        ' the last three bars gapped, the earliest one (up to three bars back)
                        ' becomes the exhaustion gap bar.
                        If abGapUp(nIndex - 1) Then lExhaustion = nIndex - 1
                        If abGapUp(nIndex - 2) Then lExhaustion = nIndex - 2
                        If abGapUp(nIndex - 3) Then lExhaustion = nIndex - 3
                        If AddExhaustion(atPatternData, atptrResult, nNumPatterns, oDP, lExhaustion, nIndex, 1, adGapUp(lExhaustion), adSig, anDir, anNumBars) Then nNumPatterns += 1
                    ElseIf abGapDown(nIndex) Then
                        If AddPattern(atPatternData, atptrResult, nNumPatterns, oDP, nIndex, -1, adGapDown(nIndex), adSig, anDir, anNumBars) Then nNumPatterns += 1
                    ElseIf nIndex > 2 AndAlso (abGapDown(nIndex - 1) Or abGapDown(nIndex - 2) Or abGapDown(nIndex - 3)) Then
                        ' As on the up side, the farthest gapping bar among the last three wins.
                        If abGapDown(nIndex - 1) Then lExhaustion = nIndex - 1
                        If abGapDown(nIndex - 2) Then lExhaustion = nIndex - 2
                        If abGapDown(nIndex - 3) Then lExhaustion = nIndex - 3
                        If AddExhaustion(atPatternData, atptrResult, nNumPatterns, oDP, lExhaustion, nIndex, -1, adGapDown(lExhaustion), adSig, anDir, anNumBars) Then nNumPatterns += 1
                    End If

                End If
            Next

            'Trim data
            ReDim Preserve atPatternData(nNumPatterns - 1)
            ' When no pattern was found this becomes ReDim (-1), which yields an empty array
            ' rather than Nothing.
            ReDim Preserve atptrResult(nNumPatterns - 1)

            FindPatterns = atptrResult
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same scan as FindPatterns over the whole series and returns only pattern data;
    ''' Nothing is passed for the results, so the result entries that the add routines build are
    ''' dropped.
    ''' </summary>
    Public Overrides Function FindAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As CPatternBase.TypePatternData()
        Dim sNativeErrorInfo As String = String.Empty

        Dim nIndex As Integer, adSig() As Single
        Dim adAvgGapDown() As Single, adAvgGapUp() As Single
        Dim atPatternData() As CPatternBase.TypePatternData
        Dim nNumPatterns As Integer, lExhaustion As Integer

        Try
            Dim oOTDP As COTDPBase = CType(oDP, COTDPBase)

            If oDP Is Nothing Then Return Nothing
            If oDP.NumRec = 0 Then Return Nothing
            ' The histogram covers all NumRec records, and the work arrays below span the full
            ' series.
            If oIndicatorLib.indMACDHistogram(0, oDP.NumRec, oDP.ArrClose, 8, 24, 5, adSig) = False Then Return Nothing

            Dim anDir(oDP.NumRec - 1) As enuDirection, anNumBars(oDP.NumRec - 1) As Integer, adGapUp(oDP.NumRec - 1) As Single, adGapDown(oDP.NumRec - 1) As Single
            Dim abGapUp(oDP.NumRec - 1) As Boolean, abGapDown(oDP.NumRec - 1) As Boolean
            Dim adLow() As Single, adHigh() As Single

            adHigh = oDP.ArrHigh
            adLow = oDP.ArrLow

            'Determine moving average of gap between consecutive highs and lows
            Call MovingAverageGap(0, oDP.NumRec - 1, adHigh, adLow, adAvgGapUp, adAvgGapDown)

            'Get the direction and the gaps
            For nIndex = CInt(mafParamValue(6)) + CInt(mafParamValue(4)) To oDP.NumRec - 1

                ' Direction, bar count, gap size and large-gap tests match FindPatterns exactly,
                ' so both methods label the same bars the same way.
                anDir(nIndex) = IIf(adSig(nIndex) > 0, 1, 0)

                If nIndex > 0 Then
                    anNumBars(nIndex) = anNumBars(nIndex - 1) + 1
                    If anDir(nIndex - 1) <> anDir(nIndex) Then anNumBars(nIndex) = 0
                End If

                'Parameters
                'Parameter 0 = pattern type (0 = all, 1 = breakaway only, 2 = measured only, 3 = exhaustion only, 4 = common only)
                'Parameter 1 = minimum number of bars before a breakaway gap
                'Parameter 2 = minimum number of bars before a measured gap
                'Parameter 3 = maximum number of bars before a measured gap, minimum number of bars before an exhaustion gap
                'Parameter 4 = number of bars back at which the gap is measured
                'Parameter 5 = Factor used to determine whether gap is large
                'Parameter 6 = number of bars used to determine "large gap"
                'Parameter 7 = Absolute threshold for large gap (1.5 = 1.5%)
                'Parameter 8 = Absolute ceiling for large gap (3 = 3.0%)

                If (oOTDP.ArrTBO(nIndex) - oOTDP.ArrTBO(nIndex - 1)) <= 1 Then

                    adGapUp(nIndex) = Math.Min(((adLow(nIndex - CInt(mafParamValue(4))) - adHigh(nIndex - CInt(mafParamValue(4)) - 1)) / adHigh(nIndex - CInt(mafParamValue(4)) - 1)) * 100.0F, 100.0F)
                    adGapDown(nIndex) = Math.Min(((adLow(nIndex - CInt(mafParamValue(4)) - 1) - adHigh(nIndex - CInt(mafParamValue(4)))) / adLow(nIndex - CInt(mafParamValue(4)) - 1)) * 100.0F, 100.0F)

                    abGapUp(nIndex) = (adGapUp(nIndex) > mafParamValue(5) * adAvgGapUp(nIndex - CInt(mafParamValue(4)) - 1) Or _
                                       adGapUp(nIndex) > mafParamValue(7)) And Not (adGapUp(nIndex) > mafParamValue(8))

                    abGapDown(nIndex) = (adGapDown(nIndex) > mafParamValue(5) * adAvgGapDown(nIndex - CInt(mafParamValue(4)) - 1) Or _
                                         adGapDown(nIndex) > mafParamValue(7)) And Not (adGapDown(nIndex) > mafParamValue(8))

                    If abGapUp(nIndex) Then
                        ' Passing Nothing means AddPattern grows a throwaway results array; only
                        ' atPatternData and the count carry forward.
                        If AddPattern(atPatternData, Nothing, nNumPatterns, oDP, nIndex, 1, adGapUp(nIndex), adSig, anDir, anNumBars) Then nNumPatterns += 1
                    ElseIf nIndex > 2 AndAlso (abGapUp(nIndex - 1) Or abGapUp(nIndex - 2) Or abGapUp(nIndex - 3)) Then
                        If abGapUp(nIndex - 1) Then lExhaustion = nIndex - 1
                        If abGapUp(nIndex - 2) Then lExhaustion = nIndex - 2
                        If abGapUp(nIndex - 3) Then lExhaustion = nIndex - 3
                        If AddExhaustion(atPatternData, Nothing, nNumPatterns, oDP, lExhaustion, nIndex, 1, adGapUp(lExhaustion), adSig, anDir, anNumBars) Then nNumPatterns += 1
                    ElseIf abGapDown(nIndex) Then
                        If AddPattern(atPatternData, Nothing, nNumPatterns, oDP, nIndex, -1, adGapDown(nIndex), adSig, anDir, anNumBars) Then nNumPatterns += 1
                    ElseIf nIndex > 2 AndAlso (abGapDown(nIndex - 1) Or abGapDown(nIndex - 2) Or abGapDown(nIndex - 3)) Then
                        If abGapDown(nIndex - 1) Then lExhaustion = nIndex - 1
                        If abGapDown(nIndex - 2) Then lExhaustion = nIndex - 2
                        If abGapDown(nIndex - 3) Then lExhaustion = nIndex - 3
                        If AddExhaustion(atPatternData, Nothing, nNumPatterns, oDP, lExhaustion, nIndex, -1, adGapDown(lExhaustion), adSig, anDir, anNumBars) Then nNumPatterns += 1
                    End If

                End If
            Next

            'Trim data
            ReDim Preserve atPatternData(nNumPatterns - 1)

            ' The trimmed array is empty when nothing matched, so PlotAllPatterns can test both
            ' Nothing and zero length.
            FindAllPatterns = atPatternData
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Draws every gap pattern in the series. Each pattern becomes a rectangle from its start
    ''' record to its end record, between the trough and peak values GetExtremes reports for that
    ''' span.
    ''' </summary>
    Public Overrides Sub PlotAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim sNativeErrorInfo As String = String.Empty

        Dim atPatternData() As CPatternBase.TypePatternData
        Dim nIndex As Integer, nDir As Integer

        Dim sPeakIndex As Integer, sPeakValue As Single
        Dim sTroughIndex As Integer, sTroughValue As Single

        Try
            If oDP Is Nothing Then Exit Sub
            If oDP.NumRec = 0 Then Exit Sub

            'Get pattern data
            atPatternData = FindAllPatterns(oDP, oIndicatorLib)
            If atPatternData Is Nothing Then Exit Sub
            If atPatternData.Length = 0 Then Exit Sub

            For nIndex = 0 To atPatternData.Length - 1

                ' Bullish patterns use style slot 1 and all others use slot 0 for colour, line
                ' style and width.
                nDir = IIf(atPatternData(nIndex).nDirection = CPatternBase.enuSignalSign.Bullish, 1, 0)
                Call GetExtremes(oDP, atPatternData(nIndex).nStartRec, atPatternData(nIndex).nEndRec, sTroughValue, sPeakValue, sTroughIndex, sPeakIndex)
                Call oPlot.PlotPriceEngulfRect(atPatternData(nIndex).nStartRec, atPatternData(nIndex).nEndRec, sPeakValue, sTroughValue, manLineColor(nDir), manLineStyle(nDir), manLineWidth(nDir))

            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The rectangle spans the nStartRec and nEndRec passed in, not the records held in tResult;
    ''' only the direction comes from tResult.
    ''' </summary>
    Public Overrides Sub PlotSpecificPattern(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
                                             ByVal tResult As CPatternBase.TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim sNativeErrorInfo As String = String.Empty

        Dim nDir As Integer, lPeakIndex As Integer
        Dim sPeakValue As Single, sTroughIndex As Integer
        Dim sTroughValue As Single

        Try
            If oDP Is Nothing Then Exit Sub
            If oDP.NumRec = 0 Then Exit Sub

            nDir = IIf(tResult.nDirection = CPatternBase.enuSignalSign.Bullish, 1, 0)
            Call GetExtremes(oDP, nStartRec, nEndRec, sTroughValue, sPeakValue, sTroughIndex, lPeakIndex)
            Call oPlot.PlotPriceEngulfRect(nStartRec, nEndRec, sPeakValue, sTroughValue, manLineColor(nDir), manLineStyle(nDir), manLineWidth(nDir))
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Grows both arrays to nNumPatterns + 1 entries and gives the new result three measurement
    ''' slots, then classifies the gap at nBrokeRec. It returns True only when Parameter 0 allows
    ''' the chosen type, and only then is AddResult called.
    ''' </summary>
    Private Function AddPattern(ByRef atPatternData() As CPatternBase.TypePatternData, ByRef atResults() As CPatternBase.TypePatternResult, ByVal nNumPatterns As Integer, _
                                ByVal oDP As CNSDPBase, ByVal nBrokeRec As Integer, ByVal nDirection As CPatternBase.enuSignalSign, ByVal fGap As Single, ByVal afMACDHist() As Single, _
                                ByVal anDir() As enuDirection, ByVal anNumBars() As Integer) As Boolean
        '*****************************************************************************************
        'DESCRIPTION: Add a new pattern to the collection
        '*****************************************************************************************
        'Preserve existing patterns
        ReDim Preserve atPatternData(nNumPatterns)
        ' atResults is ByRef, so the grown array replaces the caller's; when the caller passes
        ' Nothing, a new array is built here and dropped on return.
        ReDim Preserve atResults(nNumPatterns)
        ReDim Preserve atResults(nNumPatterns).afMeasurements(NumMeasurements - 1)

        Dim bPattern As Boolean, nBars As Integer
        Dim sKey As String

        'Populate structures
        With atPatternData(nNumPatterns)

            ' The pattern starts on the bar before the gap. With Bars Back 1 and nBrokeRec 20, the
            ' start is 19 and the gap lies between bars 19 and 20. Trend direction and bar count
            ' are read at this start record.
            .nStartRec = nBrokeRec - CInt(mafParamValue(4)) - 1
            .dStartDate = oDP.Date(.nStartRec)
            .nEndRec = nBrokeRec
            .dEndDate = oDP.Date(nBrokeRec)
            .nTerm = enuTerm.enuTermShort

            If nDirection = CPatternBase.enuSignalSign.Bullish Then

                ' A bullish breakaway needs a down trend of at least Min Bars Breakaway bars, and
                ' the current high must be at or above the high of the gap bar. If the type filter
                ' excludes breakaways, the ElseIf chain stops here and the gap is not tried as
                ' measured or common.
                If anDir(.nStartRec) = 0 And anNumBars(.nStartRec) >= mafParamValue(1) And oDP.High(nBrokeRec) >= _
                                oDP.High(nBrokeRec - CInt(mafParamValue(4))) Then
                    'Breakaway gap
                    If CInt(mafParamValue(0)) = enuGapType.All Or CInt(mafParamValue(0)) = enuGapType.BreakawayOnly Then
                        .sPatternCode = "B"
                        atResults(nNumPatterns).afMeasurements(0) = 0.0F
                        ' The first slope digit is the number of trend bars beyond the minimum,
                        ' capped at 9. A count of 8 with a minimum of 5 gives 3.
                        nBars = anNumBars(.nStartRec) - CInt(mafParamValue(1))
                        .sSlopeCode = Math.Min(nBars, 9)
                        .nDirection = CPatternBase.enuSignalSign.Bullish
                        bPattern = True
                    End If
                ElseIf (anDir(.nStartRec) = 1 And (anNumBars(.nStartRec) >= mafParamValue(2)) And (anNumBars(.nStartRec) < mafParamValue(3))) And oDP.High(nBrokeRec) >= _
                     oDP.High(nBrokeRec - CInt(mafParamValue(4))) Then
                    'Measured gap
                    If CInt(mafParamValue(0)) = enuGapType.All Or CInt(mafParamValue(0)) = enuGapType.MeasuredOnly Then
                        .sPatternCode = "M"
                        atResults(nNumPatterns).afMeasurements(0) = 1.0F
                        nBars = anNumBars(.nStartRec) - CInt(mafParamValue(2))
                        .sSlopeCode = Math.Min(nBars, 9)
                        .nDirection = CPatternBase.enuSignalSign.Bullish
                        bPattern = True
                    End If
                Else
                    'Common gap
                    If CInt(mafParamValue(0)) = enuGapType.All Or CInt(mafParamValue(0)) = enuGapType.CommonOnly Then
                        .sPatternCode = "C"
                        atResults(nNumPatterns).afMeasurements(0) = 3.0F
                        .nDirection = CPatternBase.enuSignalSign.Bullish
                        .sSlopeCode = Math.Min(anNumBars(.nStartRec), 9)
                        bPattern = True

                    End If
                End If
            Else
                ' The bearish rules mirror the bullish ones: an up trend breaking downward is a
                ' breakaway, and a down trend continuing is measured. The lows must be at or below
                ' the gap bar's low.
                If anDir(.nStartRec) = 1 And (anNumBars(.nStartRec) >= mafParamValue(1)) And oDP.Low(nBrokeRec) <= _
                                oDP.Low(nBrokeRec - CInt(mafParamValue(4))) Then
                    'Breakaway gap
                    If CInt(mafParamValue(0)) = enuGapType.All Or CInt(mafParamValue(0)) = enuGapType.BreakawayOnly Then
                        .sPatternCode = "B"
                        atResults(nNumPatterns).afMeasurements(0) = 0.0F
                        nBars = anNumBars(.nStartRec) - CInt(mafParamValue(1))
                        .sSlopeCode = Math.Min(nBars, 9)
                        .nDirection = CPatternBase.enuSignalSign.Bearish
                        bPattern = True
                    End If
                ElseIf (anDir(.nStartRec) = 0 And anNumBars(.nStartRec) >= mafParamValue(2) And anNumBars(.nStartRec) < mafParamValue(3)) And oDP.Low(nBrokeRec) <= _
                                oDP.Low(nBrokeRec - CInt(mafParamValue(4))) Then
                    'Measured gap
                    If CInt(mafParamValue(0)) = enuGapType.All Or CInt(mafParamValue(0)) = enuGapType.MeasuredOnly Then
                        .sPatternCode = "M"
                        atResults(nNumPatterns).afMeasurements(0) = 1.0F
                        nBars = anNumBars(.nStartRec) - CInt(mafParamValue(2))
                        .sSlopeCode = Math.Min(nBars, 9)
                        .nDirection = CPatternBase.enuSignalSign.Bearish
                        bPattern = True
                    End If
                Else
                    'Common gap
                    If CInt(mafParamValue(0)) = enuGapType.All Or CInt(mafParamValue(0)) = enuGapType.CommonOnly Then
                        .sPatternCode = "C"
                        atResults(nNumPatterns).afMeasurements(0) = 3.0F
                        .nDirection = CPatternBase.enuSignalSign.Bearish
                        .sSlopeCode = Math.Min(anNumBars(.nStartRec), 9)
                        bPattern = True

                    End If
                End If
            End If

            'Append the size of the gap to the slope code
            .sSlopeCode = .sSlopeCode & Math.Min(CInt(fGap * 2.0F), 9)
            ' The slope code's second digit is twice the gap in percent, rounded and capped at 9.
            ' A breakaway 3 bars past its minimum with a 1.7% gap gets "3" followed by CInt(3.4) =
            ' 3, so "33". Measurement 1 keeps the unrounded gap.
            atResults(nNumPatterns).afMeasurements(1) = fGap

            'MACD histogram at the start of the pattern
            .sTimeCode = CInt(Math.Min(Math.Max(afMACDHist(.nStartRec) * 10.0F, -9.0F), 9.0F))
            ' The time code is ten times the histogram at the start, clamped to -9 through 9 and
            ' rounded. For example, 0.34 gives 3 and -1.2 gives -9. Measurement 2 keeps the raw
            ' value.
            atResults(nNumPatterns).afMeasurements(2) = afMACDHist(.nStartRec)
            .nType = CPatternBase.enuPatternType.COMPLETE

            If bPattern = True Then
                ' The key from AddResult is parsed back into its pattern code to pick the
                ' description, so the description follows whatever code the key carries.
                sKey = AddResult(atPatternData, nNumPatterns, atResults, True)
                atResults(nNumPatterns).sDescription = PatternDescriptionFromCode( _
                    GetPatternCodeFromKey(sKey))
                atResults(nNumPatterns).sPatternName = Me.msName
            End If

        End With

        ' On False the slot stays filled, but the caller does not advance its count, so the next
        ' add overwrites it or the final trim removes it.
        AddPattern = bPattern

    End Function

    ''' <summary>
    ''' Tests whether an earlier large gap at nGapRec has been undone by the close at nBrokeRec. An
    ''' exhaustion signals the direction opposite to the gap: an up gap yields Bearish, and a down
    ''' gap yields Bullish.
    ''' </summary>
    Private Function AddExhaustion(ByRef atPatternData() As CPatternBase.TypePatternData, ByRef atResults() As CPatternBase.TypePatternResult, _
                                   ByVal nNumPatterns As Integer, _
                                   ByVal oDP As CNSDPBase, ByVal nGapRec As Integer, ByVal nBrokeRec As Integer, ByVal nDirection As CPatternBase.enuSignalSign, _
                                   ByVal fGap As Single, ByVal afMACDHist() As Single, _
                                   ByVal anDir() As enuDirection, ByVal anNumBars() As Integer) As Boolean
        '*****************************************************************************************
        'DESCRIPTION: Add a new pattern to the collection
        '*****************************************************************************************
        'Preserve existing patterns
        ReDim Preserve atPatternData(nNumPatterns)
        ReDim Preserve atResults(nNumPatterns)
        ReDim Preserve atResults(nNumPatterns).afMeasurements(NumMeasurements - 1)

        Dim bPattern As Boolean, nBars As Integer
        Dim sKey As String

        'Populate structures
        With atPatternData(nNumPatterns)

            ' The start is Bars Back + 1 bars before the gap bar, so the trend is judged before
            ' the gap rather than at the current bar.
            .nStartRec = nGapRec - CInt(mafParamValue(4)) - 1
            .dStartDate = oDP.Date(.nStartRec)
            .nEndRec = nBrokeRec
            .dEndDate = oDP.Date(nBrokeRec)
            .nTerm = enuTerm.enuTermShort

            Select Case nDirection
                Case CPatternBase.enuSignalSign.Bullish
                    ' The trend must already be up for at least Max Bars Measured bars, the same
                    ' value that caps a measured gap, so the exhaustion and measured ranges do not
                    ' overlap.
                    If anDir(.nStartRec) = 1 And anNumBars(.nStartRec) >= mafParamValue(3) Then
                        'Exhaustion gap
                        If CInt(mafParamValue(0)) = enuGapType.All Or CInt(mafParamValue(0)) = enuGapType.ExhaustionOnly Then
                            ' The close must fall below the midpoint between the gap bar's low and
                            ' the prior bar's high. With a high of 100 and a next low of 102, the
                            ' midpoint is 101, so a close of 100.8 qualifies.
                            If oDP.Close(nBrokeRec) < (oDP.Low(nGapRec) + oDP.High(nGapRec - 1)) / 2.0F Then
                                .sPatternCode = "E"
                                atResults(nNumPatterns).afMeasurements(0) = 2.0F
                                ' The first slope digit counts trend bars beyond Max Bars
                                ' Measured, capped at 9.
                                nBars = anNumBars(.nStartRec) - CInt(mafParamValue(3))
                                .sSlopeCode = Math.Min(nBars, 9)
                                .nDirection = CPatternBase.enuSignalSign.Bearish
                                bPattern = True
                            End If
                        End If
                    End If
                Case CPatternBase.enuSignalSign.Bearish
                    If anDir(.nStartRec) = 0 And anNumBars(.nStartRec) >= mafParamValue(3) Then
                        'Exhaustion gap
                        If CInt(mafParamValue(0)) = enuGapType.All Or CInt(mafParamValue(0)) = enuGapType.ExhaustionOnly Then
                            ' This is the mirror of the up case: the close must rise above the
                            ' midpoint between the gap bar's high and the prior bar's low.
                            If oDP.Close(nBrokeRec) > (oDP.High(nGapRec) + oDP.Low(nGapRec - 1)) / 2.0F Then
                                .sPatternCode = "E"
                                atResults(nNumPatterns).afMeasurements(0) = 2.0F
                                nBars = anNumBars(.nStartRec) - CInt(mafParamValue(3))
                                .sSlopeCode = Math.Min(nBars, 9)
                                .nDirection = CPatternBase.enuSignalSign.Bullish
                                bPattern = True
                            End If
                        End If
                    End If
            End Select

            'Append the size of the gap to the slope code
            .sSlopeCode = .sSlopeCode & Math.Min(CInt(fGap * 2.0F), 9)
            ' The gap size passed in is the size of the earlier gap at nGapRec, not of the current
            ' bar.
            atResults(nNumPatterns).afMeasurements(1) = fGap

            'MACD histogram at the start of the pattern
            .sTimeCode = CInt(Math.Min(Math.Max(afMACDHist(.nStartRec) * 10.0F, -9.0F), 9.0F))
            atResults(nNumPatterns).afMeasurements(2) = afMACDHist(.nStartRec)
            .nType = CPatternBase.enuPatternType.COMPLETE

            If bPattern = True Then
                ' Registration and naming match AddPattern, so exhaustion results carry the same
                ' description and pattern name fields.
                sKey = AddResult(atPatternData, nNumPatterns, atResults, True)
                atResults(nNumPatterns).sDescription = PatternDescriptionFromCode( _
                    GetPatternCodeFromKey(sKey))
                atResults(nNumPatterns).sPatternName = Me.msName
            End If

        End With

        AddExhaustion = bPattern

    End Function

    ''' <summary>
    ''' For each record from max(Average Gap Bars, nStartRec) to nEndRec, averages only the positive
    ''' gaps among the last Average Gap Bars bar pairs. Records with no positive gap in their
    ''' window, and records before the start, stay 0.
    ''' </summary>
    Private Sub MovingAverageGap(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, _
                                 ByRef afAvgGapUp() As Single, ByRef afAvgGapDown() As Single)
        Dim lIndex2 As Integer, lIndex As Integer, sGapSumUp As Single, sGapSumDown As Single, nCountUp As Integer, nCountDown As Integer
        Dim sGapDown As Single, sGapUp As Single

        ' The ByRef arrays are reallocated here, so callers receive fresh arrays sized to nEndRec.
        ReDim afAvgGapUp(nEndRec)
        ReDim afAvgGapDown(nEndRec)

        For lIndex = Math.Max(CInt(mafParamValue(6)), nStartRec) To nEndRec
            'SUM(GAP(LOW,1) OF HIGH,NumBars)/NumBars
            sGapSumUp = 0.0F
            sGapSumDown = 0.0F
            nCountUp = 0
            nCountDown = 0
            ' The window covers the pairs ending at lIndex. With Average Gap Bars 10 and lIndex
            ' 10, it uses pairs 1 to 10 and reads bars 0 to 10. Since lIndex is at least Average
            ' Gap Bars, lIndex2 - 1 never falls below 0.
            For lIndex2 = lIndex - CInt(Me.mafParamValue(6)) + 1 To lIndex
                ' The positive-price checks keep the divisions off zero.
                If afHigh(lIndex2 - 1) > 0.0F Then
                    sGapUp = ((afLow(lIndex2) - afHigh(lIndex2 - 1)) / afHigh(lIndex2 - 1)) * 100.0F
                End If
                If afLow(lIndex2 - 1) > 0.0F Then
                    sGapDown = ((afLow(lIndex2 - 1) - afHigh(lIndex2)) / afLow(lIndex2 - 1)) * 100.0F
                End If
                ' Only positive gaps are summed and counted, so the average is the mean gap size
                ' among bars that actually gapped, not among all bars.
                If sGapUp > 0.0F Then
                    sGapSumUp = sGapSumUp + sGapUp
                    nCountUp = nCountUp + 1
                End If
                If sGapDown > 0.0F Then
                    sGapSumDown = sGapSumDown + sGapDown
                    nCountDown = nCountDown + 1
                End If
            Next

            'Average
            If nCountUp > 0 Then afAvgGapUp(lIndex) = sGapSumUp / nCountUp
            If nCountDown > 0 Then afAvgGapDown(lIndex) = sGapSumDown / nCountDown
        Next
    End Sub

    Public Overrides ReadOnly Property ParameterEditable(ByVal nIndex As Integer) As Boolean
        Get
            Dim sNativeErrorInfo As String = String.Empty

            Try
                ' Any index outside the flag array reads as not editable instead of raising an
                ' error.
                If nIndex < 0 Or nIndex >= mabParmIsEditable.Length Then
                    Return False
                End If

                ParameterEditable = mabParmIsEditable(nIndex)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Function CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                    ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                    ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer) As Single()
        Dim sNativeErrorInfo As String = String.Empty

        Try
            ' No system measurements are produced; callers get Nothing for every input.
            CalculateSystemMeasurements = Nothing
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
    End Function

    Public Overrides ReadOnly Property UsesTerm() As Boolean
        Get
            Dim sNativeErrorInfo As String = String.Empty

            Try
                ' Reports False even though the add routines set nTerm on each pattern.
                UsesTerm = False
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
            End Try
        End Get
    End Property
#End Region


End Class
