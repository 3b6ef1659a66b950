''' <summary>
''' Holds one argument's name, type name, parameter name, original text and two flags; the three
''' constructors fill different subsets and leave the rest at default values.
''' </summary>
Friend Structure ArgumentsSet
	Public sArgumentName As String
	Public sArgumentType As String
	Public sParameterName As String
	Public sOriArgument As String
	Public bIsBar As Boolean
	Public bIsArray As Boolean

	''' <summary>
	''' The type becomes "Single", while sParameterName and sOriArgument stay Nothing instead of the
	''' empty strings the other constructors set.
	''' </summary>
	Public Sub New(sName As String)
		sArgumentName = sName
		sArgumentType = "Single"
	End Sub
	''' <summary>
	''' bIsArray stays False here.
	''' </summary>
	Public Sub New(sName As String, sType As String, bBar As Boolean)
		sArgumentName = sName
		sArgumentType = sType
		bIsBar = bBar
		sParameterName = ""
		sOriArgument = ""
	End Sub
	Public Sub New(sName As String, sType As String, bBar As Boolean, bArray As Boolean)
		sArgumentName = sName
		sArgumentType = sType
		bIsBar = bBar
		bIsArray = bArray
		sParameterName = ""
		sOriArgument = ""
	End Sub
End Structure
