Option Strict On

''' <summary>
''' A rule of a chart template's colour chart ("#ColorCharts" then "Return condition",
''' AppPath\VBA\ColorCharts\Project\Name.txt): True or False on each bar, built with the project's
''' other rules (enuCompileColorCharts).
''' </summary>
Public Class CVBAColorChartRule
    Inherits CVBASetupRule

    ''' <summary>sName is the rule's function name (its file name without extension).</summary>
    Public Sub New(ByVal sName As String)
        MyBase.New(sName)
    End Sub

    ''' <summary>
    ''' The rule on every bar of oDP; Nothing when it isn't built or fails.
    ''' </summary>
    Public Function EvaluateAll(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase) As Boolean()
        Dim abResult() As Boolean = Nothing
        If Not Script.Run(enumVBAScriptType.enuColorCharts, oDP, oIndicators, Nothing, Sub() abResult = CType(Script.Delegate, DelegateSetupRule)()) Then Return Nothing
        Return abResult
    End Function

End Class
