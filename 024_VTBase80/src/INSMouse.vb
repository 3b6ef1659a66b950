Imports System.Runtime.InteropServices

''' <summary>
''' The program's busy pointer (goMouse): Busy shows the hourglass while a long job runs, Done puts
''' the pointer back, and Pointer sets a given pointer.
''' </summary>
<Guid(INSMouseGUID)> _
Public Interface INSMouse
    Sub Busy()
    Sub Done()
    Property Pointer() As enuMousePointers
End Interface
