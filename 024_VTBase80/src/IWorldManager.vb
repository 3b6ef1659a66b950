' Switches the current world to a profile path, optionally forcing a reload.
Option Strict On
<System.Runtime.InteropServices.Guid("08C9450B-D1FB-463C-AF56-5BDB3A3404BB")> _
Public Interface IWorldManager

    Sub SetCurrentWorld(ByVal sProfilePath As String, ByVal bForceReload As Boolean)

End Interface
