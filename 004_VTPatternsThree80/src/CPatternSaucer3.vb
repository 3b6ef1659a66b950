Option Explicit On

''' <summary>
''' Saucers of any length from the least to the most saucer bars (in steps of five): closes that
''' follow a rounded curve with its turn in the middle third. Curving up is a saucer bottom
''' (bullish), curving down a saucer top (bearish); of the lengths that fit, the best fit counts.
''' A saucer is reported on the first bar that completes it. The slope code is its depth (percent,
''' 0-9), the time code its length (tens of bars, 0-9). Measurements: depth percent, fit, bars.
''' </summary>
<Runtime.InteropServices.ProgId("VTPatternsThree80.CPatternSaucer3")> _
Public Class CPatternSaucer3
    Inherits CPatternBase

    Private Shared ReadOnly masCodes() As String = {"B", "T"}

    Public Sub New()
        msName = "Saucers 3"
        msShortName = "Saucer3"
        msUniqueID = "Saucer3"
        mbCPRM3 = True
        mnNumMeasurements = 3
        'Parameter 0 = least bars in a saucer
        'Parameter 1 = most bars in a saucer
        'Parameter 2 = least depth (or height) of the curve, in percent of the first close
        'Parameter 3 = least fit of the curve to the closes (R squared, 0 to 1)
        masParamName = New String() {"Min Bars", "Max Bars", "Min Depth %", "Min Fit"}
        mafParamValue = New Single() {15.0F, 60.0F, 5.0F, 0.8F}
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 6 Or mafParamValue(1) < mafParamValue(0) Or mafParamValue(2) <= 0 Or mafParamValue(3) <= 0 Or mafParamValue(3) > 1 Then
            sErrorDescription = "Min Bars must be at least 6 and Max Bars no less, Min Depth % above 0 and Min Fit between 0 and 1."
            Return False
        End If
        Return True
    End Function

    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Select Case sCode
            Case "B"
                Return "Saucer Bottom"
            Case "T"
                Return "Saucer Top"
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
        Dim afClose() As Single
        Dim nRec As Integer, nFirst As Integer, nShape As Integer, nPrevShape As Integer, nBars As Integer
        Dim fDepth As Single, fFit As Single

        Try
            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing
            afClose = oDP.ArrClose
            nFirst = Math.Max(nStartRec, CInt(mafParamValue(0)))
            nPrevShape = BestShape(afClose, nFirst - 1, nBars, fDepth, fFit)

            For nRec = nFirst To nEndRec
                nShape = BestShape(afClose, nRec, nBars, fDepth, fFit)
                If nShape <> 0 And nShape <> nPrevShape Then
                    AppendPattern(atResults, oDP, PatternData(nRec - nBars + 1, nRec, If(nShape > 0, "B", "T"), If(nShape > 0, enuSignalSign.Bullish, enuSignalSign.Bearish), _
                                                             CodeDigit(fDepth), CodeDigit(nBars / 10.0F)), _
                                  New Single() {fDepth, fFit, nBars}, True)
                End If
                nPrevShape = nShape
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
        Return If(atResults, New CPatternBase.TypePatternResult() {})
    End Function

    ''' <summary>
    ''' 1 for a saucer bottom ending at nRec, -1 for a top, 0 for none; of the lengths that qualify,
    ''' the one with the best fit gives nBars, fDepth (percent) and fFit.
    ''' </summary>
    Private Function BestShape(ByVal afClose() As Single, ByVal nRec As Integer, ByRef nBars As Integer, ByRef fDepth As Single, ByRef fFit As Single) As Integer
        Dim nLength As Integer, nStart As Integer, nShape As Integer, nBest As Integer
        Dim fA As Single, fB As Single, fC As Single, fR2 As Single, fTurn As Single, fChange As Single

        fFit = 0
        For nLength = CInt(mafParamValue(0)) To CInt(mafParamValue(1)) Step 5
            nStart = nRec - nLength + 1
            If nStart < 0 Then Exit For
            fR2 = FitParabola(afClose, nStart, nRec, fA, fB, fC)
            If fR2 < mafParamValue(3) Or fC = 0 Or fR2 <= fFit Then Continue For
            fTurn = -fB / (2 * fC)
            If fTurn < (nLength - 1) / 3.0F Or fTurn > 2 * (nLength - 1) / 3.0F Then Continue For
            fChange = (fA + fB * fTurn + fC * fTurn * fTurn - afClose(nStart)) / afClose(nStart) * 100.0F
            nShape = If(fC > 0 And -fChange >= mafParamValue(2), 1, If(fC < 0 And fChange >= mafParamValue(2), -1, 0))
            If nShape <> 0 Then
                nBest = nShape
                nBars = nLength
                fDepth = Math.Abs(fChange)
                fFit = fR2
            End If
        Next
        Return nBest
    End Function
End Class
