' Declares scroll orientations and the handler signature for scrollbar events carrying
' ScrollbarEventArgs.
Option Strict On
Option Explicit On
<System.Runtime.InteropServices.Guid("C3F10BAC-EABF-466D-8607-86E7B6C6A7B0")> _
Public Enum ScrollDirection
	Horizontal
	Vertical
End Enum

Public Delegate Sub ScrollbarEventHandler(ByVal sender As Object, ByVal e As ScrollbarEventArgs)
