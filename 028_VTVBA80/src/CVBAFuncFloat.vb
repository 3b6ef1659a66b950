Option Strict On

''' <summary>
''' A script that gives a number on each bar (a strategy's float rule, a trade plan's position
''' size, a list's sort value): "#Float" then statements ending in "Return value".
''' </summary>
Public Class CVBAFuncFloat
    Inherits CPlottableBase
    Implements ICompileNotification

    Public Delegate Function DelegateFuncFloat() As Single()

    Private ReadOnly moScript As CVBAScript

    ''' <summary>sName is the script's function name (its file name without extension).</summary>
    Public Sub New(ByVal sName As String)
        msName = sName
        moScript = New CVBAScript(sName, GetType(DelegateFuncFloat), Type.EmptyTypes, GetType(Single()))
        moScript.Register(Me)
    End Sub

    Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sProcDeclaration As String, ByRef sParamID As String, ByRef oReturnType As Type, ByRef sPlotFlag As String)
        sProcDeclaration = "Public Overloads Function " & sFileName & "() As Single()"
        sParamID = ""
        oReturnType = GetType(Single())
        sPlotFlag = ""
    End Sub

    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            Return moScript.Delegate IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' The script's value on each of the data pack's bars; False when it isn't built or fails.
    ''' </summary>
    Public Function GetFloatData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afData() As Single) As Boolean
        Dim afResult() As Single = Nothing
        Dim delScript As DelegateFuncFloat = CType(moScript.Delegate, DelegateFuncFloat)
        If Not moScript.Run(enumVBAScriptType.enuStrategyFloat, oDP, oIndicators, Nothing, Sub() afResult = delScript()) Then Return False
        afData = afResult
        Return afResult IsNot Nothing
    End Function

    Public Overrides Sub Dispose()
        moScript.Unregister(Me)
        MyBase.Dispose()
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

End Class
