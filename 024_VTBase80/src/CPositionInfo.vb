''' <summary>
''' One leg of an open position as the option tools value it: what is held (the symbol, or the
''' option contract), how much, and the prices at entry.
''' </summary>
Public Class CPositionInfo
    ' The data pack an option leg is valued on (Nothing for a leg on the charted symbol itself).
    Private moDP As CNSDPBase
    Private mbOpen As Boolean

    Public Symbol As String
    Public Country As String
    Public Exchange As String
    Public SymbolType As enuSymbolType
    ' The option contract of an option leg.
    Public Contract As IOption
    ' Positive for a long leg, negative for a short one.
    Public Quantity As Single
    Public EntryPrice As Single
    Public StockPriceAtEntry As Single

    Public Sub New(ByVal oDP As CNSDPBase, ByVal bOpen As Boolean)
        moDP = oDP
        mbOpen = bOpen
    End Sub
End Class
