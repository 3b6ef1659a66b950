''' <summary>
''' Holds a trend line's slope and intercept along with integer start, broken, stop and validity
''' fields.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("694C3650-6C34-4D79-A4AD-B9E26F5016C9")> Public Structure tTrendLine
    Dim fSlope As Single
    Dim fIntercept As Single
    Dim nStart As Integer
    Dim nBroken As Integer
    Dim nStop As Integer
    Dim nStopValid As Integer
    Dim nValid As Integer
End Structure
