Option Strict On

''' <summary>
''' The form of the scripts that give True or False on each bar (a strategy's boolean rule, a
''' filter, a color chart, trade plan, setup or trade scope rule).
''' </summary>
Public Class CVBAFuncBool
    Implements ICompileNotification, IDisposable

    Public Delegate Function DelegateFuncBool() As Boolean()

    Private ReadOnly moScript As CVBAScript

    ''' <summary>The compiled script function sName (bound again after each build).</summary>
    Public Sub New(ByVal sName As String)
        moScript = New CVBAScript(sName, GetType(DelegateFuncBool), Type.EmptyTypes, GetType(Boolean()))
        moScript.Register(Me)
    End Sub

    ''' <summary>The script's value on each of oDP's bars; False when it isn't built or fails.</summary>
    Public Function GetBoolData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef abData() As Boolean) As Boolean
        Dim abResult() As Boolean = Nothing
        Dim delScript As DelegateFuncBool = CType(moScript.Delegate, DelegateFuncBool)
        If Not moScript.Run(enumVBAScriptType.enuBoolFunc, oDP, oIndicators, Nothing, Sub() abResult = delScript()) Then Return False
        abData = abResult
        Return abResult IsNot Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        moScript.Unregister(Me)
    End Sub

    Private Function Key() As String Implements ICompileNotification.Key
        Return moScript.Key
    End Function

    Private Function StackTrace() As String Implements ICompileNotification.StackTrace
        Return moScript.StackTrace
    End Function

    Private Sub UpdateDelegate(ByVal nCompileType As enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
        moScript.Bind()
    End Sub

    Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sProcDeclaration As String, ByRef sParamID As String, ByRef oReturnType As Type, ByRef sPlotFlag As String)
        sProcDeclaration = "Public Overloads Function " & sFileName & "() As Boolean()"
        sParamID = ""
        oReturnType = GetType(Boolean())
        sPlotFlag = ""
    End Sub

End Class
