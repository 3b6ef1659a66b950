' TEMPORARY scaffolding to reach body errors
Public Class CSecurity
 Public Function AuthorizedARM3(n As VTBase80.enuSymbolType) As Boolean
 End Function
 Public Function AuthorizedARM3Stocks() As Boolean
 End Function
 Public Function AuthorizedARM3Futures() As Boolean
 End Function
 Public Function AuthorizedARM3Funds() As Boolean
 End Function
 Public Function AuthorizedMoneyZone2() As Boolean
 End Function
 Public Function AuthorizedPRO() As Boolean
 End Function
 Public Function AuthorizedRunAdvancedStrategies() As Boolean
 End Function
 Public Function AuthorizedSystem(n As Integer) As Boolean
 End Function
 Public Sub SystemsAuthorization(o As VTBase80.CLibraryBase, n As Integer, s As String)
 End Sub
End Class
