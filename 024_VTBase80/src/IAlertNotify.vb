' Callback a named listener implements to receive a fired IAlert.
Imports System.Runtime.InteropServices

<Guid("29E85874-94D1-4839-A351-4C1A6D819033")> _
Public Interface IAlertNotify

    ReadOnly Property Name() As String

    Sub AlertFired(ByVal oAlert As IAlert)

End Interface
