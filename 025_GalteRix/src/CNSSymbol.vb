Option Strict Off
Option Explicit On

''' <summary>
''' A symbol of a list or custom group: symbol, country, exchange and type. Key identifies it in
''' a group.
''' </summary>
Public Class CNSSymbol

    Private msSymbol As String = ""
    Private msCountry As String = ""
    Private msExchange As String = ""
    Private mnSymbolType As enuSymbolType

    Public Sub New()
    End Sub

    Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        Initialize(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    Public Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        msSymbol = If(sSymbol, "").Trim
        msCountry = If(sCountry, "").Trim
        msExchange = If(sExchange, "").Trim
        mnSymbolType = nSymbolType
    End Sub

    Public ReadOnly Property Symbol() As String
        Get
            Return msSymbol
        End Get
    End Property

    Public ReadOnly Property Country() As String
        Get
            Return msCountry
        End Get
    End Property

    Public ReadOnly Property Exchange() As String
        Get
            Return msExchange
        End Get
    End Property

    Public ReadOnly Property SymbolType() As enuSymbolType
        Get
            Return mnSymbolType
        End Get
    End Property

    ''' <summary>SYMBOL:COUNTRY:EXCHANGE, upper case, so a symbol is in a group once.</summary>
    Public ReadOnly Property Key() As String
        Get
            Return (msSymbol & ":" & msCountry & ":" & msExchange).ToUpperInvariant()
        End Get
    End Property

    ''' <summary>
    ''' The type a symbol's form gives it: $ starts an index, / a futures contract, MG and digits an
    ''' industry group, five letters ending in X a mutual fund; anything else is a stock.
    ''' </summary>
    Public Shared Function TypeFromSymbol(ByVal sSymbol As String) As enuSymbolType
        If sSymbol Is Nothing OrElse sSymbol.Length = 0 Then Return enuSymbolType.enuSymbolTypeStock
        If sSymbol.StartsWith("$") Then Return enuSymbolType.enuSymbolTypeIndex
        If sSymbol.StartsWith("/") Then Return enuSymbolType.enuSymbolTypeFuture
        If IsMGSymbol(sSymbol) Then Return enuSymbolType.enuSymbolTypeGroup
        If sSymbol.Length = 5 AndAlso sSymbol.EndsWith("X", StringComparison.OrdinalIgnoreCase) AndAlso sSymbol.All(AddressOf Char.IsLetter) Then Return enuSymbolType.enuSymbolTypeFund
        Return enuSymbolType.enuSymbolTypeStock
    End Function

End Class
