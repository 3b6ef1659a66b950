' Holds one fixed GUID string, written without braces, for use within the assembly.
Option Explicit On
Option Strict On

Module modGUIDs

#Region "System Class GUIDs"
    Friend Const ASSEMBLY_GUID As String = "EE2F3692-3AFB-401C-A85F-20BC8B14001F"
#End Region

End Module
