''' <summary>
''' The outcome of one parse: bOK is False when the script has errors, and sErrorMsg then holds
''' one line for each, "Line: n; description", n being the script's own line.
''' </summary>
Public Class CParseStatus
    Public bOK As Boolean = True
    Public sErrorMsg As String = ""

    Friend Sub AddError(ByVal nLine As Integer, ByVal sDescription As String)
        bOK = False
        sErrorMsg = sErrorMsg & "Line: " & nLine & "; " & sDescription & vbCrLf
    End Sub
End Class
