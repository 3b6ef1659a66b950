' Describes a window through read-only position, size and scale-area properties, plus calls to
' move, refresh and close it; IVTMDIMainUI hands one out from CreateDirectXForm and GetIWindowInfo
' and takes it back in CloseForm.
Option Strict On
Option Explicit On
<System.Runtime.InteropServices.Guid("245F8226-F9B3-4677-8DD4-6AA57CC9C091")> _
Public Interface IWindowInfo
	ReadOnly Property Handle() As Integer
	ReadOnly Property Left() As Integer
	ReadOnly Property Top() As Integer
	ReadOnly Property Width() As Integer
	ReadOnly Property Height() As Integer
	ReadOnly Property ScaleLeft() As Integer
	ReadOnly Property ScaleTop() As Integer
	ReadOnly Property ScaleWidth() As Integer
	ReadOnly Property ScaleHeight() As Integer
	Sub MoveIt(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)
	
	Sub Refresh()
	Sub Close()
	
	Property WindowState() As Short
	
	Property WindowID() As Short
	
	ReadOnly Property IsFormClosed As Boolean
	
End Interface
