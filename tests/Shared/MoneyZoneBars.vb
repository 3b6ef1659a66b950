Imports VTBase80

''' <summary>
''' Three sessions of one-minute bars (tick 1) for the money-zone tests, with their profiles worked by
''' hand (volume spread evenly over the ticks of each bar):
'''   Fri 5 Jan: 10:100, 11:300, 12:120, 13:20, 14:20 - value line 11, money zone 11-12
'''   Mon 8 Jan: 12:100, 13:200, 14:100, 15:100       - value line 13, money zone 13-15
'''   Tue 9 Jan: 14:10, 15:10, 16:10                  - value line 15 (of equal ones, the middle)
''' </summary>
Public Module MoneyZoneBars

    Public Function ThreeSessions(Optional ByVal nPeriodicity As enuPeriodicity = enuPeriodicity.enuPeriodMinutes, Optional ByVal dTickSize As Double = 1) As CSeriesDP
        Dim adDate() As Date = {#1/5/2024 9:30:00 AM#, #1/5/2024 9:31:00 AM#, #1/5/2024 9:32:00 AM#, #1/8/2024 9:30:00 AM#, #1/8/2024 9:31:00 AM#, #1/9/2024 9:30:00 AM#}
        Dim afOpen() As Single = {11, 11, 12, 13, 13, 15}
        Dim afHigh() As Single = {12, 11, 14, 13, 15, 16}
        Dim afLow() As Single = {10, 11, 12, 13, 12, 14}
        Dim afClose() As Single = {11, 11, 13, 13, 14, 15}
        Dim afVolume() As Single = {300, 200, 60, 100, 400, 30}
        Return New CSeriesDP(adDate, afOpen, afHigh, afLow, afClose, afVolume, nPeriodicity, dTickSize)
    End Function

    ''' <summary>
    ''' Creates the plug-in by its ProgID as the script functions do, sets the parameters they send
    ''' and computes it.
    ''' </summary>
    Public Function Compute(ByVal sProgID As String, ByVal afParams() As Single, ByVal oDP As CNSDPBase, ByRef afShort() As Single) As Single()
        Dim oIndicator As CIndicatorBase = CType(CreateObject(sProgID), CIndicatorBase)
        For i As Integer = 0 To afParams.Length - 1
            oIndicator.ParameterValue(i) = afParams(i)
        Next
        Dim afLong() As Single = Nothing
        If Not oIndicator.GetEntryFilterData(oDP, Nothing, afLong, afShort, False) Then Return Nothing
        Return afLong
    End Function

End Module
