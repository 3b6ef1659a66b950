''' <summary>
''' The program's signal watch as a remote object: registered on the "VT80-Channel" Remoting
''' channel (port 2001) at start so that other programs on this machine can reach the running
''' program. No part of the program calls a member of it.
''' </summary>
<System.Runtime.InteropServices.Guid(CCtrlSignalWatchClassID)> _
Public Class CCtrlSignalWatch
    Inherits MarshalByRefObject
End Class
