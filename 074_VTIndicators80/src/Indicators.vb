''' <summary>
''' The library object of the program's indicators; the loader hands it to each indicator.
''' </summary>
Public Class CIndicatorsLibrary
    Inherits CLibraryBase

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "VTIndicators80"
        End Get
    End Property

End Class

''' <summary>
''' The series the price indicators are worked out with, over the data pack's records: the
''' highest high or lowest low of the last N bars, and the simple average of the closes. A record
''' before the first full window gives the value of the bars so far.
''' </summary>
Public Module Indicators

    Public Function HighestHigh(ByVal oDP As CNSDPBase, ByVal nPeriods As Integer) As Single()
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afResult(oDP.NumRec - 1) As Single
        For nRec As Integer = 0 To oDP.NumRec - 1
            Dim fMax As Single = Single.MinValue
            For n As Integer = Math.Max(0, nRec - nPeriods + 1) To nRec
                fMax = Math.Max(fMax, afHigh(n))
            Next n
            afResult(nRec) = fMax
        Next nRec
        Return afResult
    End Function

    Public Function LowestLow(ByVal oDP As CNSDPBase, ByVal nPeriods As Integer) As Single()
        Dim afLow() As Single = oDP.ArrLow
        Dim afResult(oDP.NumRec - 1) As Single
        For nRec As Integer = 0 To oDP.NumRec - 1
            Dim fMin As Single = Single.MaxValue
            For n As Integer = Math.Max(0, nRec - nPeriods + 1) To nRec
                fMin = Math.Min(fMin, afLow(n))
            Next n
            afResult(nRec) = fMin
        Next nRec
        Return afResult
    End Function

    Public Function SimpleAverage(ByVal afValues() As Single, ByVal nNumRec As Integer, ByVal nPeriods As Integer) As Single()
        Dim afResult(nNumRec - 1) As Single
        Dim dSum As Double
        For nRec As Integer = 0 To nNumRec - 1
            dSum += afValues(nRec)
            If nRec >= nPeriods Then dSum -= afValues(nRec - nPeriods)
            afResult(nRec) = CSng(dSum / Math.Min(nRec + 1, nPeriods))
        Next nRec
        Return afResult
    End Function

End Module

''' <summary>The highest high of the last Periods bars (the level a long entry breaks out at).</summary>
Public Class CIndicatorHighestHigh
    Inherits CIndicatorBase

    Public Sub New()
        msName = "Highest High Price"
        msShortName = "HHP"
        AddParameter("Periods", enuParamType.enuParamTypeInteger, 10)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return False
        afLongIndicator = HighestHigh(oDP, Math.Max(1, CInt(ParameterValue(0))))
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        Return True
    End Function

End Class

''' <summary>The lowest low of the last Periods bars (the level a short entry breaks down at).</summary>
Public Class CIndicatorLowestLow
    Inherits CIndicatorBase

    Public Sub New()
        msName = "Lowest Low Price"
        msShortName = "LLP"
        AddParameter("Periods", enuParamType.enuParamTypeInteger, 10)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return False
        afLongIndicator = LowestLow(oDP, Math.Max(1, CInt(ParameterValue(0))))
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        Return True
    End Function

End Class

''' <summary>The simple moving average of the closes over Periods bars.</summary>
Public Class CIndicatorMovingAverage
    Inherits CIndicatorBase

    Public Sub New()
        msName = "Moving Average"
        msShortName = "MA"
        AddParameter("Periods", enuParamType.enuParamTypeInteger, 20)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return False
        afLongIndicator = SimpleAverage(oDP.ArrClose, oDP.NumRec, Math.Max(1, CInt(ParameterValue(0))))
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        Return True
    End Function

End Class
