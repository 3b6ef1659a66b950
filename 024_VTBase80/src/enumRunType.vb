' Distinguishes a partial run from a full run.
Imports VB = Microsoft.VisualBasic

'--------------------------------------------------------------------------------------------------
<Global.System.Runtime.InteropServices.Guid("8593B017-4BC2-40A4-BFC6-1570B6BD3155")> Public Enum enumRunType
    ''' <summary>
    ''' Values start at 1, so a zero value is neither a partial nor a full run.
    ''' </summary>
    enuPartialRun = 1
    enuFullRun = 2
End Enum
'--------------------------------------------------------------------------------------------------
