''' <summary>
''' A data pack: one symbol's bars at one periodicity. The Arr* members return the bar arrays,
''' which may hold more slots than NumRec; only the first NumRec are bars.
''' </summary>
Public MustInherit Class CNSDPBase
    Public MustOverride ReadOnly Property NumRec() As Integer
    Public MustOverride Function ArrOpen() As Single()
    Public MustOverride Function ArrHigh() As Single()
    Public MustOverride Function ArrLow() As Single()
    Public MustOverride Function ArrClose() As Single()
    Public MustOverride Function ArrVolume() As Single()
    Public MustOverride Function ArrDate() As Date()
    Public MustOverride ReadOnly Property SymbolType() As enuSymbolType
    Public MustOverride Function COTCmdtyData() As CCOTCommodityDataBase
    Public MustOverride Function SeasonalityData() As CSeasonalityBase
    Public MustOverride ReadOnly Property ATREx(ByVal nRec As Integer, ByVal lPeriods As Integer) As Single
End Class
