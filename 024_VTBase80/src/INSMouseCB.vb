''' <summary>
''' Callback side of INSMouse. No part calls a member of it.
''' </summary>
<System.Runtime.InteropServices.Guid(INSMouseCBGUID)> _
Public Interface INSMouseCB
End Interface
