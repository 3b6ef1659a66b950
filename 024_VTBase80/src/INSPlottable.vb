''' <summary>
''' Anything a chart plots from a plug-in (indicator, system, stop, pattern): its name and the
''' parameters it takes. CPlottableBase implements it.
''' </summary>
Public Interface INSPlottable
    ReadOnly Property Name() As String
    ReadOnly Property NumParameters() As Integer
    ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
    ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
End Interface
