''' <summary>
''' A symbol other than the chart's that a trade plan step trades on (an option contract of the
''' charted underlyer): its keys and the factor that turns its price moves into money.
''' </summary>
Public Class CSymbolX
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public dblPriceFactor As Double

    ' sUnderlyer, dblTickSize, dblPointValue and nCurrency describe the contract further; nothing
    ' reads them back.
    Public Sub Initialize(ByVal sSymbol As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                          ByVal dblPriceFactor As Double, ByVal dblTickSize As Double, ByVal dblPointValue As Double, ByVal nCurrency As enuGlobalCurrencyIndicator)
        Me.sSymbol = sSymbol
        Me.sCountry = sCountry
        Me.sExchange = sExchange
        Me.nSymbolType = nSymbolType
        Me.dblPriceFactor = dblPriceFactor
    End Sub

    Public Function Clone() As CSymbolX
        Return CType(MemberwiseClone(), CSymbolX)
    End Function
End Class
