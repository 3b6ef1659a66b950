''' <summary>
''' Change of the close per record over BARS_BACK records.
''' </summary>
Public Class CMeasureVelocity
    Inherits CMeasurementBase

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Velocity"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' Velocity divides the change of the close over BARS_BACK records by BARS_BACK, so a close
        ' of 110 against 100 BARS_BACK records back gives 10 / BARS_BACK. The first BARS_BACK
        ' records stay 0.
        Return ReturnMeasure(Function() Velocity(oDP.ArrClose(), oDP.NumRec, BARS_BACK), _
                             afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

End Class

''' <summary>
''' Change of the velocity per record over BARS_BACK records.
''' </summary>
Public Class CMeasureAcceleration
    Inherits CMeasurementBase

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Acceleration"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' Acceleration runs Velocity over the velocity series and then zeroes the first 2 *
        ' BARS_BACK records, or all of them on shorter data. Without that, the inner series'
        ' leading zeros would yield values with no real history behind them.
        Return ReturnMeasure(Function() Acceleration(oDP.ArrClose(), oDP.NumRec, BARS_BACK), _
                             afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

End Class
