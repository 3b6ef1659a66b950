Imports VTBase80

Partial Public Class CStrategyBlockUtils

    ''' <summary>
    ''' The data pack's backtest and forward-test windows for the analysis settings, as first
    ''' record and number of records. The backtest ends at the last bar on or before its end date
    ''' (the fixed one, else dBTEndDate) and spans nLenBT bars back (from the fixed start date when
    ''' the backtest is not floating); the forward test is every bar after it.
    ''' </summary>
    Public Shared Sub GetOptimizationIntervals(ByVal oDP As CNSDPBase, ByRef tSettings As TypeAnalyzeSettings, ByRef nBTStart As Integer, ByRef nBTLength As Integer, ByRef nFTStart As Integer, ByRef nFTLength As Integer)
        Dim nBTEnd As Integer

        nBTEnd = LastRecordOnOrBefore(oDP, If(tSettings.bFloatingBacktest, tSettings.dBTEndDate, tSettings.dBTFixedEndDate))
        If tSettings.bFloatingBacktest Then
            nBTStart = Math.Max(0, nBTEnd - tSettings.nLenBT + 1)
        Else
            nBTStart = LastRecordOnOrBefore(oDP, tSettings.dBTFixedStartDate.AddDays(-1)) + 1
        End If
        nBTLength = Math.Max(0, nBTEnd - nBTStart + 1)
        nFTStart = nBTEnd + 1
        nFTLength = Math.Max(0, oDP.NumRec - nFTStart)
    End Sub

    ''' <summary>
    ''' The last record dated on or before dDate: -1 when every bar is later, the last bar when the
    ''' date is empty.
    ''' </summary>
    Private Shared Function LastRecordOnOrBefore(ByVal oDP As CNSDPBase, ByVal dDate As Date) As Integer
        Dim nRec As Integer

        If dDate = Date.MinValue Then Return oDP.NumRec - 1
        For nRec = oDP.NumRec - 1 To 0 Step -1
            If oDP.Date(nRec) <= dDate Then Return nRec
        Next
        Return -1
    End Function

End Class
