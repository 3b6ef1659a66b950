''' <summary>
''' The money zone of the lookback's periods (sessions, or weeks, months, quarters by the boundary) before each record's period: upper in the long series, lower in the short, for the last Periods Shown periods.
''' </summary>
Public Class CMoneyZone
    Inherits CIndicatorBase

    Public Sub New()
        AddParameter("Size", enuParamType.enuParamTypeFloat, 1)
        AddParameter("Unit", enuParamType.enuParamTypeEnum, enuMoneyZoneUnit.enuMoneyZoneUnitTicksPerIncrement, [Enum].GetNames(GetType(enuMoneyZoneUnit)))
        AddParameter("Lookback EOD", enuParamType.enuParamTypeInteger, 20)
        AddParameter("Lookback RT", enuParamType.enuParamTypeInteger, 1)
        AddParameter("Boundary", enuParamType.enuParamTypeEnum, enuMoneyZoneBoundaries.enuDefault, [Enum].GetNames(GetType(enuMoneyZoneBoundaries)))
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
        Dim bGapsExist As Boolean

        bSeperateArrays = True
        Return ComputeZones(oDP, enuZoneOutput.MoneyZone, False, ParameterValue(0), ParameterValue(1), ParameterValue(2), ParameterValue(3), ParameterValue(4), ParameterValue(5), 0, _
                            afLongIndicator, afShortIndicator, bGapsExist)
    End Function

    ''' <summary>
    ''' The money zone for the records from nStartRec on (earlier ones 0), and whether a zone holds
    ''' a level with no volume.
    ''' </summary>
    Public Function GetEntryFilterDataWithStartRec(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, _
                                                   ByVal oIndicators As CIndicatorLibBase, _
                                                   ByRef afUpper() As Single, ByRef afLower() As Single, _
                                                   ByRef bGapsExist As Boolean) As Boolean
        Return ComputeZones(oDP, enuZoneOutput.MoneyZone, False, ParameterValue(0), ParameterValue(1), ParameterValue(2), ParameterValue(3), ParameterValue(4), ParameterValue(5), nStartRec, _
                            afUpper, afLower, bGapsExist)
    End Function

End Class
