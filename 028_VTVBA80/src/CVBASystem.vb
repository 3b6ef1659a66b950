Option Strict On

''' <summary>
''' A trading system written as a script (AppPath\VBA\Systems\Name.txt), listed by the voting
''' engine as "VBASystem.Name". The script returns the signal (enuSignals) it gives on each bar, 0
''' for none; its parameters are its "#Param Name, Default" lines.
''' </summary>
Public Class CVBASystem
    Inherits CSystemBase
    Implements ICompileNotification

    Public Delegate Function DelegateSystem(ByVal afParams() As Single) As Single()

    Private ReadOnly moScript As CVBAScript

    Public Sub New(ByVal sPath As String)
        msName = IO.Path.GetFileNameWithoutExtension(sPath)
        For Each tParam As KeyValuePair(Of String, Single) In CVBAScript.ReadParameters(sPath)
            AddParameter(tParam.Key, enuParamType.enuParamTypeFloat, tParam.Value)
        Next
        moScript = New CVBAScript(msName, GetType(DelegateSystem), New Type() {GetType(Single())}, GetType(Single()))
        moScript.Register(Me)
    End Sub

    Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sProcDeclaration As String, ByRef sParamID As String, ByRef oReturnType As Type, ByRef sPlotFlag As String)
        sProcDeclaration = "Public Overloads Function " & sFileName & "(ByVal ParamArray Params() As Single) As Single()"
        sParamID = "Params"
        oReturnType = GetType(Single())
        sPlotFlag = ""
    End Sub

    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            Return moScript.Delegate IsNot Nothing
        End Get
    End Property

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
