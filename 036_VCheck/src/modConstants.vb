Imports System.Runtime.InteropServices

Public Module modConstants

    Public Const PRODUCT As String = "VelmeVik"
    ''' <summary>
    ''' en-US, for numbers written to or read from a protocol or file whatever the user's culture.
    ''' </summary>
    Public ReadOnly goUSCulture As Globalization.CultureInfo = Globalization.CultureInfo.GetCultureInfo("en-US")
    Public Const PRODUCT_NAME_FULL_SHORT As String = "VCheck"
    ''' <summary>
    ''' A relative path with no leading backslash, so combining it with a base folder keeps the
    ''' base.
    ''' </summary>
    Public Const CLEAN_INI As String = "Database\vtcln.ini"
    Public Const CLEAN_LOG As String = "vtclnlog.txt"

    Public Const SECT_GENERAL As String = "GENERAL"

    Public Const ERROR_LOG As String = "Logs\VCheck.log"
    Public Const LIMITLOGSIZE As Integer = 30000

    ''' <summary>
    ''' The trailing backslash lets an executable's file name be appended directly to form its
    ''' subkey path.
    ''' </summary>
    ''' <summary>
    ''' The error number that CIni raises for a failed ini write.
    ''' </summary>
    Public Enum olErrorConstants
        olError = CExceptionBase.ERROR_CODE_BASE
    End Enum

    Public Const REG_APP_PATH As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\"

    Public Const INI_SECT_PROD As String = "VTDIR"
    Public Const INI_SECT_PRODDLLS As String = "VTDIRDlls"
    Public Const INI_SECT_PLUGINS As String = "PLUGINS"
    Public Const INI_SECT_SYS As String = "WINSYSDIR"
    Public Const INI_SECT_ADO As String = "MSADO"
    Public Const INI_SECT_DAO As String = "MSDAO"
    Public Const INI_SECT_WIN As String = "WINDIR"
    Public Const INI_SECT_TEMP As String = "TEMPDIR"
    Public Const INI_SECT_ROOT As String = "ROOTDIR"
    Public Const INI_SECT_SYSADO As String = "SYSADO"
    Public Const INI_SECT_REG As String = "REG"
    Public Const INI_SECT_REGVER As String = "REGVER"


End Module
