' Declares callbacks that each carry an IOTGraph for add, delete and change events, plus a
' byte-array accessor and an Integer Tag.
Imports System
Imports System.Runtime.InteropServices

<Guid("FA2A8267-B150-4028-B498-6409BFA0DC24")> _
Public Interface IOTGraphNotify
    Sub NotifyGraphAdded(ByVal oGraph As IOTGraph)
    Sub NotifyGraphDeleted(ByVal oGraph As IOTGraph)
    Sub NotifyGraphChanged(ByVal oGraph As IOTGraph)
    Function GraphData() As Byte()
    Property Tag() As Integer
End Interface
