Imports VB = Microsoft.VisualBasic
'--------------------------------------------------------------------------------------------------
''' <summary>
''' Implicit values from 0 to 6, so enuParamTypeFloat is also the value of a zero-initialised field.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("1821E670-B42A-434D-BBB2-2A3DA905FC17")> Public Enum enuParamType
    enuParamTypeFloat
    enuParamTypeInteger
    enuParamTypeBoolean
    enuParamTypeString
    enuParamTypeEnum
    enuParamTypePeriod
    enuParamTypePlot
End Enum

''' <summary>
''' Negative values are the bar types not built on time. 0 is ticks, and 1 to 6 run from minutes to
''' yearly. enuPeriodInvalid (-100) and enuPeriodAll (255) sit well outside that range.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("FA70A643-7FCD-44F8-9B89-2345ECD3EFBC")> Public Enum enuPeriodicity
    enuPeriodInvalid = -100
    enuPeriodPointAndFigure = -6
    enuPeriodRenko = -5
    enuPeriodKagi = -4
    enuPeriodThreeLineBreak = -3
    enuPeriodRange = -2
    enuPeriodVolume = -1
    enuPeriodTicks = 0
    enuPeriodMinutes = 1
    enuPeriodDaily = 2
    enuPeriodWeekly = 3
    enuPeriodMonthly = 4
    enuPeriodQuarterly = 5
    enuPeriodYearly = 6
    enuPeriodAll = 255
    ' The names the other parts use for these values:
    Undefined = enuPeriodInvalid
    Tick = enuPeriodTicks
    Minute = enuPeriodMinutes
    Daily = enuPeriodDaily
    Weekly = enuPeriodWeekly
    Monthly = enuPeriodMonthly
    Quarterly = enuPeriodQuarterly
    Yearly = enuPeriodYearly
    AllData = enuPeriodAll
    Range = enuPeriodRange
    Renko = enuPeriodRenko
    Point = enuPeriodPointAndFigure
    Shares = enuPeriodVolume
    Candle = -7
    MonthlyDW = -8
    ' The same member under the name the order helpers use.
    None = enuPeriodInvalid
    ' The same members under the names the brokerage engine uses.
    OneDay = enuPeriodDaily
    OneMinute = enuPeriodMinutes
    Volume = enuPeriodVolume
End Enum

''' <summary>
''' Members share the enuLineProp prefix with enuTrendlineProp, but here they run from 0 to 9 while
''' those start at 100, so a name does not imply the same value in both enums.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("F2F1D0B2-2CB6-4DE7-907E-E26E7F97B17B")> Public Enum enuPitchforkProp
    enuLinePropLineWidth
    enuLinePropLineColor
    enuLinePropLinetyle
    enuLinePropDate1
    enuLinePropDate2
    enuLinePropDate3
    enuLinePropPrice1
    enuLinePropPrice2
    enuLinePropPrice3
    enuLinePropTag
End Enum

''' <summary>
''' enuNumPlotTypes follows the last real type, so its value 8 is the count of members 0 to 7; keep
''' it last when adding a type.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("A5BAEA7F-3CED-482F-ADA3-8599E5FC0ECE")> Public Enum enuPlotType
    enuPlotTypeNone
    enuPlotTypeSystem
    enuPlotTypeIndicator
    enuPlotTypeFilter
    enuPlotTypeStops
    enuPlotTypePatterns
    enuPlotTypeTradePlans
    enuPlotTypeMeasurement
    enuNumPlotTypes
End Enum

<Global.System.Runtime.InteropServices.Guid("791B88BB-5DA0-4FD9-8C14-0B6BF4CA3CCF")> Public Enum enuPlotScale 'scale units or natural units - select ie custom or price or volume from scale thing at left corne of the dc (sketch of little custom icon), dc is arrowed with lots of options for sizin and scaling, -Xin which you can select price etc - MiscTab in drawing tools
    enuPlotScaleCustom
    enuPlotScalePrice
    enuPlotScaleVolume
End Enum

<Global.System.Runtime.InteropServices.Guid("70CF049B-2F47-41EC-80F8-E11328A9D49C")> Public Enum enuPortSimCompareField
    ''' <summary>
    ''' enuNone and enuStart are both 0, so enuLongShort is 1 and a zero value reads as either name.
    ''' </summary>
    enuNone = 0
    enuStart = 0
    enuLongShort
    enuSymbol
    enuExchange
    enuAdvisor
    enuBTHR
    enuBTAPR
    enuBTNumLongs
    enuBTNumShorts
    enuBTNumTrades
    enuBTNumProfitableLongs
    enuBTNumProfitableShorts
    enuBTNumProfitableTrades
    enuBTNetProfit
    enuBTAvgProfitPerTrade
    enuBTNumDaysInTrade
    enuStrategy
    ''' <summary>
    ''' Equals enuStrategy (16), the last field, so it is an inclusive upper bound; it is not
    ''' updated when a field is added.
    ''' </summary>
    enuEnd = 16
End Enum


<Global.System.Runtime.InteropServices.Guid("5F143CCF-7324-4C2B-80C5-F3627CB069D5")> Public Enum enuSymbolSource
    enuPortfolio
    enuSymbolList
    enuSymbol
End Enum

<Global.System.Runtime.InteropServices.Guid("A894271A-9D7E-4143-848D-907BE207E0F4")> Public Enum enuPriceScalePosition
    enuPriceScaleRight
    enuPriceScaleLeft
End Enum

<Global.System.Runtime.InteropServices.Guid("1526D85F-06D0-45AC-B758-5F63A940692F")> Public Enum enuPriceUnit
    enuPriceUnitNone
    enuPriceUnitATR
    enuPriceUnitPercent
    enuPriceUnitPoints
    ' The names the other parts use for these values:
    ATR = enuPriceUnitATR
    Percent = enuPriceUnitPercent
    Shares = enuPriceUnitPoints
End Enum

''' <summary>
''' Lower numbers mean higher priority here, from High at 0 to Low at 2; enuPrioritySystem is 3,
''' numerically after Low.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("3F77E691-76C7-438B-B036-411AB3A7FC47")> Public Enum enuPriority
    enuPriorityHigh         ' Priority reserved for user interaction and important system processes
    enuPriorityNormal       ' Priority reserved for less important system processes, but important processes for VT to test properly
    enuPriorityLow          ' Priority reserved for very low-importance processes
    enuPrioritySystem
End Enum
''' <summary>
''' Bit flags meant to be combined with Or; every named member other than None and ALL is a single
''' bit.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("F699AFAC-7E41-4389-B051-B3F2291C29BC")> Public Enum enuProcessRequire
    None = 0
    [NotInDataEvent] = &H1                      'Must be safe to run when event FiringEvent_DatabaseSave is not firing
    [NotInAnalysisEvent] = &H2                  'Must be safe to run when event FiringEvent_Analyze is not firing
    [SameProfile] = &H4
    [SameMode] = &H8
    ''' <summary>
    ''' &amp;HF covers only the four requirement bits above; AllowDuringExiting and every later flag
    ''' are outside ALL.
    ''' </summary>
    [ALL] = &HF
    AllowDuringExiting = &H10                   'By default, no process will run while exiting is set - but an exception my be made for some processes AFTER exiting has been set.
    AllowOnlyOnce = &H20                        'Flag any processes that only want to run once ever.  OT will clear this flag if the process is running that runs more than once.  If the flag is set and the run is run more than once, it will log a warning.
    ' *** Required flags for a process should not be set by the initiator. ***
    EmptyCallstack = &H40                       'Don't allow a process to run holding other process as a child
    ' *** Attributes of a process should not be set by the initiator. ***
    NoUserInteraction = &H80              'Flagged on any processes that prevents user interaction (PCD's for now)
    AlwaysRunThroughTheQueue = &H100            'Even if all owned requirements are satisfied and the queue is empty, the process won't run right away.  It has to go through the Queue first
End Enum

''' <summary>
''' enuInvalid is -1, so enuEOD is 0 and a zero-initialised field reads as EOD, not as invalid.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("11A212CC-940D-4240-B8DF-A95704A470FF")> Public Enum enuProfileMode
    enuInvalid = -1
    enuEOD
    enuRT
    enuTest
    ' The names the other parts use for these values:
    ProfileModeTest = enuTest
    ' The same members under the names the brokerage engine uses.
    EOD = enuEOD
    ETF = enuRT
    SPT = enuTest
End Enum

''' <summary>
''' enuInvalid is -1, so enuStocks is 0 and a zero-initialised field reads as stocks.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("2A5422B7-0E70-4111-A7D6-A8F9B476205A")> Public Enum enuProfileType
    enuInvalid = -1
    enuStocks
    enuFutures
    enuFunds
    ' The same members under the names the brokerage engine uses.
    Futures = enuFutures
End Enum


''' <summary>
''' Success is 0. Every other result, including the pending and pre-submitted ones, is nonzero, so a
''' test against zero counts a pending order as not successful.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("E3544A85-8341-4D2D-9CCC-02F9D8265633")> Public Enum enuPlaceOrderResult
    enuPlaceOrderResultSuccess
    enuPlaceOrderResultUnknownError
    enuPlaceOrderResultUnknownSymbol
    enuPlaceOrderResultNotEnoughMoney
    enuPlaceOrderResultInvalidOrder
    enuPlaceOrderResultCantShort
    enuPlaceOrderResultNotUpTick
    enuPlaceOrderResultRejected
    enuPlaceOrderResultPendingSubmit
    enuPlaceOrderResultPendingCancel
    enuPlaceOrderResultPreSubmitted
End Enum

<Global.System.Runtime.InteropServices.Guid("CAC4C19C-0802-48A9-AE1B-416BDD2ED70D")> Public Enum enumVBAScriptType
    enuInvalid = 0
    enuIndicator = 1
    ''' <summary>
    ''' enuStartEnum (1) and enuEndEnum (16) mark the first and last real script types inclusively.
    ''' Adding a type means moving enuEndEnum and enuAny (17) by hand.
    ''' </summary>
    enuStartEnum = 1
    enuSystem = 2
    enuStop = 3
    enuFloatFunc = 4
    enuBoolFunc = 5
    enuTechFormula = 6
    enuColorChartsFunc = 7
    enuNamedFormulas = 8
    enuOmniPilot = 9
    enuFilter = 10
    enuTradePlans = 11
    enuMeasurement = 12
    enuSetupFunc = 13
    enuOptionTarget = 14
    enuTradeScopeFloat = 15
    enuTradeScopeBool = 16
    enuEndEnum = 16
    enuAny = 17
    ' The same members under the names the brokerage engine uses.
    enumVBAScriptType_TradePlan = enuTradePlans
End Enum

<Global.System.Runtime.InteropServices.Guid("8E926723-CA2F-4375-8ABC-AABC921E580D")> Public Enum enumShutdownMethod
    enuFileExit
    enuExitOT
    enuUnload
    enuEnd
    enuExitProcess
    enuWMCLOSE
End Enum

'--------------------------------------------------------------------------------------------------
<Global.System.Runtime.InteropServices.Guid("9177C9E6-BAAE-4FE5-A5DE-31311C6024B7")> Public Enum enuRecalcChart
    ''' <summary>
    ''' Bit flags; enuRecalcChartAll is 1 Or 2 = 3.
    ''' </summary>
    enuRecalcChartSystemPlot = 1
    enuRecalcChartRefresh = 2
    enuRecalcChartAll = enuRecalcChartRefresh Or enuRecalcChartSystemPlot
End Enum

<Global.System.Runtime.InteropServices.Guid("1B463070-9D80-4042-9388-EC78CBCDB78D")> Public Enum enuScanList
    enuScanListAll = 0
    enuScanListCurrent = 1
    enuScanListMySymbols = 2
    enuScanListSpecific = 3
    enuScanListFocusList = 4
    ' The names the orders' list filter uses (COrders.GetProfileFilter): the focus list, the
    ' active (current) list, the watch lists (the user's own symbols), all scan lists, and the
    ' list a simulation runs on.
    eslFocusList = enuScanListFocusList
    eslActiveList = enuScanListCurrent
    eslWatchLists = enuScanListMySymbols
    eslAllOmniScanLists = enuScanListAll
    eslSimulationList = 5
End Enum

<Global.System.Runtime.InteropServices.Guid("773DC1F5-AD68-468D-93B1-06ECE03C4F03")> Public Enum enuSignals
    ' *** NOTE ***  When modifying the CONTENTS of this Enum be sure to update g_bsigReversesSignal and any
    ' other methods that interpret this Enum!
    enuSignalsNone = 0
    ''' <summary>
    ''' Single-bit values so signals can be combined with Or; values 8 to 256 are unassigned.
    ''' </summary>
    enuSignalsLong = 1
    enuSignalsShort = 2
    enuSignalsExit = 4
    enuSignalsReinforcingLong = 512
    enuSignalsReinforcingShort = 1024
    enuSignalsTradingLong = 16384
    enuSignalsTradingShort = 32768
    ''' <summary>
    ''' Declared after the trading values but numerically lower: pending exit 2048, long 4096, short
    ''' 8192.
    ''' </summary>
    enuSignalsPendingLong = 4096
    enuSignalsPendingShort = 8192
    enuSignalsPendingExit = 2048
    ' The names the other parts use for these values:
    BuySignal = enuSignalsLong
    SellSignal = enuSignalsShort
    HollowSignal = 65536
    IndicatorBuySignal = 131072
    IndicatorSellSignal = 262144
    PauseUpSignal = 524288
    PauseDownSignal = 1048576
    ' The same members under the names the brokerage engine uses.
    enNone = enuSignalsNone
    EnterLong = enuSignalsLong
    EnterShort = enuSignalsShort
    EOD = enuSignalsExit
    FollowLong = enuSignalsTradingLong
    FollowShort = enuSignalsTradingShort
    BufferedFollowLong = enuSignalsPendingLong
    BufferedFollowShort = enuSignalsPendingShort
    PendingExitLong = enuSignalsPendingExit
    ReinforceLong1 = enuSignalsReinforcingLong
    ReinforceShort1 = enuSignalsReinforcingShort
    ChangeDirectonMask = enuSignalsLong Or enuSignalsShort
    ' Signals the alert managers tell apart that the list above lacks, on bits of their own.
    Buy_Area = 2097152
    Sell_Area = 4194304
    PartialBuy = 8388608
    PartialSell = 16777216
    BreakOut = 33554432
    Divergence = 67108864
    AreaMask = Buy_Area Or Sell_Area
    BoundaryMask = PartialBuy Or PartialSell
    BreakOutMask = BreakOut
    Target = Divergence
End Enum


<Global.System.Runtime.InteropServices.Guid("650FA7C6-8535-4762-BB13-6FD0FBE6EEF6")> Public Enum enuSymbolTestPriority
    enuPriorityChart
    enuPriorityManualTest
    enuPriorityTrain
    enuPriorityBulkChartPendingSignal
    enuPriorityBulkChartOpenTrade
    enuPriorityBulkPendingSignal
    enuPriorityBulkOpenTrade
    enuPriorityBulkChartNoPendingSignal
    enuPriorityBulkNewSignal
    enuPriorityBulk
End Enum


<Global.System.Runtime.InteropServices.Guid("5BB4B6CD-9457-4199-8A11-91C9811D515C")> Public Enum enuRTStartup
    enuAlways
    enuRTProfile
    enuManual
End Enum

<Global.System.Runtime.InteropServices.Guid("933FBCB9-D640-4FDB-8536-556E746ECCC6")> Public Enum enuRTStatusCode
    ''' <summary>
    ''' Each member chains from the one before, so Success is 1 and Reconnecting is 14; inserting
    ''' into the chain renumbers everything after it. A zero-initialised field reads as
    ''' enuRTNotInitialized.
    ''' </summary>
    enuRTFailure = -1
    enuRTNotInitialized = 0
    enuRTSuccess = enuRTNotInitialized + 1
    enuRTServerClosed = enuRTSuccess + 1
    enuRTLogoff = enuRTServerClosed + 1
    enuRTLogonFailed = enuRTLogoff + 1
    enuRTLogonOK = enuRTLogonFailed + 1
    enuRTMaxConnectionsReached = enuRTLogonOK + 1
    enuRTUserNotFound = enuRTMaxConnectionsReached + 1
    enuRTPasswordNotFound = enuRTUserNotFound + 1
    enuRTSymbolNotFound = enuRTPasswordNotFound + 1
    enuRTTimeout = enuRTSymbolNotFound + 1
    enuRTConnectFailed = enuRTTimeout + 1
    enuRTInitializePending = enuRTConnectFailed + 1
    enuRTDisconnected = enuRTInitializePending + 1
    enuRTReconnecting = enuRTDisconnected + 1
End Enum


<Global.System.Runtime.InteropServices.Guid("D83932CE-62C0-4310-990E-4BF6E01A20EC")> Public Enum enuStrategyExitType
    ''' <summary>
    ''' enuAny is 0 here and in enuStrategyOptimizationType, so a zero-initialised field means any.
    ''' </summary>
    enuAny
    enuMechanical
    enuNextPivotPoint
End Enum

<Global.System.Runtime.InteropServices.Guid("03F3321B-525A-4776-870F-01C36A745905")> Public Enum enuStrategyOptimizationType
    enuAny
    enuNonOptimized
    enuOptimized
End Enum

<Global.System.Runtime.InteropServices.Guid("FCCAE098-73D8-4699-8EF2-E4058C7CE6A2")> Public Enum enuSymbolClass
    ''' <summary>
    ''' Values are 0, 1, 2, 4 and 8, so every member after enuInvalid is a distinct bit; enuETF Or
    ''' enuOptionable gives 12.
    ''' </summary>
    enuInvalid
    enuDefault
    enuGroup
    enuETF = 1 << 2
    enuOptionable = 1 << 3
End Enum

<Global.System.Runtime.InteropServices.Guid("198420D4-34F7-48C3-862F-C3B2AE5A5AE6")> Public Enum enuSystemClass
    enuSystemClassOscillator
    enuSystemClassMovingAverage
    enuSystemClassTrend
    enuSystemClassPattern
    enuSystemClassDivergence
End Enum

<Global.System.Runtime.InteropServices.Guid("63A36ED4-53D7-43D0-A54A-F4BCE0706F56")> Public Enum enuSystemPalette
    enuSystemPaletteGreen
    enuSystemPaletteBrightPurple
    enuSystemPaletteDarkRed
    enuSystemPaletteDarkGrey
    enuSystemPaletteBrightRed
    enuSystemPaletteWhite
    enuSystemPaletteBlue
End Enum


''' <summary>
''' Stored as Short and starting at 100, so members run from 100 to 111, e.g. enuLinePropTag is 107.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("FAB544DD-60E4-4823-8A8E-4E96CF88A872")> Public Enum enuTrendlineProp As Short
    enuLinePropStyle = 100
    enuLinePropWidth
    enuLinePropColor
    enuLinePropDate1
    enuLinePropDate2
    enuLinePropPrice1
    enuLinePropPrice2
    enuLinePropTag
    enuLinePropAlert
    enuLinePropAlertEnabled
    enuGraphPoints
    enuInRange
End Enum

<Global.System.Runtime.InteropServices.Guid("5EA00E92-E81C-445D-BF6F-4246D81920D9")> Public Enum enuZOrder
    enuZOrderBack
    enuZOrderMiddle
    enuZOrderFront
    enuZOrderFrontFront
    ' The names the other parts use for these values:
    Charts = enuZOrderMiddle
    Texts = enuZOrderFrontFront
End Enum
