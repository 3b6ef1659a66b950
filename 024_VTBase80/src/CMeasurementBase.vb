''' <summary>
''' Base of the measurements (trend, direction, velocity...) that the voting engine loads from
''' Dlls\VTMeasure80.dll and its plug-in folders. A measurement computes one value per record, in
''' the same form as an indicator, so that callers compute both alike.
''' </summary>
Public MustInherit Class CMeasurementBase
    Inherits CPlottableBase

    ''' <summary>
    ''' Computes the measurement on the data pack's records. A measurement has one series: it comes
    ''' back in both arrays, and bSeperateArrays is False. False when it can't be computed.
    ''' </summary>
    Public MustOverride Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                    ByVal oIndicators As CIndicatorLibBase, _
                                                    ByRef afLongIndicator() As Single, _
                                                    ByRef afShortIndicator() As Single, _
                                                    ByRef bSeperateArrays As Boolean) As Boolean

End Class
