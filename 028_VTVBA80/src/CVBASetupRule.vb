Option Strict On

''' <summary>
''' A rule of an easy setup ("#Setups" then "Return condition", AppPath\VBA\Setups\Project\Name.txt):
''' True or False on each bar, built with the project's other rules (enuCompileSetups).
''' </summary>
Public Class CVBASetupRule
    Inherits CPlottableBase
    Implements ICompileNotification

    Public Delegate Function DelegateSetupRule() As Boolean()

    Private ReadOnly moScript As CVBAScript

    ''' <summary>The binding to the compiled rule (a colour chart rule runs it its own way).</summary>
    Friend ReadOnly Property Script() As CVBAScript
        Get
            Return moScript
        End Get
    End Property

    ''' <summary>sName is the rule's function name (its file name without extension).</summary>
    Public Sub New(ByVal sName As String)
        msName = sName
        moScript = New CVBAScript(sName, GetType(DelegateSetupRule), Type.EmptyTypes, GetType(Boolean()))
        moScript.Register(Me)
    End Sub

    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            Return moScript.Delegate IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' The rule on oDP's bar nRec; False also when it isn't built or fails.
    ''' </summary>
    Public Function Evaluate(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal oIndicators As CIndicatorLibBase) As Boolean
        Dim abResult() As Boolean = Nothing
        Dim delScript As DelegateSetupRule = CType(moScript.Delegate, DelegateSetupRule)
        If Not moScript.Run(enumVBAScriptType.enuSetups, oDP, oIndicators, _
                Sub() VTLanguage80._modMain._PushObjects(enumVBAScriptType.enuSetups, oDP, nRec, nRec, Nothing, Nothing, enuSignals.enuSignalsNone, -1, -1, 0, Nothing, Nothing), _
                Sub() abResult = delScript()) Then Return False
        Return abResult IsNot Nothing AndAlso nRec >= 0 AndAlso nRec < abResult.Length AndAlso abResult(nRec)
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
