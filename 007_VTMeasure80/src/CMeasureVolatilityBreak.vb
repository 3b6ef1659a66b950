''' <summary>
''' +1 where the close rises by more than the average true range of the Periods records before, -1 where it falls by more, else 0.
''' </summary>
Public Class CMeasureVolatilityBreak
    Inherits CMeasurementBase

    Public Sub New()
        AddParameter("Periods", enuParamType.enuParamTypeInteger, 10)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Volatility Break"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        Return ReturnMeasure(Function() VolatilityBreak(oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.NumRec, CInt(ParameterValue(0))), _
                             afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

End Class
