' ===============================================================================
'   Class:  CWoodiesCCI
'
'   Description:
'       The Woodies CCI indicator: the CCI of the typical price, read with its trend (the CCI
'       on one side of zero for a number of bars), the turbo CCI (a short CCI) and the LSMA (the
'       least-squares moving average of the close). The long series holds the CCI where the long
'       setup stands (up trend, turbo CCI above zero, close above the LSMA), the short series the
'       CCI where the short setup stands (the mirror); 0 elsewhere.
'
' ===============================================================================
Public Class CWoodiesCCI
    Inherits CIndicatorBase

    Private Const CCI_CONSTANT As Double = 0.015

    Public Sub New()
        AddParameter("CCI Periods", enuParamType.enuParamTypeInteger, 14)
        AddParameter("Trend Periods", enuParamType.enuParamTypeInteger, 6)
        AddParameter("LSMA Periods", enuParamType.enuParamTypeInteger, 25)
        AddParameter("TCCI Periods", enuParamType.enuParamTypeInteger, 6)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Woodies CCI"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            Dim nNumRec As Integer = oDP.NumRec
            Dim nTrendPeriods As Integer = CInt(ParameterValue(1))
            Dim nLSMAPeriods As Integer = CInt(ParameterValue(2))
            Dim afClose() As Single = oDP.ArrClose()
            Dim adTypical(nNumRec - 1) As Double
            Dim afHigh() As Single = oDP.ArrHigh()
            Dim afLow() As Single = oDP.ArrLow()
            Dim i As Integer

            For i = 0 To nNumRec - 1
                adTypical(i) = (CDbl(afHigh(i)) + afLow(i) + afClose(i)) / 3
            Next i

            Dim adCCI() As Double = CCI(adTypical, nNumRec, CInt(ParameterValue(0)))
            Dim adTCCI() As Double = CCI(adTypical, nNumRec, CInt(ParameterValue(3)))
            Dim adLSMA() As Double = LSMA(afClose, nNumRec, nLSMAPeriods)
            Dim nTrend As Integer
            Dim nAbove As Integer
            Dim nBelow As Integer

            ReDim afLongIndicator(nNumRec - 1)
            ReDim afShortIndicator(nNumRec - 1)

            For i = 0 To nNumRec - 1
                ' The trend turns up once the CCI has stayed above zero for the trend periods, and
                ' down once it has stayed below; it holds in between.
                If adCCI(i) > 0 Then nAbove += 1 Else nAbove = 0
                If adCCI(i) < 0 Then nBelow += 1 Else nBelow = 0
                If nAbove >= nTrendPeriods Then nTrend = 1
                If nBelow >= nTrendPeriods Then nTrend = -1

                If i >= nLSMAPeriods - 1 Then
                    If nTrend = 1 AndAlso adTCCI(i) > 0 AndAlso afClose(i) > adLSMA(i) Then afLongIndicator(i) = CSng(adCCI(i))
                    If nTrend = -1 AndAlso adTCCI(i) < 0 AndAlso afClose(i) < adLSMA(i) Then afShortIndicator(i) = CSng(adCCI(i))
                End If
            Next i

            bSeperateArrays = True
            Return True

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' CCI over nPeriods: (typical price - its average) / (0.015 * mean deviation); 0 for the first
    ''' nPeriods - 1 records and where the deviation is 0.
    ''' </summary>
    Private Shared Function CCI(ByVal adTypical() As Double, ByVal nNumRec As Integer, ByVal nPeriods As Integer) As Double()
        Dim adCCI(nNumRec - 1) As Double
        Dim dAverage As Double
        Dim dDeviation As Double
        Dim i As Integer
        Dim j As Integer

        For i = nPeriods - 1 To nNumRec - 1
            dAverage = 0
            For j = i - nPeriods + 1 To i
                dAverage += adTypical(j)
            Next j
            dAverage /= nPeriods

            dDeviation = 0
            For j = i - nPeriods + 1 To i
                dDeviation += Math.Abs(adTypical(j) - dAverage)
            Next j
            dDeviation /= nPeriods

            If dDeviation > 0 Then adCCI(i) = (adTypical(i) - dAverage) / (CCI_CONSTANT * dDeviation)
        Next i

        Return adCCI
    End Function

    ''' <summary>
    ''' Least-squares moving average: the end point of the regression line of the last nPeriods
    ''' closes; 0 for the first nPeriods - 1 records.
    ''' </summary>
    Private Shared Function LSMA(ByVal afClose() As Single, ByVal nNumRec As Integer, ByVal nPeriods As Integer) As Double()
        Dim adLSMA(nNumRec - 1) As Double
        Dim dSumX As Double = nPeriods * (nPeriods - 1) / 2.0
        Dim dSumXX As Double = (nPeriods - 1) * nPeriods * (2 * nPeriods - 1) / 6.0
        Dim dSumY As Double
        Dim dSumXY As Double
        Dim dSlope As Double
        Dim i As Integer
        Dim j As Integer

        For i = nPeriods - 1 To nNumRec - 1
            dSumY = 0
            dSumXY = 0
            For j = 0 To nPeriods - 1
                dSumY += afClose(i - nPeriods + 1 + j)
                dSumXY += j * CDbl(afClose(i - nPeriods + 1 + j))
            Next j
            If nPeriods > 1 Then dSlope = (nPeriods * dSumXY - dSumX * dSumY) / (nPeriods * dSumXX - dSumX * dSumX) Else dSlope = 0
            adLSMA(i) = (dSumY - dSlope * dSumX) / nPeriods + dSlope * (nPeriods - 1)
        Next i

        Return adLSMA
    End Function

End Class
