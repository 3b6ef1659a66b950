Option Strict On

''' <summary>
''' A scan's technical formula ("#TechnicalFormula" then "Return condition"): True or False for a
''' symbol, the condition on the last bar of the range it is run on.
''' </summary>
Public Class CVBATechnicalFormula
    Inherits CPlottableBase
    Implements ICompileNotification

    Public Delegate Function DelegateTechnicalFormula() As Boolean

    Private ReadOnly moScript As CVBAScript

    ''' <summary>sName is the formula's function name (its file name without extension).</summary>
    Public Sub New(ByVal sName As String)
        msName = sName
        moScript = New CVBAScript(sName, GetType(DelegateTechnicalFormula), Type.EmptyTypes, GetType(Boolean))
        moScript.Register(Me)
    End Sub

    Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sProcDeclaration As String, ByRef sParamID As String, ByRef oReturnType As Type)
        sProcDeclaration = "Public Overloads Function " & sFileName & "() As Boolean"
        sParamID = ""
        oReturnType = GetType(Boolean)
    End Sub

    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            Return moScript.Delegate IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' The formula on oDP's bars nStartRec to nEndRec; False also when it isn't built or fails.
    ''' </summary>
    Public Function Evaluate(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oIndicators As CIndicatorLibBase, ByVal oSignals As CSignalsBase) As Boolean
        Dim bResult As Boolean
        Dim delScript As DelegateTechnicalFormula = CType(moScript.Delegate, DelegateTechnicalFormula)
        If Not moScript.Run(enumVBAScriptType.enuTechnicalFormula, oDP, oIndicators, _
                Sub() VTLanguage80._modMain._PushObjects(enumVBAScriptType.enuTechnicalFormula, oDP, nStartRec, nEndRec, Nothing, oSignals, enuSignals.enuSignalsNone, -1, -1, 0, Nothing, Nothing), _
                Sub() bResult = delScript()) Then Return False
        Return bResult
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
