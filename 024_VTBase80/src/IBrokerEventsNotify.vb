' Callback a named listener implements for broker logon, connect and disconnect, with a matching
' trio for a second quote logon; each call carries the broker name.
Imports System.Runtime.InteropServices

<Guid("AD1D0113-8EC7-4FCC-B1EB-7270C214EAF1")> _
Public Interface IBrokerEventsNotify

    Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)

    Sub OnConnect(ByVal sBroker As String)

    Sub OnDisconnect(ByVal sBroker As String)

    '2nd logon for broker's and feed's that do both
    Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)

    Sub QuotesOnConnect(ByVal sBroker As String)

    Sub QuotesOnDisconnect(ByVal sBroker As String)

    ReadOnly Property Name() As String
End Interface
