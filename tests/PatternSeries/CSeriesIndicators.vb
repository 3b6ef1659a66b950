''' <summary>The indicators the finders ask for, computed on the series given.</summary>
Public Class CSeriesIndicators
    Inherits CIndicatorLibBase

    Public Overrides Function indMACDHistogram(ByVal nStartIdx As Integer, ByVal nNumBars As Integer, ByRef afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer, ByRef afResult() As Single) As Boolean
        Dim afMACD(nNumBars - 1) As Single, fFast As Single, fSlow As Single, fSignal As Single
        ReDim afResult(nNumBars - 1)
        For nRec As Integer = nStartIdx To nNumBars - 1
            fFast = If(nRec = nStartIdx, afData(nRec), fFast + 2.0F / (nPeriods1 + 1) * (afData(nRec) - fFast))
            fSlow = If(nRec = nStartIdx, afData(nRec), fSlow + 2.0F / (nPeriods2 + 1) * (afData(nRec) - fSlow))
            afMACD(nRec) = fFast - fSlow
            fSignal = If(nRec = nStartIdx, afMACD(nRec), fSignal + 2.0F / (nPeriods3 + 1) * (afMACD(nRec) - fSignal))
            afResult(nRec) = afMACD(nRec) - fSignal
        Next
        Return True
    End Function
End Class
