''' <summary>
''' A marker interface with no members, so implementing it requires nothing.
''' </summary>
Public Interface INSIndicatorLib
End Interface
