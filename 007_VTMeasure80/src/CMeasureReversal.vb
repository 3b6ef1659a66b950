''' <summary>
''' The short term reversal: +1 where the direction turns up, -1 where it turns down, else 0.
''' </summary>
Public Class CMeasureReversalST
    Inherits CMeasurementBase

    ''' <summary>
    ''' The default of 10 records matches CMeasureDirectionST, so the short term reversal and
    ''' direction measures look back the same distance unless one of them is changed.
    ''' </summary>
    Public Sub New()
        AddParameter("Periods", enuParamType.enuParamTypeInteger, 10)
    End Sub

    ''' <summary>
    ''' Only this name and the default Periods separate the three reversal classes.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Reversal ST"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' This has the same shape as the direction measures, but the lambda calls Reversal with
        ' ArrClose, oDP.NumRec and the Periods value read at index 0 and converted by CInt.
        ' ReturnMeasure receives the lambda and the three ByRef outputs, and its result is passed
        ' back unchanged.
        Return ReturnMeasure(Function() Reversal(oDP.ArrClose(), oDP.NumRec, CInt(ParameterValue(0))), _
                             afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

End Class

''' <summary>
''' The mid term reversal: +1 where the direction turns up, -1 where it turns down, else 0.
''' </summary>
Public Class CMeasureReversalMT
    Inherits CMeasurementBase

    Public Sub New()
        ' The default of 50 matches CMeasureDirectionMT.
        AddParameter("Periods", enuParamType.enuParamTypeInteger, 50)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Reversal MT"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' The call is identical to the short term one; only the Periods value differs.
        Return ReturnMeasure(Function() Reversal(oDP.ArrClose(), oDP.NumRec, CInt(ParameterValue(0))), _
                             afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

End Class

''' <summary>
''' The long term reversal: +1 where the direction turns up, -1 where it turns down, else 0.
''' </summary>
Public Class CMeasureReversalLT
    Inherits CMeasurementBase

    Public Sub New()
        ' The default of 200 matches CMeasureDirectionLT.
        AddParameter("Periods", enuParamType.enuParamTypeInteger, 200)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Reversal LT"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' The call is identical again, so the long term behaviour comes entirely from the Periods
        ' value set in the constructor.
        Return ReturnMeasure(Function() Reversal(oDP.ArrClose(), oDP.NumRec, CInt(ParameterValue(0))), _
                             afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

End Class
