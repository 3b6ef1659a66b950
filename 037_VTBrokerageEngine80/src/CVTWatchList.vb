Imports VTBase80

''' <summary>
''' One symbol of the watch list.
''' </summary>
Public Class CVTWatchList

    Private mtSymbolInfo As tSymbol

    Public Property SymbolInfo() As tSymbol
        Get
            Return mtSymbolInfo
        End Get
        Set(ByVal tValue As tSymbol)
            mtSymbolInfo = tValue
        End Set
    End Property

End Class
