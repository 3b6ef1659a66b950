''' <summary>
''' A window whose mouse pointer is set with the VB6 pointer codes (enuMousePointers) or a custom
''' picture, as the main window mdiMain does.
''' </summary>
<System.Runtime.InteropServices.Guid(INSMouseFormGUID)> _
Public Interface INSMouseForm
    Property MousePointer() As enuMousePointers
    Property MouseIcon() As stdole.IPictureDisp
End Interface
