' Holds assembly-wide GUID strings used as class and interface identifiers.
Option Strict Off
Option Explicit On

Module modGUIDs

	Friend Const CUtilityClassId As String = "C1AC0273-5E6A-46FD-B31B-CC569C0CA500"
	Friend Const CUtilityInterfaceId As String = "39124FB6-E618-42E5-96AA-B6A9EA4F0D30"
End Module
