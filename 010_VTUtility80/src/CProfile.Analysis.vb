Imports VTBase80

''' <summary>
''' The analysis settings of the profile: the smallest timeframe it analyzes, how the bars of the
''' price-built periodicities are calculated, and the backtest the strategies are analyzed over
''' (its length, and how often it moves on).
''' </summary>
Partial Public Class CProfile

    Public Property MinPeriodicity As enuPeriodicity = enuPeriodicity.Daily
    Public Property MinCompression As Short = 1
    Public Property RenkoCalculationPrice As enuNTBCalcPrice = enuNTBCalcPrice.enuClose
    Public Property RangeBarCalculationPrice As enuNTBCalcPrice = enuNTBCalcPrice.enuHighLow
    Public Property PFCalculationPrice As enuNTBCalcPrice = enuNTBCalcPrice.enuHighLow

    ''' <summary>
    ''' The end of the backtest for a date: the start of the update period (day, week, month) the
    ''' date falls in, nOffset periods earlier.
    ''' </summary>
    Public Function CalculateBTEndDate(ByVal oTradePeriod As INSTradePeriodPC, ByVal dDate As Date, ByVal nUpdatePeriodicity As enuPeriodicity, ByVal nUpdateCompression As Short, ByVal nOffset As Integer) As Date
        Dim dEnd As Date = dDate.Date
        Dim nStep As Integer = Math.Max(1, CInt(nUpdateCompression))
        Select Case nUpdatePeriodicity
            Case enuPeriodicity.Weekly
                dEnd = dEnd.AddDays(-CInt(dEnd.DayOfWeek)).AddDays(-7 * nStep * nOffset)
            Case enuPeriodicity.Monthly
                dEnd = New Date(dEnd.Year, dEnd.Month, 1).AddMonths(-nStep * nOffset)
            Case enuPeriodicity.Quarterly
                dEnd = New Date(dEnd.Year, ((dEnd.Month - 1) \ 3) * 3 + 1, 1).AddMonths(-3 * nStep * nOffset)
            Case enuPeriodicity.Yearly
                dEnd = New Date(dEnd.Year, 1, 1).AddYears(-nStep * nOffset)
            Case Else
                dEnd = dEnd.AddDays(-nStep * nOffset)
        End Select
        Return dEnd
    End Function

    ''' <summary>
    ''' The analysis settings from the profile's Analysis section: every strategy, statistics at
    ''' the last bar, a floating backtest of BTLength days ending at the update period of the
    ''' market date (weekly by default). True when they were read.
    ''' </summary>
    Public Function GetAnalyzeSettings(ByVal oTradePeriod As INSTradePeriodPC, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean
        Dim oIni As VCheck.CIni = modUtilityMain.goProfileIni
        Dim dMarket As Date = If(FixedMarketDate, MarketDate, Now)

        With tSettings
            .bFixedMarketDate = FixedMarketDate
            .dMarketDate = dMarket
            .nAnalyzedStrategies = enuAnalyzedStrategies.enuAll
            .bStatsAtLastBar = True
            .dStatsDate = dMarket
            .nUpdatePeriodicity = enuPeriodicity.Weekly
            .nUpdateCompression = 1
            .nLenBT = 365
            .nLenFT = 0
            .bFloatingBacktest = True
            .bOptimizeAsNeeded = True
            If oIni IsNot Nothing Then
                .nLenBT = oIni.LoadData("Analysis", "BTLength", .nLenBT)
                .nLenFT = oIni.LoadData("Analysis", "FTLength", .nLenFT)
                .bFloatingBacktest = oIni.LoadData("Analysis", "FloatingBacktest", .bFloatingBacktest)
                .bDynamicBacktest = oIni.LoadData("Analysis", "DynamicBacktest", False)
                .nUpdatePeriodicity = CType(oIni.LoadData("Analysis", "UpdatePeriodicity", CInt(.nUpdatePeriodicity)), enuPeriodicity)
                .dLastOptimized = oIni.LoadData("Analysis", "LastOptimized", #1/1/1970#)
            End If
            .dBTEndDate = CalculateBTEndDate(oTradePeriod, dMarket, .nUpdatePeriodicity, .nUpdateCompression, 0)
        End With
        Return True
    End Function

End Class
