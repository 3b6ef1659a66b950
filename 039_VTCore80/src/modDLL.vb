Option Strict On

Public Module modDLL
    Public Const GWW_HWNDPARENT As Integer = -8

    '--- System Metrics
    Public Const SM_CXVSCROLL As Integer = 2
    Public Const SM_CYHSCROLL As Integer = 3
    Public Const SM_CXDLGFRAME As Integer = 7
    Public Const SM_CYDLGFRAME As Integer = 8
    Public Const SM_CYCAPTION As Integer = 4
    ''' <summary>
    ''' Same index as SM_CYDLGFRAME, since Windows defines the fixed-frame metric as an alias of it.
    ''' </summary>
    Public Const SM_CYFIXEDFRAME As Integer = 8
    Public Const SM_CXBORDER As Integer = 5
    Public Const SM_CYBORDER As Integer = 6
    Public Const SM_CYMENU As Integer = 15
    Public Const SM_CXFRAME As Integer = 32
    Public Const SM_CYFRAME As Integer = 33

    ''' <summary>
    ''' ANSI entry points taking 32-bit Integer handles; with nIndex GWW_HWNDPARENT (-8) they read
    ''' or replace the owner window.
    ''' </summary>
    Public Declare Function SetWindowLong Lib "user32" _
    Alias "SetWindowLongA" (ByVal hWnd As Integer, _
    ByVal nIndex As Integer, ByVal wNewWord As Integer) As Integer

    Public Declare Function GetWindowLong Lib "user32" _
    Alias "GetWindowLongA" (ByVal hWnd As Integer, _
    ByVal nIndex As Integer) As Integer

    Public Declare Function SetParent Lib "user32" (ByVal hWndChild As Integer, _
    ByVal hWndNewParent As Integer) As Integer

    '--- pass in a system metric and get the pixel size back
    Public Declare Function GetSystemMetrics Lib _
                     "user32" (ByVal nIndex As Integer) As Integer

End Module
