Option Strict Off
Option Explicit On
''' <summary>
''' Holds the assembly GUID as plain text, without braces.
''' </summary>
Module modGUIDs

    '***************************************************************************
    '     This module contains the GUID constants of the library.
    '***************************************************************************

    Friend Const ASSEMBLY_GUID As String = "A31EF9F9-6E8C-46ca-978A-86B2F74F4A76"

End Module
