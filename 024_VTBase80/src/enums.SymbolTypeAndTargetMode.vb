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
    ' The names the process library (020) uses for these values:
    Equity = enuSymbolTypeStock
    otdsymStock = enuSymbolTypeStock
    NMFStock = enuSymbolTypeStock
    CashIndex = enuSymbolTypeIndex
    IndustryGroup = enuSymbolTypeGroup
    Cmdty = enuSymbolTypeCommodity
    FuturesRT = enuSymbolTypeFuture
    enuSymbol_Futures = enuSymbolTypeFuture
    CmdtSpread = enuSymbolTypeFutureSpread
    Spread = enuSymbolTypeStockSpread
    stSpread = enuSymbolTypeStockSpread
    CustomGroup = enuSymbolTypeComposite
    MultiSymbol = enuSymbolTypeComposite
    TransIndex = enuSymbolTypeComposite
    stComposite = enuSymbolTypeComposite
    sym_MetaSymbol = enuSymbolTypeComposite
    enuSymbol_NOptions = enuSymbolTypeOption
    otdsymForex = enuSymbolTypeForex
    enuSymbol_FXSpot = enuSymbolTypeForex
    Unknown = 0
    ' Types of their own: the continuous futures contract, interest rate swaps, an internal symbol of
    ' the genetic optimizer, a strategy, binary options and the pair trader.
    FutCont = 20
    enuSymbol_FuturesContinuous = FutCont
    IRSwap = 21
    GaAInternal = 22
    Strategy = 23
    binary_option = 24
    stPairTrader = 25
    ' The same members under the names the paper client uses.
    Options = enuSymbolTypeOption
    symtStock = enuSymbolTypeStock
    ' The same members under the names the MB Trading client uses.
    EquityOption = enuSymbolTypeOption
    FuturesOption = eSymbolTypeFuturesOption
    ForexCrossRate = enuSymbolTypeForex
    ' The same members under the names the GXTrader (Transcend) client uses.
    enuStock = enuSymbolTypeStock
    enuOption = enuSymbolTypeOption
    enuFuture = enuSymbolTypeFuture
    enuFXSpot = enuSymbolTypeForex
    enuMutualFund = enuSymbolTypeFund
    ' The same members under the names the data library (GalteRix) uses.
    enuTypeUndefined = 0
    enuStocks = enuSymbolTypeStock
    enuSymbolStock = enuSymbolTypeStock
    gcnType_Stock = enuSymbolTypeStock
    knSymbolStock = enuSymbolTypeStock
    en_US = enuSymbolTypeStock
    enuIndex = enuSymbolTypeIndex
    enuSector = enuSymbolTypeGroup
    knSymbolIndGroup = enuSymbolTypeGroup
    enuFutures = enuSymbolTypeFuture
    enuMutualFunds = enuSymbolTypeFund
    enuSymbolFund = enuSymbolTypeFund
    enuOptions = enuSymbolTypeOptionableEquity
    enuSymbolTypeOptions = enuSymbolTypeOptionableEquity
    enuSymbolTypeOptionable = enuSymbolTypeOptionableEquity
    enuSymbolTypeOptionableV2 = enuSymbolTypeOptionableEquityV2
    enuSymbolOptionableV2 = enuSymbolTypeOptionableEquityV2
    ' The names the voting engine (018) uses for these values:
    stCommodity = enuSymbolTypeCommodity
    stIndex = enuSymbolTypeIndex
    stFuture = enuSymbolTypeFuture
    stFutureOption = eSymbolTypeFuturesOption
    stForex = enuSymbolTypeForex
    CURRENCY_SPOT = enuSymbolTypeForex
    ' Values of their own after the last one above: a pair trader's relationship, and series that are not traded.
    Relationship = 16
    CORREL2 = Relationship
    CACHE = 17
    BARRONS = 18
    ECONOMIC = 19
    INDICATOR = 20
    nsyPRICELEVEL = 21
    GSPCPeriod = 22
End Enum


<Global.System.Runtime.InteropServices.Guid("06441BDB-1F68-4326-A869-78DF878C7B9E")> Public Enum enuTargetMode
    ''' <summary>
    ''' enuNone is 0, the value of a zero-initialised field.
    ''' </summary>
    enuNone
    enuLong
    enuShort
    enuAuto
    ' The names the chart core (039) uses for these values:
    eNone = enuNone
End Enum
