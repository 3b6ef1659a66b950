' Defines the library's project-wide name constants: a display name, a short name, a namespace
' string and a log file name, all Friend so only this assembly can see them.
Option Strict Off
Option Explicit On
Imports VTBase80
Module modMain

    '***************************************************************************
    '   This module contains the project-wide constants of the library.
    '***************************************************************************

    Friend Const PROJECT_NAME As String = "Money Zone Two Library"
    ''' <summary>
    ''' Same text as the base name of the trace file constant VBTRACETXTFILE in modGeneral.
    ''' </summary>
    Friend Const PROJECT_NAME_SHORT As String = "MoneyZone2"
    Friend Const PROJECT_NAMESPACE As String = "VTMoneyZone280"
    Friend Const LOGFILE As String = "VelmeVik.log"


End Module
