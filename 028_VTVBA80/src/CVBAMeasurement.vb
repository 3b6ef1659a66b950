Option Strict On

''' <summary>
''' The form of the measurement scripts (AppPath\VBA\Measurements): one number over the data
''' pack's bars, the value the script returns on the last.
''' </summary>
Public Class CVBAMeasurement

    Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sProcDeclaration As String, ByRef sParamID As String, ByRef oReturnType As Type)
        sProcDeclaration = "Public Overloads Function " & sFileName & "() As Single"
        sParamID = ""
        oReturnType = GetType(Single)
    End Sub

End Class
