Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80

Partial Public Class CStrategyManager

    ''' <summary>
    ''' The class interface that COM clients of the strategy manager see: the strategy list and
    ''' its enabled flags. Declared here, since the class implements it by name.
    ''' </summary>
    <Guid("D550C216-17AB-4E36-8B5A-AB3D7C07244E")>
    Public Interface _CStrategyManager
        Sub Reset()
        Function NumStrategies() As Integer
        Function Strategy(ByVal nIndex As Integer) As String
        Function IsStrategyEnabled(ByVal sStrategy As String) As Boolean
        Sub EnableStrategy(ByVal sStrategy As String)
        Sub DisableStrategy(ByVal sStrategy As String)
        Function StrategyLoaded(ByVal sStrategy As String) As Boolean
        Function GetStrategyByUniqueId(ByVal sUniqueId As String) As CStrategyBlockBase
    End Interface

End Class
