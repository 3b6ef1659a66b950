''' <summary>
''' Callback contract for real-time data events, each handing over the IOTRTData it concerns. The
''' events are ticks with trade and last-tick flags, new bars per periodicity and compression, and
''' enuDataChangedType messages. Name and IsChart describe the receiver.
''' </summary>
<System.Runtime.InteropServices.Guid("BEEF0730-137C-4A2F-A9AE-0305D8E4817F")> _
Public Interface IOTDataNotify

    ReadOnly Property Name() As String

    ReadOnly Property IsChart() As Boolean

    Sub NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean)
    Sub NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer)
    Sub NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

End Interface
