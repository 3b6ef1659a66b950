''' <summary>
''' The volume that the lookback's periods before each record's period traded at the level of the record's close, for the last Periods Shown periods.
''' </summary>
Public Class CVolumeAtPrice
    Inherits CIndicatorBase

    ''' <summary>
    ''' The order of these calls sets the ParameterValue indexes used below, so adding or moving one
    ''' shifts the values ComputeZones receives.
    ''' </summary>
    Public Sub New()
        AddParameter("Size", enuParamType.enuParamTypeFloat, 1)
        AddParameter("Unit", enuParamType.enuParamTypeEnum, enuMoneyZoneUnit.enuMoneyZoneUnitTicksPerIncrement, [Enum].GetNames(GetType(enuMoneyZoneUnit)))
        AddParameter("Lookback EOD", enuParamType.enuParamTypeInteger, 20)
        AddParameter("Lookback RT", enuParamType.enuParamTypeInteger, 1)
        AddParameter("Periods Shown", enuParamType.enuParamTypeInteger, 1)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Volume At Price"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        Dim bGapsExist As Boolean

        ' The volume is written to both arrays alike, so one array serves long and short.
        bSeperateArrays = False
        ' Each record's close is placed at level Floor((close - window low) / increment): with low
        ' 100, increment 0.25 and close 100.6 this gives level 2, while a close outside the
        ' window's range gives 0.
        Return ComputeZones(oDP, enuZoneOutput.VolumeAtPrice, False, ParameterValue(0), ParameterValue(1), ParameterValue(2), ParameterValue(3), enuMoneyZoneBoundaries.enuDefault, ParameterValue(4), 0, _
                            afLongIndicator, afShortIndicator, bGapsExist)
    End Function

End Class
