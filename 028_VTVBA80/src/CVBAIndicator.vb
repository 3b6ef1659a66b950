Option Strict On

''' <summary>
''' An indicator written as a script (AppPath\VBA\Indicators\Name.txt): the voting engine lists it
''' as "VBAIndicator.Name" and computes it like a built-in indicator. Its parameters are the
''' script's "#Param Name, Default" lines; the script returns the indicator's value on each bar.
''' </summary>
Public Class CVBAIndicator
    Inherits CIndicatorBase
    Implements ICompileNotification

    Public Delegate Function DelegateIndicator(ByVal afParams() As Single) As Single()

    Private ReadOnly moScript As CVBAScript

    Public Sub New(ByVal sPath As String)
        msName = IO.Path.GetFileNameWithoutExtension(sPath)
        For Each tParam As KeyValuePair(Of String, Single) In CVBAScript.ReadParameters(sPath)
            AddParameter(tParam.Key, enuParamType.enuParamTypeFloat, tParam.Value)
        Next
        moScript = New CVBAScript(msName, GetType(DelegateIndicator), New Type() {GetType(Single())}, GetType(Single()))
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

    ''' <summary>
    ''' The script's values on the data pack's bars, the same for longs and shorts.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim afData() As Single = Nothing
        Dim afParams() As Single = CType(mafParamValue.Clone, Single())
        Dim delScript As DelegateIndicator = CType(moScript.Delegate, DelegateIndicator)
        If Not moScript.Run(enumVBAScriptType.enuIndicators, oDP, oIndicators, Nothing, Sub() afData = delScript(afParams)) Then Return False
        afLongIndicator = afData
        afShortIndicator = afData
        bSeperateArrays = False
        Return afData IsNot Nothing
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
