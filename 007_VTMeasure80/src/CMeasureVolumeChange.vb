''' <summary>
''' Percent change of the volume from BARS_BACK records back.
''' </summary>
Public Class CMeasureVolumeChange
    Inherits CMeasurementBase

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Volume Change"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' Shift gives each record the volume BARS_BACK records back, and PercentChange takes 100 *
        ' (now - then) / then, so 1500 against 1000 gives 50. Records without that history, or
        ' with a zero base, get 0.
        Return ReturnMeasure(Function() PercentChange(oDP.ArrVolume(), Shift(oDP.ArrVolume(), oDP.NumRec, BARS_BACK), oDP.NumRec), _
                             afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

End Class
