' Keeps a trace file name and a project-wide INSMouse reference.
Option Strict Off
Option Explicit On

Module modGeneral

    Public Const VBTRACETXTFILE As String = "SystemTLB2.txt"

    Friend goMouse As VTBase80.INSMouse


End Module
