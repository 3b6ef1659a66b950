Imports System.Runtime.InteropServices

''' <summary>
''' The program's busy cursor: Busy and Done pair up (they may nest), Pointer sets a cursor shape.
''' </summary>
<Guid(INSMouseGUID)> _
Public Interface INSMouse
    Sub Busy()
    Sub Done()
    Property Pointer() As enuMousePointers
End Interface
