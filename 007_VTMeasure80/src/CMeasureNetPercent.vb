''' <summary>
''' Percent change of the close from BARS_BACK records back.
''' </summary>
Public Class CMeasureNetPercent
    Inherits CMeasurementBase

    ''' <summary>
    ''' This measure adds no parameters, unlike the direction and reversal measures. The lookback is
    ''' BARS_BACK rather than a setting the user can change.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Net Percent"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' Shift builds the comparison series by moving ArrClose by BARS_BACK records. That series
        ' goes to PercentChange as its second argument, after the unshifted closes, and both calls
        ' use oDP.NumRec as the record count.
        Return ReturnMeasure(Function() PercentChange(oDP.ArrClose(), Shift(oDP.ArrClose(), oDP.NumRec, BARS_BACK), oDP.NumRec), _
                             afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

End Class

''' <summary>
''' Percent change of the close from the open of the same record.
''' </summary>
Public Class CMeasureNetPercentBar
    Inherits CMeasurementBase

    ''' <summary>
    ''' This name and the base series are the only things that set this class apart from the other
    ''' two percent measures.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Net Percent Bar"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' The base here is ArrOpen, so each record is measured against its own open, and no
        ' earlier record or lookback constant is involved.
        Return ReturnMeasure(Function() PercentChange(oDP.ArrClose(), oDP.ArrOpen(), oDP.NumRec), _
                             afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

End Class

''' <summary>
''' Percent change of the close from the close of the previous session (day).
''' </summary>
Public Class CMeasureNetPercentSession
    Inherits CMeasurementBase

    ''' <summary>
    ''' This is the only percent measure that needs the date series.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Net Percent Session"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' SessionBase receives ArrDate alongside the closes, so the base close is chosen from the
        ' dates rather than from a fixed record count. Its result again goes to PercentChange as
        ' the second argument.
        Return ReturnMeasure(Function() PercentChange(oDP.ArrClose(), SessionBase(oDP.ArrClose(), oDP.ArrDate(), oDP.NumRec), oDP.NumRec), _
                             afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

End Class
