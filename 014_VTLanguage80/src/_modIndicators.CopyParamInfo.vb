Option Explicit On

Partial Public Module _modIndicators

    ''' <summary>
    ''' A copy of a parameter list, so the list ParamsInfo keeps can't be changed through the
    ''' caller's array.
    ''' </summary>
    Private Function CopyParamInfo(ByVal atParam() As ParameterInfo) As ParameterInfo()
        If atParam Is Nothing Then Return Nothing
        Return CType(atParam.Clone, ParameterInfo())
    End Function

End Module
