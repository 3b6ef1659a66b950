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
            Dim afHigh() As Single = oDP.ArrHigh()
            Dim afLow() As Single = oDP.ArrLow()
            Dim afClose() As Single = oDP.ArrClose()
            Dim afCCI() As Single = Nothing
            Dim afTCCI() As Single = Nothing
            Dim afLSMA() As Single = Nothing
            Dim nTrend As Integer
            Dim nAbove As Integer
            Dim nBelow As Integer
            Dim i As Integer

            ' The indicator library computes the CCI, the turbo CCI and the LSMA (the regression
            ' curve); too few records for one of them and there is nothing to give.
            If Not oIndicators.indCCI(0, nNumRec, afHigh, afLow, afClose, CInt(ParameterValue(0)), afCCI) Then Return False
            If Not oIndicators.indCCI(0, nNumRec, afHigh, afLow, afClose, CInt(ParameterValue(3)), afTCCI) Then Return False
            If Not oIndicators.indLinearRegressionCurve(0, nNumRec, afClose, nLSMAPeriods, afLSMA) Then Return False

            ReDim afLongIndicator(nNumRec - 1)
            ReDim afShortIndicator(nNumRec - 1)

            For i = 0 To nNumRec - 1
                ' The trend turns up once the CCI has stayed above zero for the trend periods, and
                ' down once it has stayed below; it holds in between.
                If afCCI(i) > 0 Then nAbove += 1 Else nAbove = 0
                If afCCI(i) < 0 Then nBelow += 1 Else nBelow = 0
                If nAbove >= nTrendPeriods Then nTrend = 1
                If nBelow >= nTrendPeriods Then nTrend = -1

                If i >= nLSMAPeriods - 1 Then
                    If nTrend = 1 AndAlso afTCCI(i) > 0 AndAlso afClose(i) > afLSMA(i) Then afLongIndicator(i) = afCCI(i)
                    If nTrend = -1 AndAlso afTCCI(i) < 0 AndAlso afClose(i) < afLSMA(i) Then afShortIndicator(i) = afCCI(i)
                End If
            Next i

            bSeperateArrays = True
            Return True

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            Return False
        End Try
    End Function

End Class
