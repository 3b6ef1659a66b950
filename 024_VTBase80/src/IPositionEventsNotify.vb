' Listener callbacks for positions and history positions being added, removed or updated, each
' passing the affected IPosition; Name identifies the listener.
Imports System
Imports System.Runtime.InteropServices


<Guid("986FD5E8-B5B2-4433-9E87-79388B9CCC0D")> Public Interface IPositionEventsNotify
    Sub PositionAdded(ByVal oPosition As IPosition)

    Sub PositionRemoved(ByVal oPosition As IPosition)

    Sub PositionUpdated(ByVal oPosition As IPosition)

    Sub PositionHistoryAdded(ByVal oPosition As IPosition)

    Sub PositionHistoryRemoved(ByVal oPosition As IPosition)

    Sub PositionHistoryUpdated(ByVal oPosition As IPosition)

    ReadOnly Property Name() As String
End Interface
