''' <summary>
''' Named receiver for batches of trades, delivered as ByRef arrays of tick values and times
''' together with their IOTRTData.
''' </summary>
<System.Runtime.InteropServices.Guid("E4A60B46-BD97-48E9-BF10-119EE8AADB19")> _
Public Interface IOTDataNotifyTicks

    ReadOnly Property Name() As String

    ' Notification Ticks
    Sub NotifyTrades(ByVal oRTData As IOTRTData, ByRef afTicks() As Single, ByRef adTimes() As Date)

End Interface
