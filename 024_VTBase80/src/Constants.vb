Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices

''' <summary>
''' These values are shared by the program's components, so an existing number must not be reused or
''' changed. A new command takes the next free value, 47. The Guid fixes the type's identity for COM
''' interop and must stay the same.
''' </summary>
<Guid("C2B42DED-08D2-4F4C-A6B8-4254BB5309A5")> _
Public Enum enuCommandId
    enuNone = 0
    enuExit = 1
    enuModeChange = 2
    enuModeChangeProgramatically = 3
    enuCloseProfile = 4
    enuOpenProfile = 5
    enuSelectProfile = 6
    enuCopyProfile = 7
    enuNewProfile = 8
    enuImportProfile = 9
    enuDataPeriods_Update = 10
    enuProfile_EditStrategy = 11
    enuViewTODOList = 12
    enuViewPatternSettings = 13
    enuContinueTODOList = 14
    enuFL_EditSymbols = 15
    enuFL_RemoveSymbols = 16
    enuFL_DeleteData = 17
    enuMDI_ViewDataSettings = 18
    enuMDI_ViewBrokerageSettings = 19
    enuMenuReloadData = 20
    enuReloadAllData = 21
    enuSymbolReloadData = 22
    enuViewOptionChain = 23
    enuUpdateAllSessions = 24
    enuSymbolUpdateAllSessions = 25
    enuFL_ConfigureFL = 26
    enuUpdatePortfolio = 27
    enuTrainNeuralNetwork = 28
    enuFLResort = 29
    enuRunPortfolioSimulation = 30
    enuCallFreeKeepGetReferences = 31
    enuFL_SetQuickChart = 32
    enuMDI_PrintReports = 33
    enuCalculateGroupStatistics = 34
    enuSaveMapAs = 35
    enuTimeframesToVote = 36
    enuOpenMap = 37
    enuNewMap = 38
    enuImportSymbols = 39
    enuConnectToDatafeed = 40
    enuDisconnectFromDatafeed = 41
    enuOpenHandle = 42
    enuCloseHandle = 43
    enuRequestData = 44
    enuInitializeRealTime = 45
    enuRolloverContracts = 46
End Enum

''' <summary>
''' This starts at 1, so a variable left at its default of 0 holds no named member. The same holds
''' for every enum here whose first value is 1.
''' </summary>
<Guid("0CEA1898-BA72-4712-83F2-64C500915615")> _
Public Enum enuCommissionReference
    enuShareContract = 1
    enuTrade = 2
    ' The same members under the names the brokerage engine uses.
    cmRefTrade = enuTrade
    cmRefShares = enuShareContract
End Enum

<Guid("F1BBF97F-C325-419A-850E-A49B3A84408A")> _
Public Enum enuDPCalculationType
    enuDPCalculationTypeVolatility = 1
    enuDPCalculationTypeTrendLines = 2
    enuDPCalculationTypePivotPoints = 3
    enuDPCalculationTypeMedian = 4
    enuDPCalculationTypeSimpleMovAvg = 5
    enuDPCalculationTypeCOTNetLongData = 6
    enuDPCalculationTypePointAndFigure = 7
    enuDPCalculationSWLevels = 8
    enuDPCalculationEquityCurve = 9
    enuDPCalculationOptionPLCurve = 10
    enuDPCalculationWildersPivots = 11
    enuDPCalculationDynamicTarget = 12
    ' The names the voting engine (018) uses for these values:
    OTDPVolatility = enuDPCalculationTypeVolatility
    ' Wilder's volatility is his average true range.
    ATR = enuDPCalculationTypeVolatility
    TMRAverageTrueRange = enuDPCalculationTypeVolatility
    OTDPTrendLines = enuDPCalculationTypeTrendLines
    OTDPZigZags = enuDPCalculationTypePivotPoints
    CALC_ZIGZAGS = enuDPCalculationTypePivotPoints
    FSMovingAvg = enuDPCalculationTypeSimpleMovAvg
    OTDPMedian = enuDPCalculationTypeMedian
    OTDPCOTData = enuDPCalculationTypeCOTNetLongData
    OTDPPtAndFigure = enuDPCalculationTypePointAndFigure
    OTDPSWLevels = enuDPCalculationSWLevels
    enuSwingLevels = enuDPCalculationSWLevels
    OTEquityCurve = enuDPCalculationEquityCurve
    OTOptionP_LCurves = enuDPCalculationOptionPLCurve
    OTWildersPivots = enuDPCalculationWildersPivots
    OTDynamicTarget = enuDPCalculationDynamicTarget
    ' The names the voting engine (018) uses for these values:
    ' The voting priority of the strategies' signals (no calculation gives it):
    votingPriority = 13
End Enum

<Guid("AD41D70B-814E-4AC6-B89E-04E21589BB99")> _
Public Enum enuDPConfirmation
    enuDPConfirmationTimeFrame = 0
    enuDPConfirmationIndex = 1
    enuDPConfirmationSector = 2
    enuDPConfirmationGroup = 3
    enuDPConfirmationSubGroup = 4
    ' The names the other parts use for these values:
    Current = enuDPConfirmationTimeFrame
    ' The names the voting engine (018) uses for these values:
    ' The same symbol in another time frame:
    None = enuDPConfirmationTimeFrame
    enuNone = enuDPConfirmationTimeFrame
    dfcNone = enuDPConfirmationTimeFrame
    UnConfirmed = enuDPConfirmationTimeFrame
    DP_EOD_ONLY = enuDPConfirmationTimeFrame
    enuUseMarketPeriodicity = enuDPConfirmationTimeFrame
End Enum

<Guid("33A73A0A-3B78-41F8-9523-2EE2FBEE3552")> _
Public Enum enuDataChangedType
    enuRTData_SeizeDPUsage = 1
    enuRTData_DPChanged = 2
    enuRTData_ReduceBarsPC = 3
    enuRTData_StatusChanged = 4
    enuRTData_StatusChangedPC = 5
End Enum

<Guid("7CE6701A-1A7B-4691-91EB-DD03D664610F")> _
Public Enum enuDeleteData
    enuDeleteNRecords = 0
    enuDeletePastDate = 1
    enuDeleteAll = 2
End Enum

<Guid("2CE035A1-5E80-438E-A210-A2B5E2BBEFE4")> _
Public Enum enuDirection
    enuDirectionDown = 0
    enuDirectionUp = 1
End Enum

<Guid("AA8756EB-4C00-4CF4-83A2-A2146AB86575")> _
Public Enum enuDrawCommand
    enuDrawPointer = 0
    enuDrawSupport = 1
    enuDrawRay = 2
    enuDrawLine = 3
    enuDrawSegment = 4
    enuDrawAlert = 5
    enuDrawEights = 6
    enuDrawFibonacciRetracement = 7
    enuDrawRewardRisk = 8
    enuDrawText = 9
    enuDrawLongSignal = 10
    enuDrawShortSignal = 11
    enuDrawReinforcingLongSignal = 12
    enuDrawReinforcingShortSignal = 13
    enuDrawDelete = 14
    enuDrawPriceMagnet = 15
    enuDrawProp = 16 'to chane graphic properies according with the pointer
    enuDrawPublish = 17 'private-public
    enuDrawFulcrum = 18
    enuRegressionChannel = 19
    enuPitchfork = 20
    enuFibonacciArc = 21
    enuGannFan = 22
    enuTironeLevels = 23
    enuDrawCycleLines = 24
    enuDrawFibonacciExt = 25
    enuDrawArc = 26
    enuDrawEllipse = 27
    enuDrawRectangle = 28
    enuDrawParallelLines = 29
    enuDrawVLine = 30
    enuDrawArrow = 31
    enuDrawTarget = 32
    enuDrawInRange = 33
    enuDrawOutRange = 34
End Enum

''' <summary>
''' Success is 0 and every failure is negative, so a result below zero means an error. The numbers
''' skip from -60 to -70, so -61 through -69 belong to no member.
''' </summary>
<Guid("257644E9-0771-4E9E-906C-D0BDADBB5499")> _
Public Enum enuErrorCode
    enuSuccess = 0
    enuErrorServerBusy = -1
    enuErrorTooManyConnections = -2
    enuErrorAlreadyConnected = -3
    enuErrorWrongUserName = -4
    enuErrorWrongPassword = -5
    enuErrorWrongUserNamePassword = -6
    enuErrorClosedByAdmin = -7
    enuErrorServerNotAvailable = -8
    enuErrorNotEntitled = -9
    enuErrorAddressChange = -10
    enuErrorNotEndOfDay = -11
    enuErrorNotConnected = -12
    enuErrorMemoryAlloc = -13
    enuErrorNotSupported = -14
    enuErrorNotInitialized = -15
    enuErrorInvalidParam = -16
    enuErrorInvalidHostAddress = -17
    enuErrorConnRefused = -18
    enuErrorWinsock = -19
    enuErrorProxy = -20
    enuErrorServerClosed = -21
    enuErrorTooManySymbols = -22
    enuErrorInvalidSymbol = -23
    enuErrorConnectTimeout = -24
    enuErrorLoginCancelledByUser = -25
    enuErrorInvalidProgID = -26
    enuErrorUnknown = -27
    enuErrorAccountViolation = -28
    enuErrorBadResponse = -29
    enuErrorBadData = -30
    enuErrorFatal = -31
    enuErrorComponentNotRegistered = -32
    enuErrorPasswordLockedTooManyLoginFailures = -33
    enuErrorPasswordExpired = -34
    enuErrorAccessDenied = -35
    enuErrorAPINotInstalled = -36
    enuErrorAPIInstallationCorrupted = -37
    enuErrorAPIIncorrectVersion = -38
    enuErrorUserWorkOffline = -39
    enuErrorAPIInstallationEnforced = -40
    enuErrorProgramaticDisconnect = -41
    enuErrorBadProductId = -42
    enuErrorSlaveRetryingConnection = -43
    enuErrorDisconnectedFromStreamingServer = -44
    enuErrorDisconnectedFromHistoryServer = -45
    enuErrorStreamingServerConnection = -46
    enuErrorHistoryServerConnection = -47
    enuErrorStreamingServerCRC = -48
    enuErrorHistoryServerCRC = -49
    enuErrorStreamingServerDropPacket = -50
    enuErrorHistoryServerDropPacket = -51
    enuErrorStreamingServerDataLen = -52
    enuErrorHistoryServerDataLen = -53
    enuErrorStreamingServerDropRequestOut = -54
    enuErrorHistoryServerDropRequestOut = -55
    enuErrorStreamingServerDropRequestIn = -56
    enuErrorHistoryServerDropRequestIn = -57
    enuErrorStreamingServerSlaveRetryConnection = -58
    enuErrorHistoryServerSlaveRetryConnection = -59
    enuErrorStreamingServerServerFull = -60
    enuErrorHistoryServerServerFull = -70
    enuErrorStreamingServerStackFull = -71
    enuErrorHistoryServerStackFull = -72
    enuErrorStreamingServerUnknown = -73
    enuErrorHistoryServerUnknown = -74
    enuErrorSetServerInsterestTimeout = -75
End Enum

<Guid("DA38B627-E411-439d-9500-AA7596A62612")> _
Public Enum enuFLColumnClass
    enucolumnClassNone = 0
    enuColumnClassVisual = 1
    enuColumnClassProfile = 2
    enuColumnClassDatabase = 3
    enuColumnClassIntraday = 4
    enuColumnClassMTSignal = 5
End Enum

''' <summary>
''' Each grid is its own bit, so grids combine into one mask, e.g. GRID_FOCUS Or GRID_WATCH is 17.
''' </summary>
<Guid("5426EC6E-348C-447E-8331-0BB1B62CF0CC")> _
Public Enum enuFLGrid
    GRID_FOCUS = 1
    GRID_EASY = 2
    GRID_USER = 4
    GRID_WORDEN = 8
    GRID_WATCH = 16
    GRID_GROUP = 32
End Enum

''' <summary>
''' Each field is its own bit, so fields combine with Or and are tested with And. enuFieldAll is
''' Int32.MaxValue with all 31 low bits set, so it also covers bits added later up to 1073741824.
''' The next free bit is 33554432.
''' </summary>
<Guid("56329E9E-DCF6-4932-A1F7-D41F58EF575E")> _
Public Enum enuField
    enuFieldOpen = 1
    enuFieldHigh = 2
    enuFieldLow = 4
    enuFieldLast = 8
    enuFieldPrevClose = 16
    enuFieldBid = 32
    enuFieldAsk = 64
    enuFieldVolume = 128
    enuFieldOpenInt = 256
    enuFieldTradeSize = 512
    enuFieldBidSize = 1024
    enuFieldAskSize = 2048
    enuFieldBidExchange = 4096
    enuFieldAskExchange = 8192
    enuFieldTradeTime = 16384
    enuField52WeekHigh = 32768
    enuField52WeekLow = 65536
    enuFieldNet = 131072
    enuFieldNetPct = 262144
    enuFieldBidIndicator = 524288
    enuFieldSymbolType = 1048576
    enuFieldExLast = 2097152
    enuFieldClose = 4194304
    enuFieldBidTime = 8388608
    enuFieldAskTime = 16777216
    enuFieldAll = 2147483647
End Enum

''' <summary>
''' Values are implicit, 0 through 6 in listed order, so inserting a member renumbers every one
''' after it.
''' </summary>
<Guid("34B49C40-EC39-4DE6-A80A-30AC5D699011")> _
Public Enum enuFieldType
    enuFieldTypeString = 0
    enuFieldTypeDate
    enuFieldTypeBoolean
    enuFieldTypeLong
    enuFieldTypeSingle
    enuFieldTypeDouble
    enuFieldTypeBinary
    ' The names the voting engine (018) uses for these values:
    enuBoolean = enuFieldTypeBoolean
    enuLong = enuFieldTypeLong
    enuDouble = enuFieldTypeDouble
End Enum

<Guid("68F03E18-4D17-4103-A11B-CBC9184673F9")> _
Public Enum enuFillStyle
    enuFillStyleTransparent = 1
    enuFillStyleOpaque = 2
End Enum

Public Enum enuFilledPriceType
    FilledWithClose
    FilledWithOpen
    FilledWithStop
    FilledWithLimit
End Enum

''' <summary>
''' Only the first member is numbered and the rest count up from 200, so enuLinePropDate1 is 209 and
''' enuLinePropEndTBO is 228. Inserting a member in the middle shifts all later values. The same
''' names in enuOutRangeProp have other numbers; there enuLinePropDate1 is 3.
''' </summary>
<Guid("9026855F-827D-4E1D-97CD-F89F9C0AD1E4")> _
Public Enum enuFulcrumProp
    enuLinePropTradingCushionWidth = 200
    enuLinePropTradingCushionColor
    enuLinePropTradingCushionStyle
    enuLinePropFulcrumCushionWidth
    enuLinePropFulcrumCushionColor
    enuLinePropFulcrumCushionStyle
    enuLinePropFulcrumWidth
    enuLinePropFulcrumColor
    enuLinePropFulcrumStyle
    enuLinePropDate1
    enuLinePropDate2
    enuLinePropDateMid
    enuLinePropPrice1
    enuLinePropPrice2
    enuLinePropPriceMid
    enuLinePropTag
    enuLinePropTradingCushion
    enuLinePropFulcrumCushion
    enuLinePropTradingCushionUnit
    enuLinePropFulcrumCushionUnit
    enuLinePropTradingCushionActive
    enuLinePropFulcrumCushionActive
    enuLinePropATRPeriods
    enuLinePropTradeCondition
    enuLinePropDateActivated
    enuLinePropDateExpired
    enuLinePropExpired
    enuLinePropEditingTradingParams
    enuLinePropEndTBO
End Enum

<Guid("960A5423-B111-4F25-A0F4-B1038443C7A3")> _
Public Enum enuGlobalCurrencyIndicator
    ''' <summary>
    ''' enuInvalid is 0, the default of an unset variable, so a field never assigned reads as
    ''' invalid. enuHigherTimeframesMethod, enuModelingDataUpdate and enuNTBCalcPrice follow the
    ''' same rule.
    ''' </summary>
    enuInvalid = 0
    enuGlobalCurrencyBase
    enuGlobalCurrencyCounter
    enuGlobalCurrencyNotPresent
    ' The names the other parts use for these values:
    GLOBAL_CURRENCY_INDICATOR_USD = enuGlobalCurrencyBase
    GLOBAL_CURRENCY_INDICATOR_NOT_USD = enuGlobalCurrencyCounter
    GLOBAL_CURRENCY_INDICATOR_OTHER = enuGlobalCurrencyNotPresent
    ' The names the voting engine (018) uses for these values:
    enuGlobalCurrencyUSD = enuGlobalCurrencyBase
End Enum

''' <summary>
''' The two explicit values put the implicit ones at -9997 through -9992, so
''' enuGraphPropShowAcrossAllTimeframes is -9992. This range stays apart from the 0 to 12 of
''' enuOutRangeProp and the 200 to 228 of enuFulcrumProp. enuGraphPoints here is -9994, not the 12
''' of the same name in enuOutRangeProp.
''' </summary>
<Guid("21B1AE44-28D8-48C7-91F0-5B96216EA7FD")> _
Public Enum enuGraphProp
    enuGraphPropChartZone = -9999
    enuGraphPropDataPeriod = -9998
    enuGraphPropDataCompression
    enuGraphType
    enuGraphActive
    enuGraphPoints
    enuGraphTPExchange
    enuGraphPropShowAcrossAllTimeframes
End Enum

''' <summary>
''' Values run 0 to 34 in listed order and do not line up with enuDrawCommand or enuPCDGraphMode.
''' enuGraphTypeLine is 2, enuDrawLine is 3 and enuGraphModeLine is 1, so converting between them
''' needs an explicit mapping, not a cast.
''' </summary>
<Guid("358A2402-8C28-401E-96E7-91984D047640")> _
Public Enum enuGraphType
    enuGraphTypeOther = 0
    enuGraphTypeText
    enuGraphTypeLine
    enuGraphTypeSegment
    enuGraphTypeRay
    enuGraphTypeSupport
    enuGraphTypeSystem
    enuGraphTypeEights
    enuGraphTypeAlert
    enuGraphTypeSignalsArray
    enuGraphTypeSignal
    enuGraphTypeZigZag
    enuGraphTypeFibonacciRetracement
    enuGraphTypeRewardRisk
    enuGraphTypePatternAssistant
    enuGraphTypeChart
    enuGraphTypeEquityCurve
    enuGraphTypeFulcrum
    enuGraphTypeStrategyFinderCurve
    enuGraphTypePitchfork
    enuGraphTypeRegressionChannel
    enuGraphTypeFibonacciArc
    enuGraphTypeGannFan
    enuGraphTypeTironeLevels
    enuGraphTypeCycleLines
    enuGraphTypeFibonacciExt
    enuGraphTypeRectangle
    enuGraphTypeEllipse
    enuGraphTypeArc
    enuGraphTypeParallelLines
    enuGraphTypeArrow
    enuGraphTypeVLine
    enuGraphTypeTarget
    enuGraphTypeInsideRange
    enuGraphTypeOutsideRange
    ' The names the other parts use for these values:
    IGraphEx = enuGraphTypeChart
End Enum

<Guid("D87FBFDA-D6F9-4716-AC44-7520CF1AB987")> _
Public Enum enuGroupVotingMethod
    enuMajority = 1
    enuAll = 2
    enuPercentage = 3
End Enum

<Guid("5FBFBEE3-43EA-4E50-99B6-B7DD3B45AC9C")> _
Public Enum enuHigherTimeframesMethod
    enuInvalid = 0
    enuAlign
    enuUsePreviousBar
    enuUseCurrentBar
End Enum

''' <summary>
''' enuImportTypeText is 2 and NUMBER_IMPORT_TYPES is 3, the count of real types from 0. A new type
''' goes just before NUMBER_IMPORT_TYPES, and enuImportInvalid stays outside the counted range.
''' </summary>
<Guid("BA9279B3-44A5-4330-8F00-B6D69FA80D74")> _
Public Enum enuImportType
    enuImportInvalid = -1
    enuImportTypeExcel = 0
    enuImportTypeMDB                    ' changed to "JET" from "Access"
    enuImportTypeText
    NUMBER_IMPORT_TYPES
End Enum

<Guid("B10748A3-BC96-4521-8738-7CCB940BAA8C")> _
Public Enum enuIndicatorType
    enuIndicatorTypeUnknown = 0
    enuIndicatorTypePriceBased
    enuIndicatorTypePriceEnvelope
    enuIndicatorTypeZeroBased
    enuIndicatorTypeOscillator
    enuIndicatorTypeLevel
    enuIndicatorTypeAccumulation
    enuIndicatorTypeCustomFilter
    enuIndicatorTypeVolumeBased
End Enum

''' <summary>
''' Each key is its own bit, so Shift with Ctrl is 3. enuMouseButtons follows the same rule.
''' </summary>
<Guid("503AA081-7377-4F77-A888-8BB24AB5113E")> _
Public Enum enuKeyMasks
    enuShiftMask = 1
    enuCtrlMask = 2
    enuAltMask = 4
End Enum

<Guid("3A8E1762-110C-4407-885B-BA4090E6E191")> _
Public Enum enuLineFlags As Short
    B = 22
    BF = 38
    ' The names the other parts use for these values:
    RectFrame = B
    FillRect = BF
End Enum

''' <summary>
''' enuLineStyleFirst and enuLineStyleSolid are both 0, and enuLineStyleLast is the literal 4, equal
''' to enuLineStyleDashDotDot. A loop from First to Last covers five styles, so a new style needs
''' Last raised by hand.
''' </summary>
<Guid("6789C5AF-6D27-4C0C-A558-2BC21FE5E365")> _
Public Enum enuLineStyle
    enuLineStyleFirst = 0
    enuLineStyleSolid = 0
    enuLineStyleDash
    enuLineStyleDot
    enuLineStyleDashDot
    enuLineStyleDashDotDot
    enuLineStyleLast = 4
    ' The names the voting engine (018) uses for these values:
    clSolid = enuLineStyleSolid
    clDash = enuLineStyleDash
End Enum

<Guid("902CD288-376A-45CB-95E5-B27ECA9D4F97")> _
Public Enum enuListRunOptions
    enuCurrentList = 1
    enuAllListsInProfile
End Enum

<Guid("11530525-8D02-41FF-9EAF-5BC2A24CCB85")> _
Public Enum enuLockType
    enuLockSymbolCurrent = 0
    enuLockSymbolSector
    enuLockSymbolGroup
    enuLockSymbolSubGroup
    enuLockSymbolIndex
    enuLockSymbolSymbol
End Enum

<Guid("7810AD09-5D6B-4580-ABC5-3A7187AC8F9B")> _
Public Enum enuMode
    STARTUP_MODE = 0
    REAL_MODE = 1
    LAB_MODE = 2
    GAME_MODE = 3
    AUTO_MODE = 4
    WELCOME_MODE = 5
    MARKET_MODE = 6
    SIGNALS_MODE = 7
    TRADES_MODE = 8
    REMOTE_MODE = 9
    SIMULATION_MODE = 10
    HOT_STRATEGY_FINDER_MODE = 11
    ' The names the other parts use for these values:
    ModeAnalysis = REAL_MODE
    ModeBacktest = LAB_MODE
    ModeGame = GAME_MODE
    ' The same members under the names the brokerage engine uses.
    normal = REAL_MODE
    RealTime = REAL_MODE
    RealTime_Trade = REAL_MODE
    RealTime_NoTrade = MARKET_MODE
    Lab = LAB_MODE
    game = GAME_MODE
    SIM = SIMULATION_MODE
    mdSim = SIMULATION_MODE
    EndOfDay = AUTO_MODE
    RecoveryBackfill = STARTUP_MODE
    ELITEREPLAY = REMOTE_MODE
    HTMLView = WELCOME_MODE
    ' The same members under the names the MB Trading client uses.
    Live = REAL_MODE
    Simulator = SIMULATION_MODE
    DailySimulator = EndOfDay
    ' The same members under the names the GXTrader (Transcend) client uses.
    enuModeSimulation = SIMULATION_MODE
    enuModeRealTime = REAL_MODE
    enuModeEndOfDay = AUTO_MODE
    ' The option data's modes under the names the data library (GalteRix) uses: live chains, and
    ' the two historical option studies that price contracts from modeled history.
    eRealTime = REAL_MODE
    eHistRiskArb = 12
    eHistDeltaNeutral = 13
    ' The names the voting engine (018) uses for these values:
    ' The optimizer's master process, with and without its own analysis:
    OptimizeMasterOn = 12
    OptimizeMasterOff = 13
End Enum

<Guid("38588533-9934-4daf-B838-4364DA490AA2")> _
Public Enum enuModelingDataUpdate
    enuInvalid = 0
    enuOnFirstUse = 1
    enuOpenProfile = 2
    enuManual = 3
End Enum

''' <summary>
''' Numbered by position from 0, so enuDefault is what an unset variable holds.
''' </summary>
Public Enum enuMoneyZoneBoundaries
enuDefault
enuWeekly
enuMonthly
enuQuartly
End Enum

<Guid("2322A2E6-7B70-4510-BC00-80827472A717")> _
Public Enum enuMoneyZoneHistorical
    enuHistorical
    enuCurrent
    enuAll
End Enum

<Guid("AD2CDBF0-E5A9-4ECE-AD19-4E290056BF40")> _
Public Enum enuMoneyZoneUnit
    enuMoneyZoneUnitNone
    enuMoneyZoneUnitTicksPerIncrement
    enuMoneyZoneUnitPointsPerIncrement
    enuMoneyZoneUnitIncrements
End Enum

<Guid("C789D2D3-8EB2-433D-B768-28672D8E2508")> _
Public Enum enuMouseButtons
    enuLeftButton = 1
    enuRightButton = 2
    enuMiddleButton = 4
End Enum

''' <summary>
''' Members are listed by name, not by value. Values run 0 to 15 plus 99 for enuCustom, so check for
''' a free number before adding one.
''' </summary>
<Guid("545C27A9-CD1E-4F0A-AAB1-0609ABA46AF8")> _
Public Enum enuMousePointers
    enuArrow = 1
    enuArrowHourGlass = 13
    enuArrowQuestion = 14
    enuCrossHair = 2
    enuCustom = 99
    enuDefault = 0
    enuHourGlass = 11
    enuIBeam = 3
    enuIconPointer = 4
    enuNoDrop = 12
    enuSizeAll = 15
    enuSizeNESW = 6
    enuSizeNS = 7
    enuSizeNWSE = 8
    enuSizePointer = 5
    enuSizeWE = 9
    enuUpArrow = 10
End Enum

''' <summary>
''' enuTZFirst follows enuTZInvalid and so is 0, and enuTZSystem shares that value. enuTZDateline is
''' 1 and enuTZTonga is 74, so First to Last spans 75 values including the system zone. enuTZLast is
''' tied to enuTZTonga by name, so a zone added after Tonga must also move enuTZLast.
''' </summary>
<Guid("028DB082-C177-404D-A88A-A347FB542680")> _
Public Enum enuNSTimeZone
    enuTZInvalid = -1
    enuTZFirst
    enuTZSystem = enuTZFirst
    enuTZDateline
    enuTZSamoa
    enuTZHawaiian
    enuTZAlaskan
    enuTZPacific
    enuTZMountain
    enuTZUSArizona
    enuTZCanadaCentral
    enuTZCentral
    enuTZMexico
    enuTZCentralAmerica
    enuTZEastern
    enuTZSAPacific
    enuTZUSIndiana
    enuTZAtlantic
    enuTZSAWestern
    enuTZPacificSA
    enuTZNewfoundland
    enuTZESouthAmerica
    enuTZSAEastern
    enuTZGreenland
    enuTZMidAtlantic
    enuTZAzores
    enuTZCapeVerde
    enuTZGMT
    enuTZGreenwich
    enuTZCentralEurope
    enuTZRomance
    enuTZCentralEuropean
    enuTZWEurope
    enuTZWCentralAfrica
    enuTZSouthAfrica
    enuTZEEurope
    enuTZGTB
    enuTZIsrael
    enuTZEgypt
    enuTZFLE
    enuTZEAfrica
    enuTZRussian
    enuTZIran
    enuTZCaucasus
    enuTZArab
    enuTZArabian
    enuTZArabic
    enuTZAfghanistan
    enuTZWestAsia
    enuTZEkaterinburg
    enuTZIndia
    enuTZNepal
    enuTZSriLanka
    enuTZCentralAsia
    enuTZNCentralAsia
    enuTZMyanmar
    enuTZSEAsia
    enuTZNorthAsia
    enuTZNorthAsiaEast
    enuTZTaipei
    enuTZWAustralia
    enuTZChina
    enuTZSingapore
    enuTZTokyo
    enuTZYakutsk
    enuTZKorea
    enuTZCenAustralia
    enuTZAUSCentral
    enuTZAUSEastern
    enuTZWestPacific
    enuTZVladivostok
    enuTZTasmania
    enuTZEAustralia
    enuTZCentralPacific
    enuTZFiji
    enuTZNewZealand
    enuTZTonga
    enuTZLast = enuTZTonga
    ' The same members under the names the brokerage engine uses.
    ntzUseDefault = enuTZSystem
    NSTimeZoneProfile = enuTZSystem
    ' The names the voting engine (018) uses for these values:
    TZ_Default = enuTZSystem
End Enum

<Guid("469B4167-72F1-40dd-952C-39160D7546F9")> _
Public Enum enuNTBCalcPrice
    enuInvalid = 0
    enuClose = 1        ' only calculate break above/below the CLOSE of the main line
    enuHighLow = 2      ' calculate OVER above the main line high and BELOW below the main line low
    enuOpenHighLowClose = 3
    ' The names the voting engine (018) uses for these values:
    Open = enuOpenHighLowClose
End Enum

<Guid("B23BE212-C9F1-4C85-9C75-0CD82C32276F")> _
Public Enum enuNeuralNetworkPass
    enuAnalyze = 0
    enuCollectDataInitialize = 1
    enuCollectData = 2
    enuCollectDataFinalize = 3
    enuTrain = 4
    enuTrainPerSymbol = 5
    ' The names the voting engine (018) uses for these values:
    nnPassNone = enuAnalyze
    enuNone = enuAnalyze
    nnPassInfluential = enuCollectDataInitialize
    nnPassData = enuCollectData
    nnPassTrain = enuCollectDataFinalize
    nnPassRerun = enuTrain
    ' Passes of their own: confirmation, and the optimizer's coarse, fine and final passes.
    nnPassConfirm = 6
    CoarseOptimizationCalculate = 7
    CoarseOptimizationAnalyze = 8
    FineOptimizationAnalyze = 9
    Final = 10
End Enum

<Guid("2C840640-85E3-4ff5-B92A-72A85060B9E7")> _
Public Enum enuOptionType
    enuUnknown = 0
    enuWeekly
    enuRegular
    enuQuarterly
    ' The names the other parts use for these values:
    NONE = enuUnknown
    Weekly = enuWeekly
    Monthly = enuRegular
    Quarterly = enuQuarterly
End Enum

''' <summary>
''' Success is 0 and failures are positive, the reverse of enuErrorCode.
''' </summary>
<Guid("B4C12F20-9329-4254-A62C-00EA3EBE8875")> _
Public Enum enuOrderModification
    enuOrderModificationSuccess = 0
    enuOrderModificationUnknownError
    enuOrderModificationAlreadyExecuted
    enuOrderModificationUnknownOrder
End Enum

<Guid("187FA5E8-2B95-4CAD-B82E-37F4BA77051B")> _
Public Enum enuOrderTimeFrame
    enuOrderTimeFrameGoodForDay = 1
    enuOrderTimeFrameGoodTillCancelled = 2
    enuOrderTimeFrameGoodForDayAfterHours = 3
    enuOrderTimeFrameGoodTillCancelledAfterHours = 4
    enuOrderTimeFrameImmediateOrCancel = 5
End Enum

''' <summary>
''' enuOrderTransactionsNone is 5 rather than 0, so 0 is not a member.
''' </summary>
<Guid("0522D2FE-CA6E-44D4-9700-FC70AB812A0D")> _
Public Enum enuOrderTransactions
    enuOrderTransactionsBuy = 1
    enuOrderTransactionsSell = 2
    enuOrderTransactionsSellShort = 3
    enuOrderTransactionsCover = 4
    enuOrderTransactionsNone = 5
    enuOrderTransactionsInLong = 6
End Enum

''' <summary>
''' Values are implicit, 0 to 12, and stored as Short.
''' </summary>
<Guid("66A60262-2805-4AAC-B7F9-CD7B91CC3879")> _
Public Enum enuOutRangeProp As Short
    enuLinePropStyle
    enuLinePropWidth
    enuLinePropColor
    enuLinePropDate1
    enuLinePropDate2
    enuLinePropPrice1
    enuLinePropPrice2
    enuLinePropPriceR1
    enuLinePropPriceR2
    enuLinePropTag
    enuLinePropAlert
    enuLinePropAlertEnabled
    enuGraphPoints
End Enum

' If we need to move these zones we need to remain in agreement with the public values
' at PCDConstants so I don't know how to proerly move these up the tree since the
' PCDConstants uses this
<Guid("382EA997-84B1-43EB-8ABA-65C1BC5634C4")> _
Public Enum enuPCDChartZone
    enuChartZoneNone = -1
    enuChartZoneSystemPlot = -2
    enuChartZonePricePlot = 1
    enuChartZonePriceScale
    enuChartZoneVolumePlot
    enuChartZoneVolumeScale
    enuChartZoneStops
    ''' <summary>
    ''' Setting 16 here makes the following members count on from it. enuChartZonePlot1 is 17, so
    ''' plot n is 16 + n and plot scale n is 32 + n; for example, enuChartZonePlotScale5 is 37. The
    ''' list ends with enuChartZoneChevron at 52. Changing 16 shifts every zone after it. No member
    ''' is 0 or 6 to 15.
    ''' </summary>
    enuNumPlotAreas = 16
    ' enuNumPlotAreas is used here instead of a 
    ' number of individual indicator plots in plot areas
    enuChartZonePlot1
    enuChartZonePlot2
    enuChartZonePlot3
    enuChartZonePlot4
    enuChartZonePlot5
    enuChartZonePlot6
    enuChartZonePlot7
    enuChartZonePlot8
    enuChartZonePlot9
    enuChartZonePlot10
    enuChartZonePlot11
    enuChartZonePlot12
    enuChartZonePlot13
    enuChartZonePlot14
    enuChartZonePlot15
    enuChartZonePlot16
    enuChartZonePlotScale1
    enuChartZonePlotScale2
    enuChartZonePlotScale3
    enuChartZonePlotScale4
    enuChartZonePlotScale5
    enuChartZonePlotScale6
    enuChartZonePlotScale7
    enuChartZonePlotScale8
    enuChartZonePlotScale9
    enuChartZonePlotScale10
    enuChartZonePlotScale11
    enuChartZonePlotScale12
    enuChartZonePlotScale13
    enuChartZonePlotScale14
    enuChartZonePlotScale15
    enuChartZonePlotScale16
    enuChartZoneFibST
    enuChartZoneFibMT
    enuChartZoneFibLT
    enuChartZoneChevron
End Enum

''' <summary>
''' The numbering starts at 1 and counts by position up to enuDrawWhite at 16, so reordering changes
''' the values.
''' </summary>
<Guid("D000BFE0-DD12-4238-90A9-4D3711C96772")> _
Public Enum enuPCDDrawMode
    enuDrawBlack = 1
    enuDrawNotMergePen
    enuDrawMaskNotPen
    enuDrawNotCopyPen
    enuDrawMaskPenNot
    enuDrawNot
    enuDrawXorPen
    enuDrawNotMaskPen
    enuDrawMaskPen
    enuDrawNotXorPen
    enuDrawNop
    enuDrawMergeNotPen
    enuDrawCopyPen
    enuDrawMergePenNot
    enuDrawMergePen
    enuDrawWhite
    ' The names the other parts use for these values:
    XorPen = enuDrawXorPen
End Enum

''' <summary>
''' Values run 0 to 31 by position. Some match enuDrawCommand and others do not: enuGraphModeDelete
''' is 14 like enuDrawDelete, but enuGraphModeText is 5 while enuDrawText is 9.
''' </summary>
<Guid("332E22E5-801B-4A7C-A52F-4AC75EA37AA0")> _
Public Enum enuPCDGraphMode
    enuGraphModeNone = 0
    enuGraphModeLine
    enuGraphModeSupport
    enuGraphModeSegment
    enuGraphModeRay
    enuGraphModeText
    enuGraphModeAlert
    enuGraphModeEights
    enuGraphModeLongSignal
    enuGraphModeReinforcingLongSignal
    enuGraphModeShortSignal
    enuGraphModeReinforcingShortSignal
    enuGraphModeFibonacciRetracement
    enuGraphModeRewardRisk
    enuGraphModeDelete
    enuGraphModeFulcrum
    enuGraphModePitchfork
    enuGraphModeRegressionChannel
    enuGraphModeFibonacciArc
    enuGraphModeGannFan
    enuGraphModeTironeLevels
    enuGraphModeCycleLines
    enuGraphModeFibonacciExt
    enuGraphModeArc
    enuGraphModeEllipse
    enuGraphModeRectangle
    enuGraphModeParallelLines
    enuGraphModeVLine
    enuGraphModeArrow
    enuGraphModeTarget
    enuGraphModeInRange
    enuGraphModeOutRange
    ' The names the other parts use for these values:
    Preview = enuGraphModeNone
End Enum

''' <summary>
''' The switches the program's setup (installer) takes on its command line: the install source
''' follows vbInstallParam; the futures setup adds one of the two module flags.
''' </summary>
Public Module modInstallParams
    Public Const vbInstallParam As String = "/source="
    Public Const vbFullOnly As String = "/futuresfull"
    Public Const vbHistoryOnly As String = "/futureshistory"
End Module
