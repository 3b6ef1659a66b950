/*
 * Declares the enumerations that the TelleRo code shares with COM clients, each type tagged with
 * its own Guid attribute. Most of them follow one layout: an ILG member at -1, then members
 * numbered from 0 with no gaps, then a MAX member whose value equals the count of those members.
 * enumCtrlIndex instead numbers controls from 6000 and brackets them with ciFirst and ciLast.
 * enumVerInfoFlags uses single-bit values so that they can be combined.
 */
namespace TelleRo {
    using System.Runtime.InteropServices;
    using System;
    
    [Guid("B434C5D6-042E-4C99-A755-71D83EF78742")]
    public enum enumColors {
        
        /// <summary>
        /// At -1 it sits below every value that can index a color, so it cannot be confused with a
        /// real entry.
        /// </summary>
        colorILG = -1,
        
        colorTickerTradeAboveAsk = 0,
        
        colorTickerTradeFormT = 1,
        
        colorTickerTradeAtAsk = 2,
        
        colorTickerTradeAtBid = 3,
        
        colorTickerTradeBelowBid = 4,
        
        colorTickerTradeFavorBuy = 5,
        
        colorTickerTradeFavorSell = 6,
        
        colorBuyOrder = 7,
        
        colorL2EcnText = 8,
        
        colorDowntick = 9,
        
        colorOpenEven = 10,
        
        colorOpenBkgnd = 11,
        
        colorOpenGridText = 12,
        
        /// <summary>
        /// Keeps value 13 taken so that every member after it keeps its number.
        /// </summary>
        colorDeprecated13 = 13,
        
        colorL2Text = 14,
        
        colorOpenOdd = 15,
        
        colorSellOrder = 16,
        
        colorShortSellOrder = 17,
        
        colorTickerBackground = 18,
        
        colorUptick = 19,
        
        colorTickerVolume = 20,
        
        colorOrderCxl = 21,
        
        colorOrderEntered = 22,
        
        colorOrderExecuted = 23,
        
        colorOrderLive = 24,
        
        colorOrderText = 25,
        
        colorOrderReject = 26,
        
        /// <summary>
        /// The six row colors are consecutive, so row n has the value 26 + n; row 4, for example,
        /// is 30.
        /// </summary>
        colorL2Row1 = 27,
        
        colorL2Row2 = 28,
        
        colorL2Row3 = 29,
        
        colorL2Row4 = 30,
        
        colorL2Row5 = 31,
        
        colorL2Row6 = 32,
        
        colorBookOdd = 33,
        
        colorBookEven = 34,
        
        colorBookBkgnd = 35,
        
        colorBookText = 36,
        
        colorPositionsOdd = 37,
        
        colorPositionsEven = 38,
        
        colorPositionsBkgnd = 39,
        
        colorPositionsText = 40,
        
        colorWatchOdd = 41,
        
        colorWatchEven = 42,
        
        colorWatchBkgnd = 43,
        
        colorWatchText = 44,
        
        colorAlertsNormal = 45,
        
        colorAlertsCritical = 46,
        
        colorAlertsText = 47,
        
        colorAlertsOdd = 48,
        
        colorAlertsEven = 49,
        
        colorAlertsBkgnd = 50,
        
        colorOpenGrid = 51,
        
        colorBookGrid = 52,
        
        colorPositionsGrid = 53,
        
        colorWatchGrid = 54,
        
        colorAlertsGrid = 55,
        
        colorTradeFlowBuy = 56,
        
        colorTradeFlowSell = 57,
        
        colorBuyButton = 58,
        
        colorSellButton = 59,
        
        colorCancelButton = 60,
        
        colorOptChainOdd = 61,
        
        colorOptChainEven = 62,
        
        colorOptChainBkgnd = 63,
        
        colorOptChainText = 64,
        
        colorSubmitButton = 65,
        
        colorStatusPositive = 66,
        
        colorStatusNegative = 67,
        
        colorL2MonitoredMMID = 68,
        
        colorL2MonitoredPrice = 69,
        
        colorBasketOdd = 70,
        
        colorBasketEven = 71,
        
        colorBasketBkgnd = 72,
        
        colorBasketText = 73,
        
        colorOrderAccepted = 74,
        
        colorFXSymbol = 75,
        
        colorFXBidAsk = 76,
        
        colorFXHandle = 77,
        
        colorFXPips = 78,
        
        colorFXCell = 79,
        
        colorFXSMNarrow = 80,
        
        colorFXSMMedium = 81,
        
        colorFXSMOther = 82,
        
        colorFXBackground = 83,
        
        colorFXPosition = 84,
        
        colorBasketGrid = 85,
        
        colorMatOdd = 86,
        
        colorMatEven = 87,
        
        colorMatText = 88,
        
        colorMatBkgnd = 89,
        
        colorMatGrid = 90,
        
        colorMatInactive = 91,
        
        colorMatError = 92,
        
        colorBasketInactive = 93,
        
        colorMatRootText = 94,
        
        colorMatGroupText = 95,
        
        colorMatRootBkgnd = 96,
        
        colorMatGroupBkgnd = 97,
        
        colorFXSMWide = 98,
        
        colorTickerBid = 99,
        
        colorTickerAsk = 100,
        
        colorTickerTimestamp = 101,
        
        colorTickerTradeIrg = 102,
        
        /// <summary>
        /// The five tier colors are consecutive, so tier n has the value 102 + n; tier 3, for
        /// example, is 105.
        /// </summary>
        colorDOMTier1 = 103,
        
        colorDOMTier2 = 104,
        
        colorDOMTier3 = 105,
        
        colorDOMTier4 = 106,
        
        colorDOMTier5 = 107,
        
        colorDOMText = 108,
        
        colorDOMHighLight = 109,
        
        colorDOMBid = 110,
        
        colorDOMBidText = 111,
        
        colorDOMBidOrder = 112,
        
        colorDOMBidOrderText = 113,
        
        colorDOMAsk = 114,
        
        colorDOMAskText = 115,
        
        colorDOMAskOrder = 116,
        
        colorDOMAskOrderText = 117,
        
        colorDOMVPBk = 118,
        
        colorDOMVPBars = 119,
        
        colorDOMVPText = 120,
        
        colorDOMOpenOrder = 121,
        
        colorDOMOpenOrderText = 122,
        
        colorFXSpreadBarText = 123,
        
        /// <summary>
        /// Equals the count of the values 0 through 123, so it can size a table indexed by color or
        /// end a loop that starts at 0. A new color must take 124, and colorMAX must move up by
        /// one.
        /// </summary>
        colorMAX = 124,
    }
    
    /// <summary>
    /// The sixteen controls take the values 6000 through 6015, so ciLast - ciFirst + 1 gives their
    /// count and a loop from ciFirst to ciLast inclusive visits each one.
    /// </summary>
    [Guid("4A86A893-31C7-4CAC-AE46-6645615A2A76")]
    public enum enumCtrlIndex
    {
        /// <summary>
        /// Same value as ciMiroliaWatch; a switch over this enum cannot have case labels for both.
        /// </summary>
        ciFirst = 6000,
        
        ciMiroliaWatch = 6000,
        
        ciMiroliaPositionsCtrl = 6001,
        
        ciMiroliaL2 = 6002,
        
        ciMiroliaSmOE = 6003,
        
        ciMiroliaAlertsCtrl = 6004,
        
        ciMiroliaOpenOrdersCtrl = 6005,
        
        ciMiroliaOrderBook = 6006,
        
        ciMiroliaOptChain = 6007,
        
        ciMiroliaBalances = 6008,
        
        ciMiroliaQQ = 6009,
        
        ciMiroliaBasket = 6010,
        
        ciMiroliaForex = 6011,
        
        ciMiroliaMatCtrl = 6012,
        
        ciMiroliaChart = 6013,
        
        ciMiroliaOptStratCtrl = 6014,
        
        ciMiroliaDOM = 6015,
        
        /// <summary>
        /// Must be moved to the new highest value whenever a control is added after ciMiroliaDOM.
        /// </summary>
        ciLast = 6015,
    }

    /// <summary>
    /// fontMAX, 17, counts the values 0 through 16. Some names match color members, but their
    /// values differ: fontFXSymbol is 9 while colorFXSymbol is 75. A value cast from one of these
    /// enums to the other therefore names a different entry.
    /// </summary>
    [Guid("21D412FD-B093-47A5-86BA-F4B600FFBCD0")]
    public enum enumFonts
    {
        fontILG = -1,
        
        fontL2BidAsk = 0,
        
        fontTicker = 1,
        
        fontWatchlist = 2,
        
        fontOpenOrders = 3,
        
        fontOrderbook = 4,
        
        fontAlerts = 5,
        
        fontPositions = 6,
        
        fontOptChain = 7,
        
        fontBasket = 8,
        
        fontFXSymbol = 9,
        
        fontFXBidAsk = 10,
        
        fontFXHandle = 11,
        
        fontFXPips = 12,
        
        fontFXPosition = 13,
        
        fontMat = 14,
        
        fontDOM = 15,
        
        fontFXSpreadBarText = 16,
        
        fontMAX = 17,
    }

    /// <summary>
    /// Each page from prefsGeneral (0) to prefsDOM (14) has a distinct value, and prefsMAX, 15, is
    /// their count.
    /// </summary>
    [Guid("D2515CFE-4210-492F-BFBE-C5BB20F65FD2")]
    public enum enumPrefsPage
    {
        prefsILG = -1,
        
        prefsGeneral = 0,
        
        prefsL2 = 1,
        
        prefsOrderEntry = 2,
        
        prefsOpenOrders = 3,
        
        prefsOrderBook = 4,
        
        prefsPositions = 5,
        
        prefsWatchlist = 6,
        
        prefsAlerts = 7,
        
        prefsOptChain = 8,
        
        prefsHotKeys = 9,
        
        prefsSounds = 10,
        
        prefsBasket = 11,
        
        prefsForex = 12,
        
        prefsMat = 13,
        
        prefsDOM = 14,
        
        prefsMAX = 15,
    }
    
    /// <summary>
    /// The four kinds run from 0 to 3, and stMAX, 4, is the first value outside that range.
    /// </summary>
    [Guid("8F6EA0D3-79AF-4513-AA8D-98150D4EC7BD")]
    public enum enumSecurityType
    {
        stILG = -1,
        
        stEquity = 0,
        
        stFuture = 1,
        
        stOption = 2,
        
        stForex = 3,
        
        stMAX = 4,
    }

    /// <summary>
    /// siMAX, 3, counts the three servers, so it can size a per-server table indexed by these
    /// values.
    /// </summary>
    public enum enumServerIndex
    {
        siILG = -1,
        
        siQuotes = 0,
        
        siPerms = 1,
        
        siOrders = 2,
        
        siMAX = 3,

        /// <summary>
        /// The names callers use for the quote and the order server.
        /// </summary>
        MIROLIA_QUOTE_SERVER = siQuotes,
        /// <summary>
        /// Has the value 2, the same as siOrders. Both aliases reuse existing values, so their
        /// place after siMAX adds no new index and does not change the count.
        /// </summary>
        MIROLIA_ORD_SERVER = siOrders,
    }

    /// <summary>
    /// The three units take 0 to 2, and sluMAX is 3.
    /// </summary>
    [Guid("24FCA134-9C5F-4E8D-9233-6A6225EC39E4")]
    public enum enumStopLimitUnit
    {
        sluILG = -1,
        
        sluPrice = 0,
        
        sluCurrency = 1,
        
        sluPips = 2,
        
        sluMAX = 3,
    }

    /// <summary>
    /// Only two methods exist, 0 and 1, so smMAX is 2.
    /// </summary>
    [Guid("A419FD16-FA02-4AB4-9A65-B3942008880A")]
    public enum enumStopMethod
    {
        smILG = -1,
        
        smDefault = 0,
        
        smTradeThrough = 1,
        
        smMAX = 2,
    }

    [Guid("A419FD16-FA02-4AB4-9A65-B3942008880B")]
    public enum enumTimeZone
    {
        /// <summary>
        /// With no explicit values the members are numbered from 0: tzEastern is 0 and tzLocal is
        /// 1.
        /// </summary>
        tzEastern,

        tzLocal,
    }

    /// <summary>
    /// Each member is a separate power of two, so members can be ORed together and tested with a
    /// bitwise AND. For example, vifName | vifVersion | vifPath gives 11, and 11 &amp; vifDate
    /// gives 0, so that combination does not include the date.
    /// </summary>
    [Guid("670D724F-DA8C-4366-A39B-82F662340C62")]
    public enum enumVerInfoFlags
    {
        vifName = 1,

        vifVersion = 2,

        vifDate = 4,

        vifPath = 8,
    }
}
