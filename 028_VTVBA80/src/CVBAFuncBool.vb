Option Strict On

''' <summary>
''' The form of the scripts that give True or False on each bar (a strategy's boolean rule, a
''' filter, a color chart, trade plan, setup or trade scope rule).
''' </summary>
Public Class CVBAFuncBool

    Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sProcDeclaration As String, ByRef sParamID As String, ByRef oReturnType As Type, ByRef sPlotFlag As String)
        sProcDeclaration = "Public Overloads Function " & sFileName & "() As Boolean()"
        sParamID = ""
        oReturnType = GetType(Boolean())
        sPlotFlag = ""
    End Sub

End Class
