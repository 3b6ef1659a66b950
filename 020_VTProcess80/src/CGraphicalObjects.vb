Option Strict Off
Option Explicit On

''' <summary>
''' The charts' graphical objects, held in the process library's globals for the chart core.
''' </summary>
<ComClass(CGraphicalObjects.ClassId, CGraphicalObjects.InterfaceId)> _
Public Class CGraphicalObjects

    Public Const ClassId As String = "06F7E018-3FFE-43AB-9618-6CB83E049959"
    Public Const InterfaceId As String = "6C84C514-5FA8-4B2C-B632-70E266E4B77D"

End Class
