''' <summary>
''' A symbol's price series at one periodicity: bar values by record number, the symbol and its
''' market, and the related series of other periodicities or symbols.
''' </summary>
Public MustInherit Class CNSDPBase
    Public MustOverride ReadOnly Property Symbol() As String
    Public MustOverride ReadOnly Property Country() As String
    Public MustOverride ReadOnly Property Exchange() As String
    Public MustOverride ReadOnly Property SymbolType() As enuSymbolType
    Public MustOverride ReadOnly Property Periodicity() As enuPeriodicity
    Public MustOverride ReadOnly Property Compression() As Short
    Public MustOverride ReadOnly Property TickSize() As Double
    Public MustOverride ReadOnly Property NumRec() As Integer
    Public MustOverride ReadOnly Property [Date](ByVal nRec As Integer) As Date
    Public MustOverride ReadOnly Property Open(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property High(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property Low(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property Close(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property ATR(ByVal nRec As Integer) As Single
    Public MustOverride Property OptionData() As IOptionable
    Public MustOverride Function FindRecordByDate(ByVal dDate As Date) As Integer
    Public MustOverride Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
    Public MustOverride Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
End Class
