Option Strict On
''' <summary>
''' The values start at 1, so a zero-initialised variable of this type matches no member.
''' </summary>
<System.Runtime.InteropServices.Guid("1F36F172-B15E-4C66-A026-E3C334464136")> _
Public Enum enuAccountValues
	enuAccountValuesCashBalance = 1
	enuAccountValuesAccountValue = 2
	enuAccountValuesStockValue = 3
	enuAccountValuesAvailableCash = 4
	enuAccountValuesAvailableCashwoOpenOrders = 5
	enuAccountValuesAvailableCashForWithDrawal = 6
	enuAccountValuesAvailableCashForWithDrawalwoOpenOrders = 7
	enuAccountValuesStockBuyingPower = 8
	enuAccountValuesStockBuyingPowerwoOpenOrders = 9
	enuAccountValuesStockDayTradingBuyingPower = 10
	enuAccountValuesOptionBuyingPower = 11
	enuAccountValuesOptionValue = 12
	enuAccountValuesMarginableEquity = 13
	enuAccountValuesEquityWithLoan = 14
	enuAccountValuesInitMarginReq = 15
	enuAccountValuesUnalteredInitMarginReq = 16
	enuAccountValuesMaintMarginReq = 17
	enuAccountValuesUnalteredMaintMarginReq = 18
    enuAccountValuesNetLiquidation = 19
End Enum
<System.Runtime.InteropServices.Guid("C120FB13-A1DC-466B-B1D1-C169F8F7DFC1")> _
Public Enum enuChartField
	''' <summary>
	''' None is -1, below Open at 0, so a loop from 0 to enuChartFieldLastField never visits None.
	''' </summary>
	enuChartFieldNone = -1 'No Selection
	enuChartFieldOpen = 0 'Open Price
	enuChartFieldHigh = 1 'High Price
	enuChartFieldLow = 2 'Low Price
	enuChartFieldLast = 3 'Last Price -- between close and adjusted Close
	enuChartFieldPrevClose = 4 'Previous Close
	enuChartFieldVolume = 5 'Volume
	enuChartFieldOpenInt = 6 'Open Interest
	enuChartFieldNet = 7 'Net Change
	enuChartFieldNetPct = 8 'Net % Change
	
	enuChartField52WeekHigh = 9 '52 Week High
	enuChartField52WeekLow = 10 '52 Week Low
	
	enuChartFieldTradeTime = 11 'Trade Time
	enuChartFieldTradeSize = 12 'Last Trade Size (T & S)
	enuChartFieldBidIndicator = 13 'Bid Indicator - symbol
	enuChartFieldBid = 14 'Bid Px
	enuChartFieldAsk = 15 'Ask Px
	enuChartFieldBidSize = 16 'Bid Size
	enuChartFieldAskSize = 17 'Ask Size
	enuChartFieldBidExchange = 18 'Bid Current Exchange
	enuChartFieldAskExchange = 19 'Ask Current Exchange
	
	'11/14/06 - Introduced the bar fields - there was code in placed
	'to handle Fields, bar interval fields, but never a way to
	'select the bar interval fields - truly a "no mans land".  We placed the
	enuChartFieldBarOpen = 20 'Open
	enuChartFieldBarHigh = 21 'High
	enuChartFieldBarLow = 22 'Low
	enuChartFieldBarClose = 23 'Close
	enuChartFieldBarPrevClose = 24 'Previous Close
	enuChartFieldBarVolume = 25 'Volume
	enuChartFieldBarNet = 26 'Net Change
	enuChartFieldBarNetPct = 27 'Net % Change
	
	'In Sept2010... we add these here because the JNI assumes they are
	'show by default in IB Trader Workstation...
	enuChartFieldSymbol = 28 'Symbol of the Symbol (used for grouper in a linked IB Trader Wksta)
	enuChartFieldCountry = 29 'Country Code of this symbol (alternate reference field for grouper)
	enuChartFieldExchange = 30 'This Symbol's Exchange
	enuChartFieldType = 31 'This Securities Type (alternate reference field for grouper)
	
	'9/2009 This field is no longer avaiable from IB TWS - they threw it in as a 28th field
	'This is no longer a default reference field, now 30 fields are returned from IB TWS
	'and are mapped to the 29 available fields in IBDataSource.  There is no observable
	'place to populate the "close" value from IT TWS
	enuChartFieldClose = 32 'Close
	''' <summary>
	''' BarEnds and LastField share the value 33, so Enum.ToString on 33 may return either name.
	''' </summary>
	enuChartFieldBarEnds = 33 'BarEnds
	
	''' <summary>
	''' LastField must equal the highest field. For example, Dim a(enuChartFieldLastField) gives 34
	''' slots, 0 to 33, and a new field needs this raised.
	''' </summary>
	enuChartFieldLastField = 33
End Enum

<System.Runtime.InteropServices.Guid("2495CEF5-4C21-4355-A893-AFA5D4E3055C")> _
Public Enum enuChartType
	
	'Bar
	enuChartTypeBar = 0
	'Candle
	enuChartTypeCandle = 1
	'Line
	enuChartTypeLine = 2
	'Auto
	enuChartTypeAuto = 3
	
	' The names the chart core (039) uses for these values:
	eCandleStick = enuChartTypeCandle
	ePoint_End = enuChartTypeLine
End Enum

<System.Runtime.InteropServices.Guid("0FA4F4DF-2B97-4AAF-A0B8-92C88B7E6E8B")> _
Public Enum enuAITrain
	'0 = No Training, just Run with new data -- for real Time
	enuAITrainNone = 0
	'1 = Resume training neural networks
	enuAITrainResumeTraining = 1
	'2 = Full Retraining from Scratch.
	enuAITrainFull = 2
	' The names the chart core (039) uses for these values:
	FixedWeights = enuAITrainResumeTraining
	Trainable = enuAITrainFull
	' The names the voting engine (018) uses for these values:
	TrainNotCompleted = enuAITrainNone
	TrainCompleted = enuAITrainResumeTraining
	TrainPending = enuAITrainFull
	GA_NN = enuAITrainFull
	LGDS_Dynamic = enuAITrainResumeTraining
End Enum

'others...

<System.Runtime.InteropServices.Guid("7675E2E9-5406-4E1D-B3B2-CA6BB61E799A")> _
Public Enum enuBadTicksFilter
	''' <summary>
	''' The values start at 1, and this enuNone is 1 while enuAnalyzedStrategies.enuNone is 0, so
	''' both names must always be qualified.
	''' </summary>
	enuNone = 1
	enuDefault = 2
	enuVT7 = 3
	enuOT2008 = 4
	' The names the chart core (039) uses for these values:
	ControlsNBBOAggressive = enuDefault
	OT2008 = enuOT2008
	VT7 = enuVT7
	BadTicksFilterThresholdTime = enuNone
	' The names the voting engine (018) uses for these values:
	btfDefault = enuDefault
	btfVT = enuVT7
	btfOT2008 = enuOT2008
End Enum
<System.Runtime.InteropServices.Guid("34AC1DAD-A335-444B-A8CD-D29B0E96F623")> _
Public Enum enuChartSpeed
	enuAnalyzeEntireChart = 1
	enuVoteLineOnly = 2
	enuCacheSignals = 3
	enuFocusListSignalOnly = 4
	' The names the process library (020) uses for these values:
	' The whole chart is analyzed each time.
	Live = enuAnalyzeEntireChart
	' The names the chart core (039) uses for these values:
	ChartSpeedAnalyzeEntireChart = enuAnalyzeEntireChart
	ChartSpeedPoll = enuVoteLineOnly
	ChartSpeedCacheAllSignals = enuCacheSignals
	ChartSpeedFocusListSignalsOnly = enuFocusListSignalOnly
End Enum

<System.Runtime.InteropServices.Guid("20F29C33-F058-4929-B7E2-AE7EA620FB72")> _
Public Enum enuAnalyzedStrategies
	''' <summary>
	''' The values are implicit, 0 to 2, so a zeroed TypeAnalyzeSettings holds enuNone.
	''' </summary>
	enuNone
	enuAll
	enuSpecified
	' The names the process library (020) uses for these values:
	AnalyzedStrategies_None = enuNone
	AnalyzedStrategies_AllEnabled = enuAll
	AnalyzedStrategies_SomeEnabled = enuSpecified
End Enum

<System.Runtime.InteropServices.Guid("3C284DC9-6D05-4513-96DF-F40247072E68")> _
Public Enum enuCalculationType
	''' <summary>
	''' HitRate is 0 and APR is set to 2, so NetProfit is 3, AvgPerTrade is 4 and 1 is unused.
	''' Inserting a member after APR renumbers every later one.
	''' </summary>
	enuCalculationTypeHitRate
	enuCalculationTypeAPR = 2
	enuCalculationTypeNetProfit
	enuCalculationTypeAvgPerTrade
	' The names the voting engine (018) uses for these values:
	ptMaxProfit = enuCalculationTypeNetProfit
	' Net profit less the profit of holding the market over the same bars.
	enuDetrendedMarketTimingPerformance = 5
End Enum

<System.Runtime.InteropServices.Guid("065B0372-E0C4-44CD-ABC4-53353A919E08")> _
Public Enum enuCalculationMethod
	''' <summary>
	''' Net is 0 and Percent is 1, so a zeroed TypeTradeCommissions uses Net.
	''' </summary>
	enuCalculationMethodNet
	enuCalculationMethodPercent
    ' The names the other parts use for these values:
    enuFixedAmount = enuCalculationMethodNet
    enuPercentOfPrice = enuCalculationMethodPercent
    ' The same members under the names the brokerage engine uses.
    cmCalcFlatAmount = enuCalculationMethodNet
End Enum
<System.Runtime.InteropServices.Guid("9F94837A-DBC5-4EDF-8DAE-7B68BD3CB50D")> _
Public Enum enuBrokerHistory
	''' <summary>
	''' Bought is 1, and each later member counts up from it, ending with Other at 7.
	''' </summary>
	enuBrokerHistoryBought = 1
    enuBrokerHistorySold
    enuBrokerHistoryCashDividend
    enuBrokerHistoryCredit
    enuBrokerHistoryMargin
    enuBrokerHistoryOrderFlowRebate
    enuBrokerHistoryOther
End Enum
<System.Runtime.InteropServices.Guid("7FEC6BAB-FD69-4487-8580-A4D7C08819A0")> _
Public Enum enuBrokerService
	''' <summary>
	''' The values are implicit: Order 0, Prices 1, All 2.
	''' </summary>
	enuBrokerServiceOrder
	enuBrokerServicePrices
	enuBrokerServiceAll
End Enum

<System.Runtime.InteropServices.Guid("E9BF1618-0CE9-4A8E-BAA8-F3A177E91CEA")> _
Public Enum enuBarPos 'These are used to POSSITION a CHAR. and the numbers should stay this way!
	''' <summary>
	''' The values are implicit, Left 0, Middle 1 and Right 2, so reordering these lines changes the
	''' stored numbers.
	''' </summary>
	enuBarPosLeft 'The BarPos defines where on the bar the text will be placed.
	enuBarPosMiddle
	enuBarPosRight
End Enum

<System.Runtime.InteropServices.Guid("AF31E5E9-2308-453D-8FFC-F1545F005B2E")> _
Public Enum enuBoxStyle
    ''' <summary>
    ''' Both is 3, which equals Simple Or X numerically, although the enum carries no Flags
    ''' attribute.
    ''' </summary>
    enuBoxStyleNone = 0
    enuBoxStyleSimple = 1
    enuBoxStyleX = 2
    enuBoxStyleBoth = 3
End Enum
<System.Runtime.InteropServices.Guid("826D5A9E-E728-4C2E-93B1-72C85299FDAA")> _
Public Enum enuAllocationMode
	enuDefineSingleSymbolAllocation = 0
	enuDefineBuyingPower = 1
End Enum

<System.Runtime.InteropServices.Guid("7F83E597-504B-43C5-BC4F-B60CB8C8C3F5")> _
Public Enum enuBasketType
	enuBasketTypeEquallyWeighted = 1
	enuBasketTypeIndividual = 2
End Enum
<System.Runtime.InteropServices.Guid("825535DA-45EB-40C5-BA3A-7C4A55051A89")> _
Public Enum enuChartColorScheme
	''' <summary>
	''' Custom is 1 and the rest count up to BlackWhite at 6, which enuChartColorLast aliases, so a
	''' new scheme needs Last raised.
	''' </summary>
	enuChartColorSchemeCustom = 1
	enuChartColorSchemeNormal
	enuChartColorSchemeGrey
	enuChartColorSchemeReversed
	enuChartColorSchemeClasssicOT
	enuChartColorSchemeBlackWhite
	enuChartColorLast = 6
End Enum
