''' <summary>
''' Program-wide state shared by every library: the busy cursor, the status of the running process,
''' the timeout of internet requests and whether the program runs under automated tests. The
''' program sets them at start; CGlobals passes them on.
''' </summary>
Public Module modMain
    Public gnInternetTimeOut As Integer
    Public gbAutoTesting As Boolean
    ' The busy cursor (Busy, Done, Pointer); its class lives in a library that uses this one.
    Public goMouse As Object
    ' Progress of the running analysis or download, shown on the main window's status bar.
    Public goProcess As IOTProcessStatus
End Module
