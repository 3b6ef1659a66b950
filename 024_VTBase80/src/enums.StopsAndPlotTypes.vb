''' <summary>
''' Every value is a multiple of &amp;H10, so the low four bits are always zero. The numbers are not
''' consecutive; &amp;HA0 to &amp;HD0, &amp;H120, &amp;H1D0 and &amp;H1E0 are unassigned.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("0C9CBFE2-0A0E-473B-962F-3A2AEAA6D32F")> Public Enum enuStops
    enuStopReversing = &H10
    enuStopSystemDefined = &H20
    enuStopFixedLoss = &H30
    enuStopLossPivot = &H40
    enuStopInactivity = &H50
    enuStopFixedProfit = &H60
    enuStopProfitPivot = &H70
    enuStopProfitTrail = &H80
    enuStopBreakEven = &H90
    enuStopTrailPivot = &HE0
    enuStopNextPivot = &HF0
    enuStopMovAvgXOver = &H100
    enuStop2MovAvgXOver = &H110
    enuStopEights = &H130
    enuStopUserDefined = &H140
    enuStopNBar = &H150
    enuStopTimeBoundary = &H160
    enuStopOptionExpiration = &H170
    enuStopPositionFixedLoss = &H180
    enuStopPositionFixedProfit = &H190
    enuStopPositionTrailing = &H1A0
    enuStopTRADEPLAN = &H1B0
    enuStopGENERATED = &H1C0

    enuStopEndOfData = &H1F0
    ' The names the voting engine (018) uses for these values:
    ' No stop fired: the trade runs to the end of the data (496, as the stops block tests it):
    WaveSignals = enuStopEndOfData
End Enum

<Global.System.Runtime.InteropServices.Guid("8200F6DD-091B-4A2F-9391-053E2A70BB0A")> Public Enum enuSystemPlotType
    ''' <summary>
    ''' enuSystemPlotTypeBoth is 2, not enuSystemPlotTypeFull Or enuSystemPlotTypeAnnotation (0 Or 1
    ''' = 1), so this enum is not a flag set.
    ''' </summary>
    enuSystemPlotTypeNone = -1
    enuSystemPlotTypeFull
    enuSystemPlotTypeAnnotation
    enuSystemPlotTypeBoth
End Enum
