Imports System.Runtime.InteropServices

''' <summary>
''' The mouse pointer service that the plug-in libraries hold in their goMouse field (Nothing until
''' the host hands one over). No plug-in calls a member of it yet.
''' </summary>
<Guid("D10182F3-F7DD-4F65-AE85-02D65922F928")> _
Public Interface INSMouse
End Interface
