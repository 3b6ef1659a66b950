''' <summary>
''' The trend over the three terms: the sum of the short, mid and long term trends (-3 to 3).
''' </summary>
Public Class CMeasureTrend
    Inherits CMeasurementBase

    ''' <summary>
    ''' The parameters are added in the order short, mid, long, and GetEntryFilterData reads them by
    ''' that position as ParameterValue(0) to (2), so reordering these calls would swap the terms.
    ''' </summary>
    Public Sub New()
        AddParameter("ST Periods", enuParamType.enuParamTypeInteger, 10)
        AddParameter("MT Periods", enuParamType.enuParamTypeInteger, 50)
        AddParameter("LT Periods", enuParamType.enuParamTypeInteger, 200)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Trend"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' Each Trend series holds +1, -1 or 0 per record, so SumOf gives -3 to 3. A close above
        ' rising 10, 50 and 200 record averages scores 3, while +1, +1 and 0 score 2. Trend leaves
        ' its first Periods records at 0, so with the defaults the first 200 records carry at most
        ' the short and mid terms. ReturnMeasure puts the one sum into both the long and short
        ' arrays, clears bSeperateArrays and returns True, or False when the computation throws
        ' and the exception is caught and logged.
        Return ReturnMeasure(Function() SumOf(Trend(oDP.ArrClose(), oDP.NumRec, CInt(ParameterValue(0))), Trend(oDP.ArrClose(), oDP.NumRec, CInt(ParameterValue(1))), Trend(oDP.ArrClose(), oDP.NumRec, CInt(ParameterValue(2)))), _
                             afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

End Class

''' <summary>
''' The short term trend: +1 where the close is above its rising average, -1 where below its falling one, else 0.
''' </summary>
Public Class CMeasureTrendST
    Inherits CMeasurementBase

    Public Sub New()
        AddParameter("Periods", enuParamType.enuParamTypeInteger, 10)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Trend ST"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' Trend keeps a running sum of the last Periods closes. From record Periods on, it
        ' compares the close with that average and the average with the one a record earlier, so
        ' with 10 periods record 10 is the first that can be nonzero.
        Return ReturnMeasure(Function() Trend(oDP.ArrClose(), oDP.NumRec, CInt(ParameterValue(0))), _
                             afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

End Class

''' <summary>
''' The mid term trend: +1 where the close is above its rising average, -1 where below its falling one, else 0.
''' </summary>
Public Class CMeasureTrendMT
    Inherits CMeasurementBase

    Public Sub New()
        AddParameter("Periods", enuParamType.enuParamTypeInteger, 50)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Trend MT"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' ParameterValue goes through CInt, so a Periods value that is not whole is rounded to a
        ' whole number of records before Trend uses it.
        Return ReturnMeasure(Function() Trend(oDP.ArrClose(), oDP.NumRec, CInt(ParameterValue(0))), _
                             afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

End Class

''' <summary>
''' The long term trend: +1 where the close is above its rising average, -1 where below its falling one, else 0.
''' </summary>
Public Class CMeasureTrendLT
    Inherits CMeasurementBase

    Public Sub New()
        AddParameter("Periods", enuParamType.enuParamTypeInteger, 200)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Trend LT"
        End Get
    End Property

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        ' With 200 periods the output starts with at least 200 zeros, and on data of 200 records
        ' or fewer the whole series is 0.
        Return ReturnMeasure(Function() Trend(oDP.ArrClose(), oDP.NumRec, CInt(ParameterValue(0))), _
                             afLongIndicator, afShortIndicator, bSeperateArrays)
    End Function

End Class
