Option Explicit On

''' <summary>
''' Cup with handle: a rounded cup between two swing highs (rims) about level, a short handle that
''' pulls back no more than half the cup's depth, and the first close above the right rim: bullish.
''' Upside down it is an inverted cup with handle, bearish. The slope code is the cup's depth (fives
''' of percent, 0-9), the time code its length (tens of bars, 0-9). Measurements: depth percent,
''' cup bars, handle bars.
''' </summary>
<Runtime.InteropServices.ProgId("VTPatternsFour80.CPatternCupHandle")> _
Public Class CPatternCupHandle
    Inherits CPatternBase

    Private Const RIM_STRENGTH As Integer = 2
    Private Shared ReadOnly masCodes() As String = {"C", "I"}

    Public Sub New()
        msName = "Cup and Handle"
        msShortName = "Cup"
        msUniqueID = "CupHandle"
        mbCPRM3 = True
        mnNumMeasurements = 3
        'Parameter 0 = least bars in the cup
        'Parameter 1 = most bars in the cup
        'Parameter 2 = most the rims may differ, in percent of the right rim
        'Parameter 3 = least depth of the cup, in percent of the right rim
        'Parameter 4 = most bars in the handle
        masParamName = New String() {"Min Cup Bars", "Max Cup Bars", "Rim Tolerance %", "Min Depth %", "Max Handle Bars"}
        mafParamValue = New Single() {20.0F, 80.0F, 5.0F, 10.0F, 15.0F}
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 6 Or mafParamValue(1) < mafParamValue(0) Or mafParamValue(2) <= 0 Or mafParamValue(3) <= 0 Or mafParamValue(4) < 3 Then
            sErrorDescription = "Min Cup Bars must be at least 6 and Max Cup Bars no less, Rim Tolerance % and Min Depth % above 0, Max Handle Bars at least 3."
            Return False
        End If
        Return True
    End Function

    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Select Case sCode
            Case "C"
                Return "Cup with Handle"
            Case "I"
                Return "Inverted Cup with Handle"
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
        Dim anRim() As Integer, afHigh() As Single, afLow() As Single, afClose() As Single
        Dim nRec As Integer, nForm As Integer, nRight As Integer, nLeft As Integer, nBottom As Integer
        Dim fRim As Single, fDepth As Single

        Try
            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing
            aafHigh(0) = oDP.ArrHigh : aafLow(0) = oDP.ArrLow : aafClose(0) = oDP.ArrClose
            Mirror(oDP, aafHigh(1), aafLow(1), aafClose(1))

            For nRec = Math.Max(nStartRec, CInt(mafParamValue(0)) + 2 * RIM_STRENGTH + 2) To nEndRec
                ' The cup on the series (form 0), the inverted cup upside down (form 1).
                For nForm = 0 To 1
                    afHigh = aafHigh(nForm) : afLow = aafLow(nForm) : afClose = aafClose(nForm)
                    anRim = LastPeaks(afHigh, nRec, RIM_STRENGTH, 1)
                    If anRim Is Nothing Then Continue For
                    nRight = anRim(0)
                    fRim = afHigh(nRight)
                    If nRec - nRight - 1 > mafParamValue(4) OrElse Not FirstCloseBeyond(afClose, nRight, nRec, fRim, 0, True) Then Continue For

                    nLeft = LeftRim(afHigh, afClose, nRight)
                    If nLeft < 0 Then Continue For
                    nBottom = LowestRec(afLow, nLeft, nRight)
                    fDepth = (Math.Min(afHigh(nLeft), fRim) - afLow(nBottom)) / Math.Abs(fRim) * 100.0F
                    If fDepth < mafParamValue(3) Then Continue For
                    ' The handle keeps to the cup's upper half.
                    If afLow(LowestRec(afLow, nRight + 1, nRec - 1)) < fRim - (fRim - afLow(nBottom)) / 2 Then Continue For

                    AppendPattern(atResults, oDP, PatternData(nLeft, nRec, masCodes(nForm), If(nForm = 0, enuSignalSign.Bullish, enuSignalSign.Bearish), _
                                                             CodeDigit(fDepth / 5), CodeDigit((nRight - nLeft) / 10.0F)), _
                                  New Single() {fDepth, nRight - nLeft, nRec - nRight - 1}, True)
                    Exit For
                Next
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
        Return If(atResults, New CPatternBase.TypePatternResult() {})
    End Function

    ''' <summary>
    ''' The nearest swing high that makes a cup with the right rim nRight: within the cup's length,
    ''' about level with it, no high between above the lower, and closes between that round upward
    ''' with the turn in the middle half. -1 when there is none.
    ''' </summary>
    Private Function LeftRim(ByVal afHigh() As Single, ByVal afClose() As Single, ByVal nRight As Integer) As Integer
        Dim nLeft As Integer, nBar As Integer, bBelow As Boolean
        Dim fA As Single, fB As Single, fC As Single, fTurn As Single

        For nLeft = nRight - CInt(mafParamValue(0)) To Math.Max(RIM_STRENGTH, nRight - CInt(mafParamValue(1))) Step -1
            If Not IsPivot(afHigh, nLeft, RIM_STRENGTH, True) Then Continue For
            If Math.Abs(afHigh(nLeft) - afHigh(nRight)) > Math.Abs(afHigh(nRight)) * mafParamValue(2) / 100.0F Then Continue For
            bBelow = True
            For nBar = nLeft + 1 To nRight - 1
                If afHigh(nBar) > Math.Min(afHigh(nLeft), afHigh(nRight)) Then bBelow = False : Exit For
            Next
            If Not bBelow Then Continue For
            FitParabola(afClose, nLeft, nRight, fA, fB, fC)
            If fC <= 0 Then Continue For
            fTurn = -fB / (2 * fC)
            If fTurn >= (nRight - nLeft) / 4.0F And fTurn <= 3 * (nRight - nLeft) / 4.0F Then Return nLeft
        Next
        Return -1
    End Function
End Class
