''' <summary>
''' Program-wide settings that the libraries read: the busy cursor, the web timeout in seconds and
''' whether an automated test run is going on.
''' </summary>
Public Module modMain
    Public goMouse As INSMouse
    Public gnInternetTimeOut As Integer = 30
    Public gbAutoTesting As Boolean
End Module
