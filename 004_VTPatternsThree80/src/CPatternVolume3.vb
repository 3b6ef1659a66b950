Option Explicit On

''' <summary>
''' Volume spikes: a bar trading at least the volume factor times the average of the bars before
''' it. At a new low of the climax bars with a close in the upper half of the bar it is a selling
''' climax (bullish); at a new high with a close in the lower half a buying climax (bearish);
''' otherwise accumulation on an up close (bullish) or distribution on a down close (bearish). The
''' slope code is the price change (half percents, 0-9), the time code the volume multiple (0-9).
''' Measurements: volume multiple, price change percent, close's place in the bar's range (0-1).
''' </summary>
<Runtime.InteropServices.ProgId("VTPatternsThree80.CPatternVolume3")> _
Public Class CPatternVolume3
    Inherits CPatternBase

    Private Shared ReadOnly masCodes() As String = {"A", "D", "S", "B"}
    Private Shared ReadOnly masDescriptions() As String = {"Accumulation", "Distribution", "Selling Climax", "Buying Climax"}

    Public Sub New()
        msName = "Volume 3"
        msShortName = "Vol3"
        msUniqueID = "Volume3"
        mbCPRM3 = True
        mnNumMeasurements = 3
        'Parameter 0 = bars the average volume is taken over
        'Parameter 1 = least multiple of the average volume
        'Parameter 2 = bars whose high or low a climax bar must exceed
        masParamName = New String() {"Average Bars", "Volume Factor", "Climax Bars"}
        mafParamValue = New Single() {20.0F, 2.0F, 20.0F}
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 1 Or mafParamValue(1) <= 1 Or mafParamValue(2) < 1 Then
            sErrorDescription = "Average Bars and Climax Bars must be at least 1 and Volume Factor above 1."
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

    Public Overrides Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, _
                                           ByVal atPrevResults() As CPatternBase.TypePatternResult, _
                                           ByVal nStartRec As Integer, ByVal nEndRec As Integer) As CPatternBase.TypePatternResult()
        Dim sNativeErrorInfo As String = String.Empty
        Dim atResults() As CPatternBase.TypePatternResult = Nothing
        Dim afHigh() As Single, afLow() As Single, afClose() As Single, afVolume() As Single
        Dim nRec As Integer, nBar As Integer, nAverageBars As Integer, nClimaxBars As Integer, nCode As Integer
        Dim fAverage As Single, fRatio As Single, fChange As Single, fPlace As Single, fPrevHigh As Single, fPrevLow As Single

        Try
            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing
            afHigh = oDP.ArrHigh : afLow = oDP.ArrLow : afClose = oDP.ArrClose : afVolume = oDP.ArrVolume
            nAverageBars = CInt(mafParamValue(0))
            nClimaxBars = CInt(mafParamValue(2))

            For nRec = Math.Max(nStartRec, Math.Max(nAverageBars, nClimaxBars)) To nEndRec
                fAverage = 0
                For nBar = nRec - nAverageBars To nRec - 1
                    fAverage += afVolume(nBar) / nAverageBars
                Next
                If fAverage <= 0 OrElse afVolume(nRec) < mafParamValue(1) * fAverage OrElse afClose(nRec) = afClose(nRec - 1) Then Continue For

                fPrevHigh = Single.MinValue : fPrevLow = Single.MaxValue
                For nBar = nRec - nClimaxBars To nRec - 1
                    fPrevHigh = Math.Max(fPrevHigh, afHigh(nBar))
                    fPrevLow = Math.Min(fPrevLow, afLow(nBar))
                Next
                fRatio = afVolume(nRec) / fAverage
                fChange = (afClose(nRec) - afClose(nRec - 1)) / afClose(nRec - 1) * 100.0F
                fPlace = If(afHigh(nRec) > afLow(nRec), (afClose(nRec) - afLow(nRec)) / (afHigh(nRec) - afLow(nRec)), 0.5F)

                If afLow(nRec) < fPrevLow And fPlace >= 0.5F Then
                    nCode = 2
                ElseIf afHigh(nRec) > fPrevHigh And fPlace <= 0.5F Then
                    nCode = 3
                Else
                    nCode = If(fChange > 0, 0, 1)
                End If
                AppendPattern(atResults, oDP, PatternData(nRec, nRec, masCodes(nCode), If(nCode Mod 2 = 0, enuSignalSign.Bullish, enuSignalSign.Bearish), _
                                                         CodeDigit(Math.Abs(fChange) * 2), CodeDigit(fRatio)), _
                              New Single() {fRatio, fChange, fPlace}, True)
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
        Return If(atResults, New CPatternBase.TypePatternResult() {})
    End Function
End Class
