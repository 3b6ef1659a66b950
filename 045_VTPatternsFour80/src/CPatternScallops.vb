Option Explicit On

''' <summary>
''' Scallops: closes that dip and round back up along a J-shaped curve (its turn in the first
''' part) to end above where they started and at the high of the scallop: an ascending scallop,
''' bullish. Upside down it is an inverted scallop, bearish. Of the lengths from the least to the
''' most scallop bars (in steps of five) the best fit counts, and a scallop is reported on the first
''' bar that completes it. The slope code is the rise (percent, 0-9), the time code the length
''' (tens of bars, 0-9). Measurements: rise percent, dip percent, bars.
''' </summary>
<Runtime.InteropServices.ProgId("VTPatternsFour80.CPatternScallops")> _
Public Class CPatternScallops
    Inherits CPatternBase

    Private Shared ReadOnly masCodes() As String = {"A", "I"}

    Public Sub New()
        msName = "Scallops"
        msShortName = "Scallop"
        msUniqueID = "Scallops"
        mbCPRM3 = True
        mnNumMeasurements = 3
        'Parameter 0 = least bars in a scallop
        'Parameter 1 = most bars in a scallop
        'Parameter 2 = least rise from the first close to the last, in percent
        'Parameter 3 = least dip below the first close, in percent
        'Parameter 4 = least fit of the curve to the closes (R squared, 0 to 1)
        masParamName = New String() {"Min Bars", "Max Bars", "Min Rise %", "Min Dip %", "Min Fit"}
        mafParamValue = New Single() {10.0F, 40.0F, 3.0F, 3.0F, 0.7F}
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 5 Or mafParamValue(1) < mafParamValue(0) Or mafParamValue(2) <= 0 Or mafParamValue(3) <= 0 Or mafParamValue(4) <= 0 Or mafParamValue(4) > 1 Then
            sErrorDescription = "Min Bars must be at least 5 and Max Bars no less, Min Rise % and Min Dip % above 0, Min Fit between 0 and 1."
            Return False
        End If
        Return True
    End Function

    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Select Case sCode
            Case "A"
                Return "Ascending Scallop"
            Case "I"
                Return "Inverted Scallop"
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
        Dim aafClose(1)() As Single, afIgnore() As Single = Nothing
        Dim abPrev(1) As Boolean, nRec As Integer, nForm As Integer, nFirst As Integer, nBars As Integer
        Dim afMeasure() As Single = Nothing

        Try
            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing
            aafClose(0) = oDP.ArrClose
            Mirror(oDP, afIgnore, afIgnore, aafClose(1))
            nFirst = Math.Max(nStartRec, CInt(mafParamValue(0)) + 1)
            For nForm = 0 To 1
                abPrev(nForm) = BestScallop(aafClose(nForm), nFirst - 1, nBars, afMeasure)
            Next

            For nRec = nFirst To nEndRec
                ' The ascending scallop on the closes (form 0), the inverted one upside down (form 1).
                For nForm = 0 To 1
                    If BestScallop(aafClose(nForm), nRec, nBars, afMeasure) Then
                        If Not abPrev(nForm) Then
                            AppendPattern(atResults, oDP, PatternData(nRec - nBars, nRec, masCodes(nForm), If(nForm = 0, enuSignalSign.Bullish, enuSignalSign.Bearish), _
                                                                     CodeDigit(afMeasure(0)), CodeDigit(nBars / 10.0F)), afMeasure, True)
                        End If
                        abPrev(nForm) = True
                    Else
                        abPrev(nForm) = False
                    End If
                Next
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
        Return If(atResults, New CPatternBase.TypePatternResult() {})
    End Function

    ''' <summary>
    ''' True when a scallop ends at nRec; of the lengths that make one, the best fit gives nBars and
    ''' the measurements (rise percent, dip percent, bars).
    ''' </summary>
    Private Function BestScallop(ByVal afClose() As Single, ByVal nRec As Integer, ByRef nBars As Integer, ByRef afMeasure() As Single) As Boolean
        Dim nLength As Integer, nStart As Integer, nBar As Integer
        Dim fA As Single, fB As Single, fC As Single, fFit As Single, fBest As Single, fTurn As Single
        Dim fBase As Single, fRise As Single, fDip As Single, fPrevHigh As Single, fLow As Single

        For nLength = CInt(mafParamValue(0)) To CInt(mafParamValue(1)) Step 5
            nStart = nRec - nLength
            If nStart < 0 Then Exit For
            fPrevHigh = Single.MinValue : fLow = Single.MaxValue
            For nBar = nStart To nRec - 1
                fPrevHigh = Math.Max(fPrevHigh, afClose(nBar))
                fLow = Math.Min(fLow, afClose(nBar))
            Next
            fBase = Math.Abs(afClose(nStart))
            fRise = (afClose(nRec) - afClose(nStart)) / fBase * 100.0F
            fDip = (afClose(nStart) - fLow) / fBase * 100.0F
            If afClose(nRec) <= fPrevHigh OrElse fRise < mafParamValue(2) OrElse fDip < mafParamValue(3) Then Continue For

            fFit = FitParabola(afClose, nStart, nRec, fA, fB, fC)
            If fFit < mafParamValue(4) OrElse fC <= 0 OrElse fFit <= fBest Then Continue For
            fTurn = -fB / (2 * fC)
            If fTurn < 0.2F * nLength OrElse fTurn > 0.6F * nLength Then Continue For
            fBest = fFit
            nBars = nLength
            afMeasure = New Single() {fRise, fDip, nLength}
        Next
        Return fBest > 0
    End Function
End Class
