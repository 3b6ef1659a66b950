' Defines which trade directions a test takes, as bit flags.
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
'--------------------------------------------------------------------------------------------------
<Global.System.Runtime.InteropServices.Guid("5777E39A-592F-46E5-AE3E-87260C3F4FD2")> Public Enum enuTradeTypes
    enuShorts = 1       ' //  00000001  Shorts only
    enuLongs = 2      ' //  00000010  Longs only
    ''' <summary>
    ''' Both is 3, the Or of the short bit 1 and the long bit 2, so an And test against either bit
    ''' also matches Both.
    ''' </summary>
    enuBoth = 3       ' //  000000011  Longs and shorts
End Enum
'--------------------------------------------------------------------------------------------------
