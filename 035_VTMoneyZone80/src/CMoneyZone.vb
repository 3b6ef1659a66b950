''' <summary>
''' The money zone of the lookback's periods before each record's period (upper in the long series, lower in the short), for the last Periods Shown periods.
''' </summary>
Public Class CMoneyZone
    Inherits CIndicatorBase

    ''' <summary>
    ''' Read back by position, so Periods Shown is ParameterValue(4). The EOD lookback defaults to
    ''' 20 here, against 1 in the developing indicators.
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
            Return "Money Zone"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' Receives whatever ComputeZones sets and is then dropped.
        Dim bGapsExist As Boolean

        ' Two separate series are returned, so the long and short arrays carry different values.
        bSeperateArrays = True
        ' Differs from the developing money zone in two arguments: the flag is False, and Periods
        ' Shown is passed where the developing indicators pass 0.
        Return ComputeZones(oDP, enuZoneOutput.MoneyZone, False, ParameterValue(0), ParameterValue(1), ParameterValue(2), ParameterValue(3), enuMoneyZoneBoundaries.enuDefault, ParameterValue(4), 0, _
                            afLongIndicator, afShortIndicator, bGapsExist)
    End Function

End Class
