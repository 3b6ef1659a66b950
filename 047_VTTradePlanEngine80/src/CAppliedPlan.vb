''' <summary>
''' A trade plan applied to an account's position in a symbol (what the client's plan list
''' holds), with the day it was applied.
''' </summary>
Friend Class CAppliedPlan

    Friend ReadOnly AccountName As String
    Friend ReadOnly Symbol As String
    Friend ReadOnly Country As String
    Friend ReadOnly Exchange As String
    Friend ReadOnly SymbolType As enuSymbolType
    Friend ReadOnly Plan As CTradePlan
    Friend ReadOnly DateApplied As Date = Today

    Friend Sub New(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oPlan As CTradePlan)
        AccountName = sAccountName
        Symbol = sSymbol
        Country = sCountry
        Exchange = sExchange
        SymbolType = nSymbolType
        Plan = oPlan
    End Sub

    ''' <summary>
    ''' True for the symbol's position in the account (any account when sAccountName is Nothing);
    ''' a country or exchange left empty fits any.
    ''' </summary>
    Friend Function IsFor(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
        Return (sAccountName Is Nothing OrElse sAccountName = AccountName) AndAlso String.Equals(sSymbol, Symbol, StringComparison.OrdinalIgnoreCase) AndAlso
            Fits(sCountry, Country) AndAlso Fits(sExchange, Exchange) AndAlso nSymbolType = SymbolType
    End Function

    Private Shared Function Fits(ByVal sGiven As String, ByVal sOwn As String) As Boolean
        Return String.IsNullOrEmpty(sGiven) OrElse String.IsNullOrEmpty(sOwn) OrElse String.Equals(sGiven, sOwn, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
