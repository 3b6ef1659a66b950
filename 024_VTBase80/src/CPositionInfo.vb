''' <summary>
''' One leg of a position: the stock or option contract held, how many (negative when short) and
''' the price paid for each.
''' </summary>
Public Class CPositionInfo
    Public Property SymbolType As enuSymbolType
    Public Property Contract As IOption
    Public Property Quantity As Integer
    Public Property EntryPrice As Single
End Class
