''' <summary>
''' The indicator library that scripts, systems and calculations compute through (VTIndi80's
''' CIndicatorLib implements it). Each ind* function computes bars nStart onward into its ByRef
''' output arrays, which it sizes to the input when they are Nothing or shorter, and returns False
''' when the range or the data cannot give the indicator (for example a period longer than the
''' data). Most take the number of bars to compute after nStart; the element-wise math functions
''' and the few others whose callers pass the last index take lStart and lEnd, both included.
''' </summary>
Public MustInherit Class CIndicatorLibBase
    Implements INSIndicatorLib

    ''' <summary>
    ''' The exchange indMarketBreadth draws its series from; each member has an explicit value, 0 to
    ''' 2, so renaming keeps stored numbers valid while renumbering would not.
    ''' </summary>
    Public Enum enuMarketBreadthExchange
        NYSE = 0
        NASDAQ = 1
        AMEX = 2
    End Enum

    ''' <summary>
    ''' Which breadth series indMarketBreadth returns. Only ADLINE is given a value; each later
    ''' member is one more than the one before, so PercentOf50 is 1, BPI is 7 and VolatilityIndex is
    ''' 13. Inserting or moving a member shifts every value after it and changes what a stored or
    ''' passed number selects.
    ''' </summary>
    Public Enum enuMarketBreadthIndicator
        ADLINE = 0
        PercentOf50
        PercentOf150
        PercentOf200
        HLRatio2Week
        HLRatio4Week
        TraderIndex
        BPI
        McClellanOscillator
        McClellanSummationIndex
        PutCallRatioEquities
        PutCallRatioIndexes
        PutCallRatioTotal
        ''' <summary>
        ''' Last member, 13; a member appended after it takes 14 and leaves the existing values as
        ''' they are.
        ''' </summary>
        VolatilityIndex
    End Enum

    ' Moving averages and price transforms
    Public MustOverride Function indSimpleMovAvg(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Same parameters as indSimpleMovAvg above, as are the next three averages: start, count, one
    ''' input, one period, one output, so a caller can swap the kind of average without touching its
    ''' arguments.
    ''' </summary>
    Public MustOverride Function indExpMovAvg(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indWeightedMovAvg(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indTriangularMovingAverage(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indZeroLagExponentialMovingAverage(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Three Integer periods in the order fast, slow, efficiency; since all share one type, passing
    ''' them in another order compiles and gives a different average with no error.
    ''' </summary>
    Public MustOverride Function indMovingAverageAdaptive(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nFastPeriods As Integer, ByVal nSlowPeriods As Integer, ByVal nEffPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Reads high and low and fills upper then lower; unlike indPriceEnvelopes below it takes an
    ''' nOffset and separate percentages above and below instead of one fPercent.
    ''' </summary>
    Public MustOverride Function indMovingAverageEnvelope(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single, ByRef afUpper() As Single, ByRef afLower() As Single) As Boolean
    Public MustOverride Function indPriceEnvelopes(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal fPercent As Single, ByRef afUpper() As Single, ByRef afLower() As Single) As Boolean
    ''' <summary>
    ''' Takes no period, only the two price arrays and the output; indTypicalPrice and
    ''' indWeightedClose below add the close with otherwise the same layout.
    ''' </summary>
    Public MustOverride Function indMedianPrice(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indTypicalPrice(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indWeightedClose(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' One input and no period, with a start and count rather than the start and end index of the
    ''' element-wise group.
    ''' </summary>
    Public MustOverride Function indRunningAveragePrice(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean

    ' Highs, lows, channels and bands
    Public MustOverride Function indHighestHigh(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' The low counterpart of indHighestHigh, with identical parameters.
    ''' </summary>
    Public MustOverride Function indLowestLow(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Breaks the library's pattern: nPeriods comes before afData and the array is the function's
    ''' value, not a ByRef output beside a Boolean, so the class's False-on-failure rule does not
    ''' apply here.
    ''' </summary>
    Public MustOverride Function indMovingMaximum(ByVal nStart As Integer, ByVal nNum As Integer, ByVal nPeriods As Integer, ByVal afData() As Single) As Single()
    ''' <summary>
    ''' Same layout as indMovingMaximum: period before data, array returned as the value.
    ''' </summary>
    Public MustOverride Function indMovingMinimum(ByVal nStart As Integer, ByVal nNum As Integer, ByVal nPeriods As Integer, ByVal afData() As Single) As Single()
    ''' <summary>
    ''' High and low in, with a period and an nOffset, and two outputs in the order upper, lower.
    ''' </summary>
    Public MustOverride Function indDonchianChannels(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer, ByRef afUpper() As Single, ByRef afLower() As Single) As Boolean
    ''' <summary>
    ''' Four outputs in the order upper, standard deviation, middle, lower; all are Single(), so
    ''' passing them positionally in another order compiles and silently swaps the bands.
    ''' </summary>
    Public MustOverride Function indBollingerBands(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByVal fDeviations As Single, ByRef afUpper() As Single, ByRef afStdDev() As Single, ByRef afMiddle() As Single, ByRef afLower() As Single) As Boolean
    ''' <summary>
    ''' Three price inputs and one period, outputs upper then lower like the Donchian channels.
    ''' </summary>
    Public MustOverride Function indKeltnerChannel(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afUpper() As Single, ByRef afLower() As Single) As Boolean
    ''' <summary>
    ''' Outputs come lower, middle, upper, the reverse of indBollingerBands' upper-first order;
    ''' nLRPeriods, nSmoothingPeriods and nOffset all precede them.
    ''' </summary>
    Public MustOverride Function indStandardErrorBands(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nLRPeriods As Integer, ByVal nSmoothingPeriods As Integer, ByVal nOffset As Integer, ByRef afLower() As Single, ByRef afMiddle() As Single, ByRef afUpper() As Single) As Boolean
    ''' <summary>
    ''' Three outputs: upper and lower, then afATR as a third series from the same call.
    ''' </summary>
    Public MustOverride Function indVolatilityBreakoutRange(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal fRange As Single, ByRef afUpper() As Single, ByRef afLower() As Single, ByRef afATR() As Single) As Boolean
    ''' <summary>
    ''' A minimum and a maximum period instead of one, and three outputs: afHighIndex, afLowIndex
    ''' and afAverageRange.
    ''' </summary>
    Public MustOverride Function indRandomWalk(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nMinPeriods As Integer, ByVal nMaxPeriods As Integer, ByRef afHighIndex() As Single, ByRef afLowIndex() As Single, ByRef afAverageRange() As Single) As Boolean

    ' Momentum and oscillators
    Public MustOverride Function indMomentum(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Same start, count, input, period and output layout as indMomentum above; indRelStrengthIndex
    ''' below shares it too.
    ''' </summary>
    Public MustOverride Function indPriceRateOfChange(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indRelStrengthIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' A second Integer period, nStdDevPeriods, follows nPeriods; swapping the two compiles without
    ''' complaint.
    ''' </summary>
    Public MustOverride Function indRelativeVolatilityIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByVal nStdDevPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Two periods into one output; indPriceOscillator below takes exactly the same arguments, and
    ''' indMACDHistogram adds a third period.
    ''' </summary>
    Public MustOverride Function indMACD(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indMACDHistogram(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indPriceOscillator(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indDetrendedPriceOscillator(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Unlike its neighbours this takes lStart and lEnd, both included, with nPeriods before
    ''' afData; lStart 10 and lEnd 14 cover five bars, where a count-based call would pass a number
    ''' of bars instead of 14.
    ''' </summary>
    Public MustOverride Function indChandeMomentumOscillator(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' indTrix and indTrixMomentum share one layout: start, count, input, period, output.
    ''' </summary>
    Public MustOverride Function indTrix(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indTrixMomentum(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Three periods in the order K, slow K, D, and two outputs, %K first and %D second.
    ''' </summary>
    Public MustOverride Function indStochastic(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriodsK As Integer, ByVal nPeriodsKSlow As Integer, ByVal nPeriodsD As Integer, ByRef afPercK() As Single, ByRef afPercD() As Single) As Boolean
    ''' <summary>
    ''' indWillR and indCCI below take high, low and close with a single period and one output.
    ''' </summary>
    Public MustOverride Function indWillR(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indCCI(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indUltimateOscillator(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' One input and three outputs, afAroonUp, afAroonDown and then the oscillator itself in afOut,
    ''' all filled by one call.
    ''' </summary>
    Public MustOverride Function indAroonOscillator(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afAroonUp() As Single, ByRef afAroonDown() As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Reads high and close; indBearPower below reads low and close with otherwise the same
    ''' arguments.
    ''' </summary>
    Public MustOverride Function indBullPower(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indBearPower(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Needs all four prices, open, high, low and close, plus a period.
    ''' </summary>
    Public MustOverride Function indBalanceOfPower(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Reads high and low with three periods, nRVIPeriods, nStdDevPeriods and nMovAvgPeriods, in
    ''' that order.
    ''' </summary>
    Public MustOverride Function indInertia(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nRVIPeriods As Integer, ByVal nStdDevPeriods As Integer, ByVal nMovAvgPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' nLookBack is a second window, separate from the average's nPeriods.
    ''' </summary>
    Public MustOverride Function indMACrossOverCount(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByVal nLookBack As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indTrendIntensityIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indVerticalHorizontalFilter(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Period and nUnit come before the arrays, and afRef is the second series that afData is set
    ''' against; indBeta below keeps the same order without the unit.
    ''' </summary>
    Public MustOverride Function indRelativeStrength(ByVal nStart As Integer, ByVal nNum As Integer, ByVal nPeriods As Integer, ByVal nUnit As enuUnitType, ByVal afData() As Single, ByVal afRef() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indBeta(ByVal nStart As Integer, ByVal nNum As Integer, ByVal nPeriods As Integer, ByVal afData() As Single, ByVal afRef() As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Thirteen parameters: the four prices, a period, a value with its enuPriceUnit and an ATR
    ''' period, then the flags bUp and bCumulative before the single output.
    ''' </summary>
    Public MustOverride Function indGapCounter(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal fValue As Single, ByVal nUnits As enuPriceUnit, ByVal nATRPeriods As Integer, ByVal bUp As Boolean, ByVal bCumulative As Boolean, ByRef afOut() As Single) As Boolean

    ' Trend and directional movement
    Public MustOverride Function indADX(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afADX() As Single, ByRef afADXR() As Single, ByRef afPlusDI() As Single, ByRef afMinusDI() As Single) As Boolean
    ''' <summary>
    ''' Uses lStart and lEnd with nPeriods before the arrays, while indADX above uses nStart and a
    ''' count and fills afPlusDI and afMinusDI among its four outputs; indDirectionalIndexMinus
    ''' below has this same layout.
    ''' </summary>
    Public MustOverride Function indDirectionalIndexPlus(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indDirectionalIndexMinus(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Takes no period: fStep and fMax are Single settings of the calculation.
    ''' </summary>
    Public MustOverride Function indParabolicSAR(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal fStep As Single, ByVal fMax As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indChoppiness(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indTradingChannelIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Besides a period it takes fMargin, fPriceFactor and fCommission as Singles, with nPeriods
    ''' between the price factor and the commission.
    ''' </summary>
    Public MustOverride Function indCommoditySelectionIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal fMargin As Single, ByVal fPriceFactor As Single, ByVal nPeriods As Integer, ByVal fCommission As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Open, high, low and close plus a period and fLimitMove.
    ''' </summary>
    Public MustOverride Function indAccumulationSwingIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal fLimitMove As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Outputs are Integer arrays, anPeaks and anValleys, not Single series, so callers must pass
    ''' Integer() variables.
    ''' </summary>
    Public MustOverride Function indZigZag(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean

    ' Volatility
    Public MustOverride Function indWildersVolatility(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' High and low only, no close.
    ''' </summary>
    Public MustOverride Function indChaikinVolatility(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indVolatilityRatio(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Two periods with three price inputs; indVolatilityBreakout below adds the open.
    ''' </summary>
    Public MustOverride Function indVolatilityPriceRatio(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indVolatilityBreakout(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' High and low with two periods.
    ''' </summary>
    Public MustOverride Function indMassIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' No period: high and low only; indTradingRangeToClose below adds the close.
    ''' </summary>
    Public MustOverride Function indTradingRange(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indTradingRangeToClose(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByRef afOut() As Single) As Boolean

    ' Volume
    Public MustOverride Function indAccumDist(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Same inputs as indAccumDist above, high, low, close and volume, and no period parameter at
    ''' all.
    ''' </summary>
    Public MustOverride Function indChaikinOsc(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' nPeriods sits before the arrays here, while indMoneyFlowIndex below takes it after the
    ''' volume; an Integer in an array position fails to compile, so a mix-up is caught rather than
    ''' passing quietly.
    ''' </summary>
    Public MustOverride Function indChaikinMoneyFlow(ByVal nStart As Integer, ByVal nNum As Integer, ByVal nPeriods As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indMoneyFlowIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Close and volume only, no period; indNegVolumeIndex and indPosVolumeIndex below share this
    ''' layout.
    ''' </summary>
    Public MustOverride Function indOnBalanceVol(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indNegVolumeIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indPosVolumeIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Volume and two periods; indPercentageVolumeOscillator below takes the same arguments.
    ''' </summary>
    Public MustOverride Function indVolOsc(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afVolume() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indPercentageVolumeOscillator(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afVolume() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' nType is a plain Integer selector after the period; nothing in this signature limits its
    ''' values.
    ''' </summary>
    Public MustOverride Function indVolAccumulation(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer, ByVal nType As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indVolumePriceTrend(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Close and volume without a period, like indOnBalanceVol.
    ''' </summary>
    Public MustOverride Function indForceIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indEaseOfMovement(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indMarketFacilitationIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afVolume() As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Uses lStart and lEnd with nPeriods before the arrays and fills two outputs, afOut and
    ''' afTrigger.
    ''' </summary>
    Public MustOverride Function indKlingerOscillator(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afOut() As Single, ByRef afTrigger() As Single) As Boolean

    ' Statistics and regression
    Public MustOverride Function indStdDev(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Same arguments as indStdDev above; in this declaration the two differ only by name.
    ''' </summary>
    Public MustOverride Function indStdDevSample(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Two input series with one period; indCorrelation and indCorrelationNormalized below take the
    ''' same arguments.
    ''' </summary>
    Public MustOverride Function indCoVariance(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indCorrelation(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indCorrelationNormalized(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' indLinearRegressionLine and indLinearRegressionCurve take identical arguments, so only the
    ''' function chosen tells them apart.
    ''' </summary>
    Public MustOverride Function indLinearRegressionLine(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indLinearRegressionCurve(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' nPeriods precedes afData, and a second output, afIntercept, comes after the slope in afOut.
    ''' </summary>
    Public MustOverride Function indLinearRegressionSlope(ByVal nStart As Integer, ByVal nNum As Integer, ByVal nPeriods As Integer, ByVal afData() As Single, ByRef afOut() As Single, ByRef afIntercept() As Single) As Boolean
    ''' <summary>
    ''' One regression period and two moving-average periods, nMAPeriods1 then nMAPeriods2.
    ''' </summary>
    Public MustOverride Function indLinearRegressionSlopeHistogram(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByVal nMAPeriods1 As Integer, ByVal nMAPeriods2 As Integer, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' lStart and lEnd, both included, with nPeriods before afData.
    ''' </summary>
    Public MustOverride Function indTimeSeriesForecast(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Same index form with two periods, and two outputs, afOut then afTrigger.
    ''' </summary>
    Public MustOverride Function indForecastOscillator(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal afData() As Single, ByRef afOut() As Single, ByRef afTrigger() As Single) As Boolean

    ' Element-wise math (lStart to lEnd, both included)
    Public MustOverride Function indAbsoluteValue(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Like the rest of this group, one input and one output over lStart to lEnd; lStart 0 and lEnd
    ''' 9 cover the first ten elements.
    ''' </summary>
    Public MustOverride Function indACoSine(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indASine(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indATan(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' The one two-input function of the trigonometric set: afData1 and afData2 feed one output.
    ''' </summary>
    Public MustOverride Function indATan2(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indCoSine(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indCoSineH(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indSine(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indSineH(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indTan(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indTanH(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indExponential(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indLog(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indLog10(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indSquareRoot(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indFracPortion(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Output is an Integer array, anOut, unlike the Single outputs around it.
    ''' </summary>
    Public MustOverride Function indInteger(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef anOut() As Integer) As Boolean
    Public MustOverride Function indRoundTheArray(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' The exponent is a single Double passed before afData, not an array.
    ''' </summary>
    Public MustOverride Function indRaiseToPower(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal dExponent As Double, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' No period, unlike indSummation, indMidPoint and indMode below, which each take nPeriods
    ''' before afData although they sit in this element-wise group.
    ''' </summary>
    Public MustOverride Function indCumulativeSum(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indSummation(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    Public MustOverride Function indMidPoint(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
    ''' <summary>
    ''' Takes nType as an extra Integer selector after nPeriods; nothing in this signature limits
    ''' its values.
    ''' </summary>
    Public MustOverride Function indMode(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByVal nType As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean

    ' Market breadth: nBegin and nEnd come back as the first and last bar the series covers.
    Public MustOverride Function indMarketBreadth(ByVal nIndicator As enuMarketBreadthIndicator, ByVal nExchange As enuMarketBreadthExchange, ByVal oDP As CNSDPBase, ByRef afOut() As Single, ByRef nBegin As Integer, ByRef nEnd As Integer) As Boolean

End Class
