' Returns line width, color and style for a section and item pair. Each call passes a default of
' the same type, so a caller always gets back a usable value.
Imports System.Runtime.InteropServices

<Guid("E80C6BE1-893D-4FD9-B920-B4BEDF12A2A9")> _
Public Interface INSDisplaySettings
    Function LineWidth(ByVal sSection As String, _
                       ByVal sItem As String, _
                       ByVal nDefaultLineWidth As Short) As Short
    Function LineColor(ByVal sSection As String, _
                       ByVal sItem As String, _
                       ByVal lDefaultColor As Integer) As Integer
    Function LineStyle(ByVal sSection As String, _
                       ByVal sItem As String, _
                       ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle
End Interface
