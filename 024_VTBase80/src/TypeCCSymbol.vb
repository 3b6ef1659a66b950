' Pairs an IOTDP data object with a Date field.
Option Strict On
<System.Runtime.InteropServices.Guid("331AD0F3-734C-4945-ABF0-FAE81BB5DA4D")> Public Structure TypeCCSymbol
	Dim dp As IOTDP
	Dim fnDate As Date
End Structure
