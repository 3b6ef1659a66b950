''' <summary>
''' The short term direction: +1 where the close is above the close Periods records back, -1 where below, else 0.
''' </summary>
Public Class CMeasureDirectionST
    Inherits CMeasurementBase

    ''' <summary>
    ''' Registers the only parameter, Periods, with a default of 10 records. GetEntryFilterData
    ''' reads it back at index 0, so adding another parameter ahead of it would change which value
    ''' that index returns.
    ''' </summary>
    Public Sub New()
        AddParameter("Periods", enuParamType.enuParamTypeInteger, 10)
    End Sub

    ''' <summary>
    ''' The three direction classes share all of their code except this name and the default Periods
    ''' (10, 50, 200), so the name is what tells them apart.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Direction ST"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' The calculation goes to ReturnMeasure as a lambda, together with the three ByRef
        ' outputs, and ReturnMeasure's Boolean result is returned unchanged. CInt rounds a
        ' fractional Periods to the even number on a half, so 10.5 becomes 10 and 11.5 becomes 12.
        Return ReturnMeasure(Function() Direction(oDP.ArrClose(), oDP.NumRec, CInt(ParameterValue(0))), _
                             afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

End Class

''' <summary>
''' The mid term direction: +1 where the close is above the close Periods records back, -1 where below, else 0.
''' </summary>
Public Class CMeasureDirectionMT
    Inherits CMeasurementBase

    Public Sub New()
        ' This is the same single parameter as in the short term class, with a default of 50
        ' records.
        AddParameter("Periods", enuParamType.enuParamTypeInteger, 50)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Direction MT"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' The call is identical to the short term one; only the Periods value read at index 0
        ' changes what Direction receives.
        Return ReturnMeasure(Function() Direction(oDP.ArrClose(), oDP.NumRec, CInt(ParameterValue(0))), _
                             afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

End Class

''' <summary>
''' The long term direction: +1 where the close is above the close Periods records back, -1 where below, else 0.
''' </summary>
Public Class CMeasureDirectionLT
    Inherits CMeasurementBase

    Public Sub New()
        ' This is the largest of the three default lookbacks, at 200 records.
        AddParameter("Periods", enuParamType.enuParamTypeInteger, 200)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Direction LT"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' The lambda is the same as in the other two classes, so the long term behaviour comes
        ' only from the Periods value set in the constructor.
        Return ReturnMeasure(Function() Direction(oDP.ArrClose(), oDP.NumRec, CInt(ParameterValue(0))), _
                             afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

End Class
