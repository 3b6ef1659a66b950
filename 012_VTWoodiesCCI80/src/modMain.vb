' Friend constants give every module in this assembly the same name strings without exposing them
' outside it.
Option Explicit On
Option Strict On

' ===============================================================================
'   Module:  modMain.vb
'
'   Description:
'       This module contains the project's naming constants.
'
' ===============================================================================

Module modMain

    Friend Const PROJECT_NAME As String = "WoodiesCCI"
    ''' <summary>
    ''' Same value as PROJECT_NAME, so code reading either gets an identical string.
    ''' </summary>
    Friend Const PROJECT_NAME_SHORT As String = "WoodiesCCI"
    Friend Const PROJECT_NAMESPACE As String = "VTWoodiesCCI80"
    ''' <summary>
    ''' A bare file name with no directory part.
    ''' </summary>
    Friend Const LOGFILE As String = "VelmeVik.log"

End Module
