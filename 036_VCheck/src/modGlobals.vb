' Declares process-wide shared state: path strings that stay Nothing until assigned elsewhere,
' plus one shared CBusy, CSecurityEx and DAO engine, each created once when the module
' initializes.
Option Strict Off
Option Explicit On

Imports dao
Public Module modGlobals


    'global file system vars
    Public gsProductINI As String
    Public gsWinSysDir As String
    Public gsWinDir As String
    Public gsWinDrive As String
    Public gsTempDir As String
    Public gsProductDir As String
    Public gsAppPath As String
    Public gsCommonDir As String

    Public goMouse As New CBusy
    Public goSecurity As New CSecurityEx
    Public goDBEngine As New dao.DBEngine

        
End Module
