Option Strict Off
Option Explicit On
Imports VTBase80
Imports VTUtility80

Partial Public Class CSymbol

    ''' <summary>
    ''' A symbol object looks symbols up in the tables of the symbols database (goGlobals.gdbSymbols)
    ''' that the database holds: each symbol type's table (funds in two, A to L and M to Z).
    ''' Without a symbols database it finds none.
    ''' </summary>
    Public Sub New()
        Dim anTypes() As enuSymbolType = {enuSymbolType.Stock, enuSymbolType.Index, enuSymbolType.IndustryGroup, enuSymbolType.Fund, enuSymbolType.Fund, _
            enuSymbolType.FuturesRT, enuSymbolType.Commodity, enuSymbolType.Spread, enuSymbolType.Option}
        Dim asTables() As String = {"Stocks", "Indexes", "Industries", "Funds_AL", "Funds_MZ", "Futures", "Commodities", "AllSpreads", "Options"}
        Dim colTypes As New List(Of enuSymbolType)
        Dim colTables As New List(Of String)

        If goGlobals IsNot Nothing AndAlso goGlobals.gdbSymbols IsNot Nothing Then
            For i As Integer = 0 To asTables.Length - 1
                If DAOTableExists(goGlobals.gdbSymbols, asTables(i)) Then
                    colTypes.Add(anTypes(i))
                    colTables.Add(asTables(i))
                End If
            Next
        End If
        manSymbolTypes = colTypes.ToArray()
        masTables = colTables.ToArray()
        mnNumSymbolTypes = CShort(colTypes.Count)
    End Sub

End Class
