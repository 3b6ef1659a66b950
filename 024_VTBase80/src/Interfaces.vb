' Declares the contracts shared by the option, order, notification and data-download parts of the
' program. IOptionable holds chains of IOptionContract, each pointing at the IOption that
' identifies it, and IOrder and IOrderClassInfo reuse IOption for option legs. The option,
' settings, search and order contracts pair ToBinary with FromBinary so an object can be written
' to a stream and rebuilt, and several pair Clone with CopyProperties. Collections, history lists
' and event sinks all hand IOrder instances around, and downloaders return the same chain type
' that IOptionable exposes. All interfaces but IOption and IOrderClassInfo carry a fixed Guid, and
' the alias members in the enumerations map many names onto one set of numbers.
Option Strict On

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.IO.File

''' <summary>
''' Inheriting IComparable lets arrays of IOption, such as the values LoadHistChain receives, be
''' ordered by the framework's sort routines through the implementation's CompareTo.
''' </summary>
Public Interface IOption

    Inherits IComparable

    ''' <summary>
    ''' Clone yields a new object while CopyProperties overwrites an existing one in place; a
    ''' property added to this contract has to reach both, and ToBinary and FromBinary, to survive
    ''' copies and stream round trips.
    ''' </summary>
    Function Clone() As IOption

    Sub CopyProperties(ByVal oSource As IOption)

    ''' <summary>
    ''' BinaryWriter writes raw values with no field names or markers, so FromBinary must read
    ''' exactly the fields ToBinary wrote, in the same order and with the same types; one mismatch
    ''' shifts every later read in the stream.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)

    Sub FromBinary(ByVal oReader As BinaryReader)

    Property Symbol() As String

    Property OldSymbol() As String

    Property UnderlyingSymbol() As String

    ''' <summary>
    ''' Brackets let a VB keyword serve as a member name; the same holds for [Date] below.
    ''' </summary>
    Property [Call]() As Boolean

    Property StrikePrice() As Single

    Property ExpirationDate() As Date

    Property Unit() As Integer

    Property IsFromRealChain() As Boolean

    Property Type() As enuOptionType

    ''' <summary>
    ''' These three flags have no setters, so callers can only read them and the implementation
    ''' alone decides their values.
    ''' </summary>
    ReadOnly Property IsRegular() As Boolean

    ReadOnly Property IsWeekly() As Boolean

    ReadOnly Property IsQuarterly() As Boolean

End Interface

''' <summary>
''' Quotes and greeks are all read-only Single values. The Hist members take a data provider and a
''' record number on every call, so a contract holds no history position of its own.
''' </summary>
<Guid("23255E8F-95D6-47D8-9C65-7EF545048850")> _
Public Interface IOptionContract

    ''' <summary>
    ''' The only writable member: a caller can swap which IOption the quotes describe, but cannot
    ''' set the quotes themselves.
    ''' </summary>
    Property Contract() As IOption

    ReadOnly Property Bid() As Single

    ReadOnly Property Ask() As Single

    ReadOnly Property Open() As Single

    ReadOnly Property High() As Single

    ReadOnly Property Low() As Single

    ReadOnly Property Last() As Single

    ReadOnly Property PrevClose() As Single

    ReadOnly Property Change() As Single

    ReadOnly Property ChangePct() As Single

    ReadOnly Property Volume() As Single

    ReadOnly Property PrevVolume() As Single

    ReadOnly Property OpenInterest() As Single

    ReadOnly Property IV() As Single

    ReadOnly Property Delta() As Single

    ReadOnly Property Theta() As Single

    ReadOnly Property Vega() As Single

    ReadOnly Property Gamma() As Single

    ReadOnly Property [Date]() As Date

    ''' <summary>
    ''' As the default property, for a contract c the call c(oDp, 5) means c.HistClose(oDp, 5); the
    ''' other Hist members share the same two arguments and must be named.
    ''' </summary>
    Default ReadOnly Property HistClose(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ReadOnly Property HistOpen(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ReadOnly Property HistHigh(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ReadOnly Property HistLow(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ReadOnly Property HistIV(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ReadOnly Property HistInterest(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ReadOnly Property HistDelta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ReadOnly Property HistGamma(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ReadOnly Property HistTheta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

End Interface

''' <summary>
''' Settings persist two ways, as a binary stream and through Load and Save with a path and table
''' name. The interface links neither route to the other.
''' </summary>
<Guid("18B57BFA-FA23-47b0-A956-0226321AB78C")> _
Public Interface IOptionFinderSettings

    Sub ToBinary(ByVal oWriter As BinaryWriter)

    Sub FromBinary(ByVal oReader As BinaryReader)

    Function Clone() As IOptionFinderSettings

    ''' <summary>
    ''' This CompareTo takes the settings type, not Object, and the interface does not inherit
    ''' IComparable, so framework sorting never calls it; callers invoke it directly.
    ''' </summary>
    Function CompareTo(ByVal oSettings As IOptionFinderSettings) As Integer

    Sub Load(ByVal sPath As String, ByVal sTableName As String)

    Sub Save(ByVal sPath As String, ByVal sTableName As String)

    Property TargetType() As enuOptionTargetType

    ''' <summary>
    ''' Every point, range and double-range target is a String rather than a number, so any
    ''' conversion to prices, times or losses is left to the implementation or its callers.
    ''' </summary>
    Property PointPrice() As String

    Property PointTime() As String

    Property PointLoss() As String

    Property RangePrice1() As String

    Property RangeTime1() As String

    Property RangePrice2() As String

    Property RangeTime2() As String

    Property RangeLoss1() As String

    Property RangeLoss2() As String

    Property DoubleRangePrice1() As String

    Property DoubleRangeTime1() As String

    Property DoubleRangePrice2() As String

    Property DoubleRangeTime2() As String

    Property DoubleRangePrice3() As String

    Property DoubleRangePrice4() As String

    Property ApplyFilters() As Boolean

    Property RunAllPlans() As Boolean

    Property RiskFixedLoss() As Boolean

    Property CurveLabelsPercent() As Boolean

    Property CurveLabelsPoints() As Boolean

    Property CurveLabelsTotalGain() As Boolean

    ''' <summary>
    ''' Filters come as Min/Max pairs. Margin and the loss amounts use Double, while price, volume,
    ''' spread, IV and gain bounds use Single.
    ''' </summary>
    Property MarginMin() As Double

    Property MarginMax() As Double

    Property PriceMin() As Single

    Property PriceMax() As Single

    Property VolumeMin() As Single

    Property VolumeMax() As Single

    Property BidAskSpreadMin() As Single

    Property BidAskSpreadMax() As Single

    Property IVMin() As Single

    Property IVMax() As Single

    Property GainUnitMin() As Single

    Property GainUnitMax() As Single

    Property GainTotalValueMin() As Single

    Property GainTotalValueMax() As Single

    Property LossAmount() As Double

    Property AdjustedLossAmount1() As Double

    Property AdjustedLossAmount2() As Double

    Property IVMultiplier() As Single

    Property CalcMarginMax() As Double

    Property CalcRiskMax() As Double

    Property MaxPriceAtExpiration() As Single

    Property OptionFinderDirection() As enuOptionFinderDirection

    ''' <summary>
    ''' Nested in the interface, this enum is named from outside as
    ''' IOptionFinderSettings.enuOptionFinderDirection; its values run from enuBullish (0) to
    ''' enuNeutralBearish (4).
    ''' </summary>
    <Guid("A9BEBF80-2B11-4d3f-B80C-09D19B7FA094")> _
    Enum enuOptionFinderDirection
        enuBullish
        enuBearish
        enuNeutral
        enuNeutralBullish
        enuNeutralBearish
    End Enum

    <Guid("7F48AF8D-C998-4e7d-AB5F-B1B86F5B8041")> _
    Enum enuOptionTargetType
        enuPoint
        enuRange
        enuDoubleRange
        enuExpiration
    End Enum

    ''' <summary>
    ''' Dirty has no setter, so only the implementation can raise or clear it.
    ''' </summary>
    ReadOnly Property Dirty() As Boolean

End Interface

''' <summary>
''' Pairs four leg numbers with a comparison operator. Like the other search parts, it carries its
''' own binary pair and a typed CompareTo.
''' </summary>
<Guid("BE47304B-4333-4aea-8C36-74AFE25664C2")> _
Public Interface IOptionSearchEquivalency

    Sub ToBinary(ByVal oWriter As BinaryWriter)

    Sub FromBinary(ByVal oReader As BinaryReader)

    Function CompareTo(ByVal oEquivalency As IOptionSearchEquivalency) As Integer

    Property LegA1() As Integer

    Property LegA2() As Integer

    Property LegB1() As Integer

    Property LegB2() As Integer

    Property LegOperator() As enuLegOperator

    ''' <summary>
    ''' The operators run in ascending strictness from enuLess (0) through enuEqual (2) to
    ''' enuGreater (4); stored values depend on that numbering.
    ''' </summary>
    <Guid("8FDD7AB6-FDF1-438a-B0EC-AC1FA9EBFD07")> _
    Enum enuLegOperator

        enuLess
        enuLessOrEqual
        enuEqual
        enuGreaterOrEqual
        enuGreater

    End Enum

End Interface

''' <summary>
''' Holds minimum and maximum distances between two legs, in both strike and expiration, all as
''' Integer.
''' </summary>
<Guid("572A1D3C-E08A-4018-8D04-7675B6911C1E")> _
Public Interface IOptionSearchDistance

    Sub ToBinary(ByVal oWriter As BinaryWriter)

    Sub FromBinary(ByVal oReader As BinaryReader)

    Function CompareTo(ByVal oDistance As IOptionSearchDistance) As Integer

    Property Leg1() As Integer

    Property Leg2() As Integer

    Property MinStrikeDistance() As Integer

    Property MinExpirationDistance() As Integer

    Property MaxStrikeDistance() As Integer

    Property MaxExpirationDistance() As Integer

End Interface

''' <summary>
''' The settings own two lists, equivalencies and distances, that are replaced through the Update
''' methods and read through read-only properties.
''' </summary>
<Guid("1DA1001B-5FFA-4c42-84B3-F859EED16AF1")> _
Public Interface IOptionSearchSettings

    Sub ToBinary(ByVal oWriter As BinaryWriter)

    Sub FromBinary(ByVal oReader As BinaryReader)

    Function Clone() As IOptionSearchSettings

    Function CompareTo(ByVal oSettings As IOptionSearchSettings) As Integer

    ''' <summary>
    ''' Takes a whole list, so an implementation that keeps the caller's list rather than a copy
    ''' would share it with that caller.
    ''' </summary>
    Sub UpdateEquivalencies(ByVal listEquivalencies As List(Of IOptionSearchEquivalency))

    Sub UpdateDistances(ByVal listDistances As List(Of IOptionSearchDistance))

    ReadOnly Property Dirty() As Boolean

    Property SearchOptionSpace() As Boolean

    Property SearchObjective() As enuOptionSearchObjective

    Property Highest() As Boolean

    Property AllowCrossATM() As Boolean

    Property AllowExpiration() As Boolean

    Property StrikeMinOffset() As Integer

    Property StrikeMaxOffset() As Integer

    Property ExpMinOffset() As Integer

    Property ExpMaxOffset() As Integer

    ''' <summary>
    ''' ReadOnly only stops the list reference from being replaced; the returned List can still be
    ''' changed by whoever holds it, outside UpdateEquivalencies. The same holds for Distances.
    ''' </summary>
    ReadOnly Property Equivalencies() As List(Of IOptionSearchEquivalency)

    ReadOnly Property Distances() As List(Of IOptionSearchDistance)

    ''' <summary>
    ''' Objectives run from enuMargin (0) to enuTotalValue (6); inserting a member would renumber
    ''' the ones after it in stored settings.
    ''' </summary>
    <Guid("B6483BCC-56B8-4ac7-BE28-05849E998244")> _
    Enum enuOptionSearchObjective
        enuMargin
        enuGainPercent
        enuGainDollar
        enuRiskDollar
        enuRiskPercent
        enuRewardRisk
        enuTotalValue
    End Enum

End Interface

''' <summary>
''' An underlying with its live and historical option chains, the pricing calls for single options,
''' and sorting and lookup across the chains.
''' </summary>
<Guid("E33E1A98-2B18-4600-BD83-404C2770F75E")> _
Public Interface IOptionable

    Property SupportsOptions() As Boolean

    ''' <summary>
    ''' As the default property, for an optionable o the call o(True) returns the call chain and
    ''' o(False) the put chain.
    ''' </summary>
    Default ReadOnly Property Chain(ByVal bCall As Boolean) As IList(Of IOptionContract)

    ''' <summary>
    ''' Default is 0, InTheMoney 1 and Customized 2; Expiration and ITM reuse 0 and 1, so either
    ''' name stores the same number. With duplicate values, converting a member to text may give
    ''' either name.
    ''' </summary>
    Enum enuSortingField
        [Default]
        InTheMoney
        Customized
        ' The same members under the names the data library (GalteRix) uses: by expiration (the
        ' default order) and in the money.
        Expiration = [Default]
        ITM = InTheMoney
    End Enum

    ''' <summary>
    ''' enuStrike is 0, enuATR 1 and enuPoints 2. The aliases do not follow that order: Dollar is 0,
    ''' PerCentOption 1 and PercentUnderlyer 2.
    ''' </summary>
    Enum enuMoneyOffset
        enuStrike
        enuATR
        enuPoints
        ' The same members under the names the data library (GalteRix) uses: strike steps, or a
        ' percentage of the underlying or of the option.
        Dollar = enuStrike
        PercentUnderlyer = enuPoints
        PerCentOption = enuATR
    End Enum

    Property SortField() As enuSortingField

    Property LastUpdated() As Date

    'For internal use only
    Property MostRecentQuoteTime() As Date

    ReadOnly Property HasChain() As Boolean

    ReadOnly Property HasWeeklyOptions() As Boolean

    ReadOnly Property HistoryStartDate() As Date

    Function VolumeSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()

    Function OpenInterestSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()

    ''' <summary>
    ''' The Boolean result comes back together with two ByRef outputs, so the caller's fInterestRate
    ''' and fImpliedVolatility variables may be overwritten by the call.
    ''' </summary>
    Function GetOptionStats(ByVal dForDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single, ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean

    Function ImpliedVolatilityUnderlier(ByVal dOnDate As Date) As Single

    ''' <summary>
    ''' Takes the same five inputs as GetOptionStats without its outputs, and returns one Single;
    ''' OptionPrice below uses the same inputs.
    ''' </summary>
    Function ImpliedVolatility(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single

    Function OptionPrice(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single

    ''' <summary>
    ''' SortedList keeps its Date keys in ascending order and refuses a duplicate key, so each date
    ''' appears once with one array of IOption per side.
    ''' </summary>
    Sub LoadHistChain(ByVal oCallList As SortedList(Of Date, IOption()), ByVal oPutList As SortedList(Of Date, IOption()))

    ''' <summary>
    ''' The comparer is the non-generic IComparer, so it receives items as Object and has to cast
    ''' them itself.
    ''' </summary>
    Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean)

    Sub SortHistorical()

    Sub ClearHistChain()

    ''' <summary>
    ''' The strike is a Single, so an exact match depends on the float value; a strike computed by
    ''' arithmetic can differ in its last bits from one read from data.
    ''' </summary>
    Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer

    Function GetOptionContract(ByVal sOptionSymbol As String) As IOptionContract

    Function GetHistOptionContract(ByVal sOptionSymbol As String) As IOptionContract

    Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As IOptionContract


    ''' <summary>
    ''' Returns a single contract despite the plural name. fAmount is measured in the unit that
    ''' nMoneyOffset selects, and bUseWeeklyOptions widens or narrows the expirations considered.
    ''' </summary>
    Function GetContractsByInTheMoney(ByVal fAmount As Single, ByVal bITM As Boolean, ByVal nMoneyOffset As enuMoneyOffset, ByVal nOffsetToCurrentExpDate As Integer, ByVal nMonthIncrement As Integer, ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal dDate As Date, ByVal sUnderlyerSymbol As String, ByVal bUseWeeklyOptions As Boolean) As IOptionContract

    ''' <summary>
    ''' The result maps each expiration date, in ascending order, to an array of contracts; the hist
    ''' variant below returns the same shape.
    ''' </summary>
    Function GetSortedChainGroupedByDate(ByVal bCall As Boolean) As SortedList(Of Date, IOptionContract())

    Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean) As SortedList(Of Date, IOptionContract())

    ''' <summary>
    ''' Reports through its Boolean result and fills the caller's structure through ByRef, so
    ''' tModeledData may change on the call.
    ''' </summary>
    Function GetModeledDataRecord(ByVal dDate As Date, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean

End Interface

''' <summary>
''' Loads and refreshes optionables either synchronously or with the framework's Begin/End
''' asynchronous pattern; Busy can be checked before starting.
''' </summary>
<Guid("A7996788-C8BE-4865-8C0D-2C060ED1D300")> _
Public Interface IOptionsDataManager

    ReadOnly Property Busy() As Boolean

    Function UpdateOptionsData(ByVal hWnd As Integer, ByVal bShowProgress As Boolean, ByVal bForce As Boolean) As Boolean

    ''' <summary>
    ''' An instrument is identified by four values, symbol, country, exchange and symbol type; the
    ''' same set recurs across orders, collections and downloaders.
    ''' </summary>
    Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable

    Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean

    Function OptionableLastUpdated(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Date

    ''' <summary>
    ''' Under the Begin/End pattern, the IAsyncResult returned here goes to EndUpdateOptionable, and
    ''' oCallback receives it on completion along with oState as its AsyncState.
    ''' </summary>
    Function BeginUpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal oState As Object, ByVal oCallback As System.AsyncCallback) As IAsyncResult

    Sub EndUpdateOptionable(ByVal oResult As IAsyncResult)

    Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean)

End Interface

''' <summary>
''' A broker or paper order. It inherits IComparable for sorting and carries clone, copy and binary
''' stream members like IOption, plus the enumerations the order code shares.
''' </summary>
<Guid("6C8265A0-95E0-4CF6-BC8C-BE2D1732374C")> _
Public Interface IOrder

    Inherits IComparable

    Function Clone() As IOrder

    Sub CopyProperties(ByVal oOrderSource As IOrder)

    Sub ToBinary(ByVal oWriter As BinaryWriter)

    Sub FromBinary(ByVal oReader As BinaryReader)

    ''' <summary>
    ''' Base values run from enuAboveClose (0) to enuAboveOpen (11); every alias below reuses one of
    ''' them, so a stored 11 reads back as enuAboveOpen whether it was written as that or as AO.
    ''' </summary>
    <Guid("DFFADA15-E323-4FFB-9E56-32372F2E6E6E")> _
    Enum enuOffsetDirection
        enuAboveClose
        enuAboveHigh
        enuBelowClose
        enuBelowLow
        enuAbovePriorFill
        enuBelowPriorFill
        enuAboveClosePrior ' Next version
        enuAboveHighPrior
        enuBelowClosePrior
        enuBelowLowPrior
        enuBelowOpen ' For Open orders later
        enuAboveOpen     ' For Open orders later
        ' The same members under the names the order helpers and broker clients use.
        AL = enuAboveClose
        AH = enuAboveHigh
        BL = enuBelowClose
        BH = enuBelowLow
        AFP = enuAbovePriorFill
        BFP = enuBelowPriorFill
        ACPB = enuAboveClosePrior
        AHPB = enuAboveHighPrior
        BCPB = enuBelowClosePrior
        BLPB = enuBelowLowPrior
        BO = enuBelowOpen
        AO = enuAboveOpen
    End Enum

    ''' <summary>
    ''' Only five values exist, 0 to 4; for example value 3 answers to enuSellShort, Short,
    ''' SellShort, Sell_to_Open and enuOrderAction_SHRT, so code should compare values, since text
    ''' from ToString may come back as any of these names.
    ''' </summary>
    <Guid("860C0CAE-7A1A-4BE7-BFB2-7F31F58C9C9B")> _
    Enum enuOrderAction
        enuNoAction
        enuBuy
        enuSell
        enuSellShort
        enuCover
        ' The same members under the names the order helpers and broker clients use.
        None = enuNoAction
        Buy = enuBuy
        Sell = enuSell
        [Short] = enuSellShort
        SellShort = enuSellShort
        Cover = enuCover
        BuyToCover = enuCover
        oaSell = enuSell
        oaBuyToCover = enuCover
        ' The same member under the name the GXTrader (Transcend) client uses.
        enuBuyToCover = enuCover
        ' The names the voting engine (018) uses for these values:
        BuyLong = enuBuy
        enuOrderAction_BUY = enuBuy
        ExitLong = enuSell
        Sell_to_Open = enuSellShort
        enuOrderAction_SHRT = enuSellShort
        ExitShort = enuCover
    End Enum

    ''' <summary>
    ''' enuOffsetUnitNone through enuOffsetVirtualLevel take 0 to 4, so the explicit BARS = 5 below
    ''' adds a new value rather than sharing one.
    ''' </summary>
    <Guid("3F2270B2-2B38-431D-A841-F857BB767AE3")> _
    Enum enuOffsetUnit
        enuOffsetUnitNone
        enuOffsetUnitATR
        enuOffsetUnitPercent
        enuOffsetUnitPoints
        enuOffsetVirtualLevel
        ' The same members under the names the order helpers and broker clients use.
        ActualValue = enuOffsetUnitNone
        ATR = enuOffsetUnitATR
        Percent = enuOffsetUnitPercent
        Points = enuOffsetUnitPoints
        Level = enuOffsetVirtualLevel
        ' The names the voting engine (018) uses for these values:
        OffsetUnit_Dollars = enuOffsetUnitPoints
        ' An offset counted in bars:
        BARS = 5
    End Enum

    ''' <summary>
    ''' Six values, 0 to 5, carry many names: value 1 is enuCall, CallOption, OptionCall,
    ''' clOptionCall, DATA_PTR and enuOrderClass_OPTION_LEG. Tests on the class compare numbers, so
    ''' any of these names matches.
    ''' </summary>
    <Guid("70434123-D4FF-497C-8DBE-90611D5C6EEF")> _
    Enum enuOrderClass
        enuStockFuture
        enuCall
        enuPut
        enuSpread
        enuSpreadA
        enuSpreadB
        ' The same members under the names the order helpers and broker clients use.
        Equity = enuStockFuture
        CallOption = enuCall
        PutOption = enuPut
        Spread = enuSpread
        SpreadA = enuSpreadA
        SpreadB = enuSpreadB
        ' The names the voting engine (018) uses for these values:
        enuOrderClass_NONE = enuStockFuture
        STRATEGY_ORDER = enuStockFuture
        OptionCall = enuCall
        clOptionCall = enuCall
        DATA_PTR = enuCall
        enuOrderClass_OPTION_LEG = enuCall
        OptionPut = enuPut
        clOptionPut = enuPut
        CHANNEL_ORDER = enuPut
        enuOrderClass_OPTION_STRATEGY_LEG = enuPut
        enuOrderClass_PAIR_LEG1 = enuSpreadA
        PAIRED_ORDER = enuSpreadA
        enuOrderClass_PAIR_LEG2 = enuSpreadB
        OPTION_ORDER = enuSpreadB
    End Enum

    ''' <summary>
    ''' Base events take 0 to 15 in declaration order; enuOrderPriceUpdate (8) is the only base
    ''' event that no alias below reuses.
    ''' </summary>
    <Guid("F569A800-64FA-4377-A230-35E7D2922F0F")> _
    Enum enuOrderEvent
        enuOrderNotSubmitted
        enuOrderAcknowleged
        enuOrderLive
        enuOrderExecuted
        enuOrderCanceled
        enuOrderRejected
        enuOrderEnter
        enuOrderRemoved
        enuOrderPriceUpdate
        enuOrderCancelRejected
        enuOrderReplacePlaced
        enuOrderReplaceRejected
        enuOrderExecuting
        enuOrderStopped
        enuOrderSubmitted
        enuOrderPendingCancel
        ' The same members under the names the order helpers and broker clients use.
        OENTEVT_NONE = enuOrderNotSubmitted
        OENTEVT_ACKED = enuOrderAcknowleged
        OENTEVT_LIVE = enuOrderLive
        OENTEVT_FILLED = enuOrderExecuted
        OENTEVT_CANCELD = enuOrderCanceled
        OENTEVT_REJECTED = enuOrderRejected
        OENTEVT_ENTER = enuOrderEnter
        OENTEVT_REMOVE = enuOrderRemoved
        OENTEVT_CNR = enuOrderCancelRejected
        OENTEVT_RPLP = enuOrderReplacePlaced
        OENTEVT_RPLR = enuOrderReplaceRejected
        OENTEVT_STOPPED = enuOrderStopped
        OENTEVT_SUBMIT = enuOrderSubmitted
        OENTEVT_PENDCANCEL = enuOrderPendingCancel
        AckReceived = enuOrderAcknowleged
        ExecReceivedPending = enuOrderLive
        ExecReceivedPartialyFilled = enuOrderExecuting
        ExecReceivedFilled = enuOrderExecuted
        ExecReceivedRejected = enuOrderRejected
        oeOrderCancelled = enuOrderCanceled
        oeOrderFilled = enuOrderExecuted
        ' The same members under the names the GXTrader (Transcend) client uses.
        enuSubmitted = enuOrderSubmitted
        enuAccepted = enuOrderAcknowleged
        enuPartFilled = enuOrderExecuting
        enuFilled = enuOrderExecuted
        enuCancelling = enuOrderPendingCancel
        enuCancelled = enuOrderCanceled
        enuReplacing = enuOrderReplacePlaced
        enuDone = enuOrderRejected
        enuComplianceHold = enuOrderStopped
        ' The names the voting engine (018) uses for these values:
        None = enuOrderNotSubmitted
        OrderEvent_Submitted = enuOrderSubmitted
        OrderEvent_Filled = enuOrderExecuted
        OrderEvent_Error = enuOrderRejected
    End Enum

    ''' <summary>
    ''' The base list runs from enuNoOrder (0) to enuBarOpen (33), and the members added before the
    ''' alias block continue after that; the aliases only reuse values.
    ''' </summary>
    <Guid("78207DA9-9761-4BFA-88DE-FF2419048893")> _
    Enum enuOrderType
        enuNoOrder
        enuAON
        enuCondOrdLimit
        enuCondOrdMarket
        enuDiscretionary
        enuHidden
        enuLimit
        enuLimitClose
        enuLimitOpen
        enuLimitTrail
        enuLimitTTO
        enuMarket
        enuMarketClose
        enuMarketOpen
        enuMarketTrail
        enuMarketTTO
        enuNormal
        enuNOW
        enuPartial
        enuPNP
        enuReserve
        enuReserveDisc
        enuReserveTTO
        enuReservePEG
        enuStopLimit
        enuStopMarket
        enuStopTTO
        enuStopLimitTTO
        enuStopTrail
        enuThru
        enuTrailingStop
        enuTTOOrder
        enuLimitStop
        enuBarOpen
        ' Order types of the MB Trading client that the list above lacks.
        RelativeMarket
        PercentTrailingStop
        TrailingStopLimit
        ' The same members under the names the order helpers and broker clients use.
        ORDTYP_NOORDER = enuNoOrder
        ORDTYP_AON = enuAON
        ''' <summary>
        ''' ORDTYP_LIMITCLOSE maps to enuCondOrdLimit (2) while ORDTYP_LIMITONCLOSE maps to
        ''' enuLimitClose (7), so the two names are not interchangeable.
        ''' </summary>
        ORDTYP_LIMITCLOSE = enuCondOrdLimit
        ORDTYP_MARKETCLOSE = enuCondOrdMarket
        ORDTYP_DS = enuDiscretionary
        ORDTYP_HIDDEN = enuHidden
        ORDTYP_LIMIT = enuLimit
        ORDTYP_LIMITONCLOSE = enuLimitClose
        ORDTYP_LIMITONOPEN = enuLimitOpen
        ORDTYP_LIMITTRAIL = enuLimitTrail
        ORDTYP_LIMITTTO = enuLimitTTO
        ORDTYP_MARKET = enuMarket
        ORDTYP_MARKETONCLOSE = enuMarketClose
        ORDTYP_MARKETONOPEN = enuMarketOpen
        ORDTYP_MARKETTRAIL = enuMarketTrail
        ORDTYP_MARKETTTO = enuMarketTTO
        ORDTYP_NORMAL = enuNormal
        ORDTYP_NOW = enuNOW
        ORDTYP_PARTIAL = enuPartial
        ORDTYP_PEGGEDTONASDAQ = enuPNP
        ORDTYP_RESERVE = enuReserve
        ORDTYP_RD = enuReserveDisc
        ORDTYP_RESERVETTO = enuReserveTTO
        ORDTYP_RP = enuReservePEG
        ORDTYP_STOPLIMIT = enuStopLimit
        ORDTYP_STOPMARKET = enuStopMarket
        ORDTYP_STOPTTO = enuStopTTO
        ORDTYP_STOPTRAIL = enuStopTrail
        ORDTYP_THRU = enuThru
        ORDTYP_TRAILINGSTOP = enuTrailingStop
        ORDTYP_TIMETOORDER = enuTTOOrder
        ORDTYP_BOO = enuBarOpen
        Market = enuMarket
        Limit = enuLimit
        [Stop] = enuStopMarket
        StopLimit = enuStopLimit
        ''' <summary>
        ''' MarketClose is enuCondOrdMarket (3) while MarketOnClose on the next line is
        ''' enuMarketClose (12); the similar names lead to different order types.
        ''' </summary>
        MarketClose = enuCondOrdMarket
        MarketOnClose = enuMarketClose
        MarketOnOpen = enuMarketOpen
        TrailingStop = enuTrailingStop
        vtOrdTypeLimit = enuLimit
        vtOrdTypeMarketOnClose = enuMarketClose
        ' The paper client's order that closes a position at once, a market order.
        otClosePosition = enuMarket
        ' The same members under the names the GXTrader (Transcend) client uses: its market order
        ' goes at the opening, and orders on the bid or the offer are limit orders at that price.
        enuStop = enuStopMarket
        enuDalrizaMarket = enuMarketOpen
        enuDalrizaMOC = enuMarketClose
        ''' <summary>
        ''' enuBid and enuOffer both store enuLimit (6), so once saved, an order's type alone no
        ''' longer shows which of the two was chosen.
        ''' </summary>
        enuBid = enuLimit
        enuOffer = enuLimit
        ' The names the voting engine (018) uses for these values:
        MARKET_ON_OPEN = enuMarketOpen
        MARKET_ON_CLOSE = enuMarketClose
        enuOrderType_STOPENTRY = enuStopMarket
        STOP_ON_MARKET = enuStopMarket
        ' Order types of the trade plans with no broker order of their own:
        Virtual = 36
        ''' <summary>
        ''' Brackets are needed because When is a VB keyword. These members carry explicit values;
        ''' without them each would take the previous member's value plus one, counting on from
        ''' STOP_ON_MARKET (25).
        ''' </summary>
        [WHEN] = 37
        DELAYED_ENTRY = 38
        MARKET_IF_TOUCHED = 39
        RANGE_BREAKOUT_STOP_MARKET_ON_OPEN = 40
        RANGE_BREAKOUT_STOP_LIMIT_ON_OPEN = 41
    End Enum

    ''' <summary>
    ''' A member with no value takes the previous one's plus one: FillOrKill and enuOnClose sit
    ''' before the aliases and get 7 and 8, while a member added after vtOrdTIFDay (1) would get 2,
    ''' the same as enuDayNB.
    ''' </summary>
    <Guid("0354217F-BABD-4CF5-84B6-A3D5A607279E")> _
    Enum enuTimeInForce
        enuNone
        enuDay
        enuDayNB
        enuDayPlus
        enuGTC
        enuIOC
        enuOPG
        ' Fill or kill, a time in force of the MB Trading client.
        FillOrKill
        ' At the close, a time in force of the GXTrader (Transcend) client.
        enuOnClose
        ' The same members under the names the order helpers and broker clients use.
        None = enuNone
        Day = enuDay
        DayNB = enuDayNB
        Day_plus = enuDayPlus
        GTC = enuGTC
        GoodTillCancel = enuGTC
        IOC = enuIOC
        RightNow = enuIOC
        OPG = enuOPG
        GoodTillCanceled = enuGTC
        ImmediateOrCancel = enuIOC
        itfGoodTillCancel = enuGTC
        vtOrdTIFDay = enuDay
    End Enum

    ''' <summary>
    ''' Each order names its instrument by account plus the four-part symbol key; option and spread
    ''' orders add the underlyer's key below.
    ''' </summary>
    Property AccountName() As String

    Property Symbol() As String

    Property Country() As String

    Property Exchange() As String

    Property SymbolType() As enuSymbolType

    'Underlyers for options and futures spreads
    Property UnderlyerSymbol() As String
    Property UnderlyerCountry() As String
    Property UnderlyerExchange() As String
    Property UnderlyerSymbolType() As enuSymbolType

    ''' <summary>
    ''' For option orders this ties the order to the same IOption type the chains use.
    ''' </summary>
    Property OptionContract() As IOption

    Property Periodicity() As enuPeriodicity

    ''' <summary>
    ''' Periodicity and Compression together describe the bar size the order works on.
    ''' </summary>
    Property Compression() As Short

    Property PriceFactor() As Double

    Property Margin() As Double

    Property Acknowledged() As Boolean

    Property Submitted() As Boolean

    Property BarSubmittedDate() As Date

    Property BarExecutedDate() As Date

    Property OrderClass() As enuOrderClass

    Property OrderAction() As enuOrderAction
    ' For filled orders, filled date, price & commision
    Property ExecutionDate() As Date
    Property ExecutionPrice() As Double

    Property OrderEvent() As enuOrderEvent

    Property OrderDate() As Date

    Property OrderNumber() As String

    Property OrderType() As enuOrderType

    Property LastPrice() As Double

    Property Commission() As Double

    Property TrailOffset() As Double

    ' For spreads, quantity for 1 spread
    Property Quantity() As Single

    Property QuantityFilledLast() As Single

    Property QuantityFilled() As Single

    Property QuantityRemaining() As Single

    Property QuantityInPosition() As Single

    Property Replaceable() As Boolean

    Property Route() As String

    Property LimitPrice() As Double

    Property StopPrice() As Double

    Property StopLossType() As Boolean

    Property TimeInForce() As enuTimeInForce

    Property TimeLimit() As Integer

    Property OrderAtTime() As Date

    ''' <summary>
    ''' OrderByToken in the order collection looks orders up by a token string, a second key beside
    ''' OrderNumber.
    ''' </summary>
    Property Token() As String

    Property Message() As String

End Interface

''' <summary>
''' Describes one leg of a multi-leg order. OptionITM and OptionOffsetAmount have the types of
''' GetContractsByInTheMoney's bITM and fAmount, and OptionContract holds the chosen IOption.
''' </summary>
Public Interface IOrderClassInfo

    Property LegID() As Integer
    Property OrderClass() As IOrder.enuOrderClass

    Property OptionExpiration() As Integer
    Property OptionITM() As Boolean
    Property OptionOffsetAmount() As Single
    Property OptionRoll() As Integer
    Property OptionContract() As IOption

    Property QuantityPercent() As Single

    Property IsLong() As Boolean
    Property IsLeg() As Boolean

End Interface

''' <summary>
''' Keeps live orders keyed by order number string, with lookups by account, symbol key, underlyer
''' and token.
''' </summary>
<Guid("4A3E7B89-0129-4382-92B2-38023CE7C6F2")> _
Public Interface IOrderCollection

    Sub ClearOrders()

    Sub RemoveOrder(ByVal sOrderNumber As String)

    Function ContainsOrder(ByVal sOrderNumber As String) As Boolean

    Function ContainsOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder)

    Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder)

    Function OrderByToken(ByVal sOrderToken As String) As IOrder

    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)

    ''' <summary>
    ''' An overload with only account, symbol and country; VB picks it by the number of arguments
    ''' given.
    ''' </summary>
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String) As List(Of IOrder)

    Function OrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)

    Function ExecutedOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As List(Of IOrder)

    ''' <summary>
    ''' An array form of OrdersBySymbol: it returns an Integer and fills the caller's array through
    ''' ByRef rather than returning a List.
    ''' </summary>
    Function OrdersVB6(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOrders() As IOrder) As Integer

    ''' <summary>
    ''' The four ByRef arrays carry the symbol, country, exchange and type fields that the other
    ''' lookups take as separate arguments.
    ''' </summary>
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' The default property takes an order number string, so coll("123") is a key lookup, unlike
    ''' IOrderHistoryList, whose default takes an Integer position.
    ''' </summary>
    Default Property Order(ByVal sOrderNumber As String) As IOrder

    ReadOnly Property Orders() As List(Of IOrder)

    ReadOnly Property NumOrders() As Integer

End Interface

''' <summary>
''' A sink that receives one call per order event, each with the affected IOrder; Name lets a sender
''' tell its sinks apart.
''' </summary>
<Guid("972FC0C6-9561-45F1-9F16-A704D4EB6829")> _
Public Interface IOrderEventsNotify

    Sub OrderSubmitted(ByVal oOrder As IOrder)

    Sub OrderAcknowledged(ByVal oOrder As IOrder)

    Sub OrderExecuted(ByVal oOrder As IOrder)

    Sub OrderExecuting(ByVal oOrder As IOrder)

    Sub OrderReplacePlaced(ByVal oOrder As IOrder)

    Sub OrderReplaceRejected(ByVal oOrder As IOrder)

    Sub OrderRemoved(ByVal oOrder As IOrder)

    ''' <summary>
    ''' The only callback that also carries a text message, the error for the failed submission.
    ''' </summary>
    Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String)

    Sub OrderHistoryAdded(ByVal oOrder As IOrder)

    Sub OrderHistoryRemoved(ByVal oOrder As IOrder)

    ReadOnly Property Name() As String

End Interface

''' <summary>
''' A history of orders held by position: the default property and RemoveOrderAt take an Integer
''' index, and GetOrderByNumber is the lookup by key.
''' </summary>
<Guid("DE174A31-A101-4DF2-A4C0-D77602C18097")> _
Public Interface IOrderHistoryList

    Sub ClearOrders()

    ''' <summary>
    ''' Returns an Integer, in line with IndexOfOrder's result type.
    ''' </summary>
    Function AddOrder(ByVal oOrderHist As IOrder) As Integer

    Sub RemoveOrder(ByVal oOrderHist As IOrder)

    Sub RemoveOrderAt(ByVal nIndex As Integer)

    Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer

    Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder

    Function OrdersByAccount(ByVal sAccountNumber As String) As List(Of IOrder)

    Default Property Order(ByVal nIndex As Integer) As IOrder

    ReadOnly Property Orders() As List(Of IOrder)

    ReadOnly Property NumOrders() As Integer

End Interface

''' <summary>
''' An alert tied to an account, an instrument, a bar size and a date, with profit and loss stop
''' levels; IComparable lets collections of them be sorted.
''' </summary>
<Guid("126E027A-A03C-43A0-A834-3418A9CD054B")> _
Public Interface IOrderNotification

    Inherits IComparable

    Property AccountName() As String

    Property Symbol() As String

    Property Country() As String

    Property Exchange() As String

    Property SymbolType() As enuSymbolType

    Property Periodicity() As enuPeriodicity

    Property Compression() As Short

    Property [Date]() As Date

    Property ProfitStopLevel() As Double

    Property LossStopLevel() As Double

    Property Acknowledged() As Boolean

End Interface

''' <summary>
''' Notifications are keyed by six values, account, the four-part symbol key and the date, and the
''' bulk reads return arrays rather than Lists.
''' </summary>
<Guid("71CD5C29-4D60-44B1-A00F-549D83AD1F43")> _
Public Interface IOrderNotificationCollection

    Sub ClearNotifications()

    Sub RemoveNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date)

    Function ContainsNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As Boolean

    Sub AddNotification(ByVal oNotification As IOrderNotification)

    Function NotificationsByAccount(ByVal sAccountName As String) As IOrderNotification()

    Default Property Notification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As IOrderNotification

    ReadOnly Property Notifications() As IOrderNotification()

    ReadOnly Property NumNotifications() As Integer

End Interface

''' <summary>
''' The notification counterpart of IOrderEventsNotify, again identified by a read-only Name.
''' </summary>
<Guid("CBA38797-CCF2-4C7D-8665-A7A569B3115D")> _
Public Interface IOrderNotificationEventsNotify

    Sub OrderNotificationSubmitted(ByVal oOrder As IOrder)

    Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder)

    Sub OrderNotificationRemoved(ByVal oOrder As IOrder)

    Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder)

    Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder)

    ReadOnly Property Name() As String

End Interface


''' <summary>
''' A vendor client that logs in, downloads price history, quotes and option chains, and translates
''' symbols into the vendor's form.
''' </summary>
<Guid("CF6AA108-816E-4F1D-9D48-66E2714A3B80")> _
Public Interface IOmniDataDownload

    ReadOnly Property Busy() As Boolean

    ''' <summary>
    ''' Connect takes no arguments, so the login details, time-out and retry counts reach an
    ''' implementation only through this call.
    ''' </summary>
    Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, _
            ByVal nReTries As Short, ByVal nLoginRetries As Short)

    Function Connect() As Boolean

    Sub Disconnect()

    ''' <summary>
    ''' nNumRecs is a Short, so a reported count cannot exceed 32,767, whereas
    ''' DownloadOptionableHistory below counts with an Integer. The date and price arrays are all
    ''' ByRef and filled by the call.
    ''' </summary>
    Function DownloaHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                            ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adArrDate() As Date, _
                            ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, _
                            ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

    ''' <summary>
    ''' Per-symbol results come back in abArrSuccess beside the single Boolean for the whole call;
    ''' the symbol fields arrive as separate arrays of nNumSymbols entries.
    ''' </summary>
    Function DownloadQuotes(ByVal nNumSymbols As Short, ByRef asSymbol() As String, ByRef asCountry() As String, _
                            ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, _
                            ByVal dQuoteDate As Date, ByRef abArrSuccess() As Boolean, ByRef afArrOpen() As Single, _
                            ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, _
                            ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

    Function DownloadQuote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                            ByVal dQuoteDate As Date, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, _
                            ByRef fVolume As Single, ByRef fOpenInt As Single) As Boolean

    Function DownloadOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, _
                        ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Integer, _
                        ByRef atHistory() As TypeOptionableHistoryRecord) As Boolean

    ''' <summary>
    ''' Returns the same IList(Of IOptionContract) type as IOptionable.Chain and hands back the
    ''' market date and update time through ByRef.
    ''' </summary>
    Function DownloadOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
            ByRef dMarketDate As Date, ByRef dLastUpdated As Date) As IList(Of IOptionContract)

    ReadOnly Property Connected() As Boolean

    ReadOnly Property VendorName() As String

    ReadOnly Property QuotesSeperate() As Boolean

    ''' <summary>
    ''' Turns the program's symbol and exchange into the string this vendor expects.
    ''' </summary>
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

End Interface

''' <summary>
''' Drives batch downloads into a local data path: set up with Initialize and per-type
''' initialization, run batches or single symbols, and end with Terminate.
''' </summary>
<Guid("E497B0D9-FB0F-45BE-AD65-1ED18196E3A6")> _
Public Interface IOmniDataBatchDownload

    ReadOnly Property IsOmniDataCurrentFeed() As Boolean

    Sub Initialize(ByVal sDataPath As String, ByVal sUser As String, ByVal sPassWord As String, ByVal bMaintenance As Boolean)

    Sub InitializeSymbolType(ByVal nSymbolType As enuSymbolType, ByVal bAutomatic As Boolean)

    Sub CheckDataInstallStatus(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean)

    Sub Terminate()

    Sub Refresh(ByVal nSymbolType As enuSymbolType)

    Sub EditSettings(ByVal sIniPath As String)

    Function DownloadSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' anSymbolType holds nNumSymbolTypes entries, and the two Boolean arrays come back ByRef to
    ''' report which symbol databases and field lists changed.
    ''' </summary>
    Function DownloadBatch(ByVal nWndParent As Integer, ByVal bSilent As Boolean, ByRef anSymbolType() As enuSymbolType, ByVal nNumSymbolTypes As Integer, ByVal bData As Boolean, ByRef abSymbolsDBUpdated() As Boolean, ByRef abFieldsListUpdated() As Boolean) As Boolean

    Function DeleteSymbolData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' Deletion works three ways, the whole symbol, data after a date, or a number of bars from
    ''' DeleteSymbolDataByBars.
    ''' </summary>
    Function DeleteSymbolDataByDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDeleteAfterDate As Date) As Boolean

    Function DeleteSymbolDataByBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nNumBarsToDelete As Integer) As Boolean

    Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date

    Function SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As Date

    ''' <summary>
    ''' Returns two answers: the Boolean result of the call itself, and bOptionable, set through
    ''' ByRef.
    ''' </summary>
    Function IsOptionableSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                                ByRef bOptionable As Boolean) As Boolean

End Interface

''' <summary>
''' Builds SQL text for analyzed lists and positions and serves ETF family and category lists; the
''' list queries read from a DAO database passed in by the caller.
''' </summary>
<Guid("B0B8B004-89D9-4B2B-980E-0DFE0EBBFDE3")> _
Public Interface IOmniScans

    Function GetStaticListsAnalyzedSQL(ByVal dbProfile As DAO.Database) As String

    Function GetScanListsAnalyzedSQL(ByVal dbProfile As DAO.Database) As String

    Function GetPositionsAnalyzedSQL() As String

    ''' <summary>
    ''' Besides the filter text it reports through ByRef whether the list is static and whether it
    ''' exists at all.
    ''' </summary>
    Function GetListFilter(ByVal sListID As String, ByVal bAnalyzedOnly As Boolean, ByRef bStaticList As Boolean, ByRef bListExists As Boolean) As String

    ReadOnly Property ETFDataReady() As Boolean

    ''' <summary>
    ''' Fills matching ID and name arrays through ByRef and returns an Integer; GetETFCategories
    ''' below works the same way.
    ''' </summary>
    Function GetETFFamilies(ByRef anETFFamilyIDs() As Integer, ByRef asETFFamilyNames() As String) As Integer

    Function GetETFCategories(ByRef anETFCategoryIDs() As Integer, ByRef asETFCategoryNames() As String) As Integer

End Interface
