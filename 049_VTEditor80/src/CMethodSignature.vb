Namespace Global.Editor

  ''' <summary>
  ''' One form of a script language function: its name, parameter types and return type.
  ''' </summary>
  Public Class CMethodSignature
    Public ReadOnly Name As String
    Public ReadOnly ParamTypes() As Type
    Public ReadOnly ReturnType As Type

    Public Sub New(ByVal oMethod As Reflection.MethodInfo)
      Name = oMethod.Name
      ParamTypes = oMethod.GetParameters.Select(Function(p) p.ParameterType).ToArray
      ReturnType = oMethod.ReturnType
    End Sub
  End Class

End Namespace
