' Builds the option data for one underlying: four empty contract chains keyed case-insensitively,
' an empty history array, and expiration as the sort field with a re-sort flagged.
Option Strict Off
Option Explicit On

Partial Public Class COptionable

    ''' <summary>An underlying's option data, empty: no chain, no history.</summary>
    Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String)
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        ' Keys compare ordinally without regard to case, so a contract key that differs only in
        ' letter case finds the existing entry instead of adding a second one.
        moCallChain = New SortedList(Of String, VTBase80.IOptionContract)(StringComparer.OrdinalIgnoreCase)
        moPutChain = New SortedList(Of String, VTBase80.IOptionContract)(StringComparer.OrdinalIgnoreCase)
        moHistCallChain = New SortedList(Of String, VTBase80.IOptionContract)(StringComparer.OrdinalIgnoreCase)
        moHistPutChain = New SortedList(Of String, VTBase80.IOptionContract)(StringComparer.OrdinalIgnoreCase)
        matHistory = New VTBase80.TypeOptionableHistoryRecord() {}
        mnSortField = VTBase80.IOptionable.enuSortingField.Expiration
        mbResort = True
    End Sub

End Class
