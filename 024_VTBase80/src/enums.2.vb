<Global.System.Runtime.InteropServices.Guid("223B65EC-7235-4E97-969E-28C9EBADA8B3")> Public Enum enuSymbolType
    ''' <summary>
    ''' Stock starts at 1, so 0 is unassigned and a zero-initialised field matches no symbol type.
    ''' </summary>
    enuSymbolTypeInvalid = -1
    enuSymbolTypeStock = 1
    enuSymbolTypeGroup
    enuSymbolTypeIndex
    enuSymbolTypeStockSpread
    enuSymbolTypeCommodity
    enuSymbolTypeFuture
    enuSymbolTypeFutureSpread
    enuSymbolTypeFund
    enuSymbolTypeComposite
    enuSymbolTypeOption
    enuSymbolTypeForex
    enuSymbolTypeForexBase
    enuSymbolTypeOptionableEquity
    enuSymbolTypeOptionableEquityV2
    ' The names the other parts use for these values:
    SYMBOLTYPE_STOCKS = enuSymbolTypeStock
    SYMBOLTYPE_INDEXES = enuSymbolTypeIndex
    ' The same members under the names the order helpers use.
    EQ = enuSymbolTypeStock
    OP = enuSymbolTypeOption
    CX = enuSymbolTypeCommodity
    IX = enuSymbolTypeIndex
    FU = enuSymbolTypeFuture
    FX = enuSymbolTypeForex
    BC = enuSymbolTypeComposite
    BD = enuSymbolTypeFund
    [Option] = enuSymbolTypeOption
    ' The same members under the names the brokerage engine uses.
    Invalid = enuSymbolTypeInvalid
    Stock = enuSymbolTypeStock
    Group = enuSymbolTypeGroup
    Index = enuSymbolTypeIndex
    StockSpread = enuSymbolTypeStockSpread
    Commodity = enuSymbolTypeCommodity
    Future = enuSymbolTypeFuture
    FutureSpread = enuSymbolTypeFutureSpread
    Fund = enuSymbolTypeFund
    Composite = enuSymbolTypeComposite
    Forex = enuSymbolTypeForex
    Futures = enuSymbolTypeFuture
    enFutures = enuSymbolTypeFuture
    Stocks = enuSymbolTypeStock
    Funds2 = enuSymbolTypeGroup
    Funds3 = enuSymbolTypeIndex
    Spot = enuSymbolTypeFund
    Cash = enuSymbolTypeCommodity
    ShortInterest = enuSymbolTypeStockSpread
    Currency = enuSymbolTypeForexBase
    ' An option on a future: a value of its own after the last one above.
    eSymbolTypeFuturesOption = 15
    Other = enuSymbolTypeOption
    Composite1 = enuSymbolTypeComposite
    Composite2 = enuSymbolTypeOptionableEquity
End Enum


<Global.System.Runtime.InteropServices.Guid("06441BDB-1F68-4326-A869-78DF878C7B9E")> Public Enum enuTargetMode
    ''' <summary>
    ''' enuNone is 0, the value of a zero-initialised field.
    ''' </summary>
    enuNone
    enuLong
    enuShort
    enuAuto
End Enum
