' Holds one GUID string constant that only code within this assembly can read.
Option Strict Off
Option Explicit On

Friend Module modGUIDs
	
    Friend Const ASSEMBLY_GUID As String = "8611919D-E8D4-46EC-A3A4-179E6C23587D"
End Module
