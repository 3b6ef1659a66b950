''' <summary>
''' The value line as it develops: from the record's period up to the record.
''' </summary>
Public Class CDevelopingValueLine
    Inherits CIndicatorBase

    ''' <summary>
    ''' GetEntryFilterData reads parameters back by position: ParameterValue(0) to (3) are Size,
    ''' Unit, Lookback EOD and Lookback RT, in this order. Inserting a parameter before these shifts
    ''' them.
    ''' </summary>
    Public Sub New()
        AddParameter("Size", enuParamType.enuParamTypeFloat, 1)
        AddParameter("Unit", enuParamType.enuParamTypeEnum, enuMoneyZoneUnit.enuMoneyZoneUnitTicksPerIncrement, [Enum].GetNames(GetType(enuMoneyZoneUnit)))
        AddParameter("Lookback EOD", enuParamType.enuParamTypeInteger, 1)
        AddParameter("Lookback RT", enuParamType.enuParamTypeInteger, 1)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Developing Value Line"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' Receives whatever ComputeZones sets and is then dropped.
        Dim bGapsExist As Boolean

        ' A single series is returned, not separate long and short ones.
        bSeperateArrays = False
        ' Same call as the developing money zone except for the output, ValueLine. The True flag
        ' is the one CMoneyZone passes as False, and the boundaries stay at their default.
        Return ComputeZones(oDP, enuZoneOutput.ValueLine, True, ParameterValue(0), ParameterValue(1), ParameterValue(2), ParameterValue(3), enuMoneyZoneBoundaries.enuDefault, 0, 0, _
                            afLongIndicator, afShortIndicator, bGapsExist)
    End Function

End Class
