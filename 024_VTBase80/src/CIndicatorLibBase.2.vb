Partial Public MustInherit Class CIndicatorLibBase
    ''' <summary>
    ''' MACD histogram of afData for records nStartIdx to nNumBars - 1: the MACD line (fast EMA of
    ''' nPeriods1 less slow EMA of nPeriods2) less its nPeriods3 EMA, into afResult by record.
    ''' </summary>
    Public MustOverride Function indMACDHistogram(ByVal nStartIdx As Integer, ByVal nNumBars As Integer, ByRef afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer, ByRef afResult() As Single) As Boolean
End Class
