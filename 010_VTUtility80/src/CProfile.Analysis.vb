Imports VTBase80

''' <summary>
''' The analysis settings of the profile: the smallest timeframe it analyzes, how the bars of the
''' price-built periodicities are calculated, and the backtest the strategies are analyzed over
''' (its length, and how often it moves on). What the analysis (020) reads besides: when the
''' profile's data and back-test settings last changed, its group-trading settings (from its INI
''' table, goProfileIni), and the queries that store the signals found into the profile database:
''' the signal statistics of each strategy and time frame (table SignalStats, one row a run) and
''' each strategy's signal in the focus list (table FocusList, a column
''' "strategy_periodicity_compression" each).
''' </summary>
Partial Public Class CProfile

    Public Property MinPeriodicity As enuPeriodicity = enuPeriodicity.Daily Implements IWorld.MinPeriodicity
    Public Property MinCompression As Short = 1 Implements IWorld.MinCompression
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
                ' The first days of the calendar have no week start before them: the earliest date stands for it.
                If (dEnd - Date.MinValue).TotalDays < CInt(dEnd.DayOfWeek) + 7 * nStep * nOffset Then Return Date.MinValue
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
    ''' The analysis settings: every strategy, statistics at the last bar, and the test settings of
    ''' Edit > Strategies > Test Settings (sections Time Periods and Profit Calculation, with the
    ''' keys and defaults of the strategy manager's LoadTestSettings, 018, which the tab shows and
    ''' saves): a floating backtest of LenBT bars ending at the update period of the market date
    ''' (250 bars, monthly by default) or fixed dates, and the profit calculation's slippage and
    ''' commissions. True when they were read.
    ''' </summary>
    Public Function GetAnalyzeSettings(ByVal oTradePeriod As INSTradePeriodPC, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean Implements IWorld.GetAnalyzeSettings
        Dim oIni As VCheck.CIni = modUtilityMain.goProfileIni
        Dim dMarket As Date = If(FixedMarketDate, MarketDate, Now)

        With tSettings
            .bFixedMarketDate = FixedMarketDate
            .dMarketDate = dMarket
            .nAnalyzedStrategies = enuAnalyzedStrategies.enuAll
            .bStatsAtLastBar = True
            .dStatsDate = dMarket
            .nUpdatePeriodicity = enuPeriodicity.Monthly
            .nUpdateCompression = 1
            .nLenBT = 250
            .nLenFT = 0
            .bFloatingBacktest = True
            .bOptimizeAsNeeded = True
            If oIni IsNot Nothing Then
                .nLenBT = oIni.LoadData("Time Periods", "LenBT", .nLenBT)
                .nLenFT = oIni.LoadData("Time Periods", "LenFT", .nLenFT)
                .bFloatingBacktest = oIni.LoadData("Time Periods", "FloatingBacktest", .bFloatingBacktest)
                .bDynamicBacktest = oIni.LoadData("Time Periods", "DynamicBacktest", False)
                .nUpdatePeriodicity = CType(oIni.LoadData("Time Periods", "UpdatePeriodicity", CInt(.nUpdatePeriodicity)), enuPeriodicity)
                .nUpdateCompression = CShort(oIni.LoadData("Time Periods", "UpdateCompression", 1))
                .dBTFixedStartDate = oIni.LoadData("Time Periods", "FixedStartDate", Now)
                .dBTFixedEndDate = oIni.LoadData("Time Periods", "FixedEndDate", Now)
                .tCommissions.nCalculationMethod = CType(oIni.LoadData("Profit Calculation", "CalculationMethod", 0), enuCalculationMethod)
                .tCommissions.fSlippage = oIni.LoadData("Profit Calculation", "Slippage", 0.02F)
                .tCommissions.fEntryCommission = oIni.LoadData("Profit Calculation", "EntryCommission", 0.01F)
                .tCommissions.fExitCommission = oIni.LoadData("Profit Calculation", "ExitCommission", 0.01F)
                .dLastOptimized = oIni.LoadData("Analysis", "LastOptimized", #1/1/1970#)
            End If
            .dBTEndDate = CalculateBTEndDate(oTradePeriod, dMarket, .nUpdatePeriodicity, .nUpdateCompression, 0)
        End With
        Return True
    End Function




    Private Const SIGNAL_STATS_TABLE As String = "SignalStats"
    Private Const FOCUS_LIST_TABLE As String = "FocusList"

    ''' <summary>
    ''' When the profile's data was last reloaded; an analysis older than that starts afresh.
    ''' </summary>
    Public Property ChangedData As Date
    ''' <summary>
    ''' When the back-test settings last changed; an older back test is out of date.
    ''' </summary>
    Public Property ChangedBackTest As Date
    Public Property ProfileType As enuProfileType = enuProfileType.enuStocks
    ''' <summary>
    ''' Whether each strategy's orders are saved for the reports.
    ''' </summary>
    Public Property EnableDataForReports As Boolean
    ''' <summary>
    ''' Whether a forming bar is analysed (every third of a bar), and whether a bar is analysed the
    ''' given seconds before it completes.
    ''' </summary>
    Public Property AnalyzeFormingBars As Boolean
    Public Property AnalyzePriorBarCompletion As Boolean
    Public Property SecondsPriorBarCompletion As Integer = 10

    Public ReadOnly Property IsTestProfile() As Boolean Implements IWorld.IsTestProfile
        Get
            Return ProfileMode = enuProfileMode.enuTest
        End Get
    End Property

    Public ReadOnly Property IsRTProfile() As Boolean Implements IWorld.IsRTProfile
        Get
            Return ProfileMode = enuProfileMode.enuRT
        End Get
    End Property

    ''' <summary>
    ''' The back test's end date for a date, as GetAnalyzeSettings makes it (the start of the update
    ''' period the date falls in).
    ''' </summary>
    Public Function MakeBTDate(ByVal oTP As INSTradePeriodPC, ByVal dDate As Date) As Date
        Dim tSettings As TypeAnalyzeSettings
        GetAnalyzeSettings(oTP, enuPeriodicity.Daily, 1, tSettings)
        Return CalculateBTEndDate(oTP, dDate, tSettings.nUpdatePeriodicity, tSettings.nUpdateCompression, 0)
    End Function

    ''' <summary>
    ''' The group-trading settings, of the groups' members (bMembers) or of the groups.
    ''' </summary>
    Public Sub LoadGroupTraderSettings(ByVal bMembers As Boolean, ByRef tSettings As TypeGroupTraderSettings) Implements IWorld.LoadGroupTraderSettings
        Dim sSection As String = IIf(bMembers, "GroupTrader Members", "GroupTrader")
        If goProfileIni Is Nothing Then Exit Sub
        With tSettings
            .sSortField = goProfileIni.LoadData(sSection, "SortField", "")
            .sCalcField = goProfileIni.LoadData(sSection, "CalcField", "")
            .nChartsPlotted = goProfileIni.LoadData(sSection, "ChartsPlotted", 0)
            .nTopCharts = goProfileIni.LoadData(sSection, "TopCharts", 0)
            .nLoopBack = goProfileIni.LoadData(sSection, "LoopBack", 0)
            .nVotingMethod = goProfileIni.LoadData(sSection, "VotingMethod", CInt(enuGroupVotingMethod.enuMajority))
            .fPercentage = goProfileIni.LoadData(sSection, "Percentage", 0.0!)
            .bWeightedVoting = goProfileIni.LoadData(sSection, "WeightedVoting", False)
            .bAnalyzeAll = goProfileIni.LoadData(sSection, "AnalyzeAll", False)
            .bUseNewAndReinforced = goProfileIni.LoadData(sSection, "UseNewAndReinforced", False)
            .bPlotGroupChart = goProfileIni.LoadData(sSection, "PlotGroupChart", False)
            .bFastPlotting = goProfileIni.LoadData(sSection, "FastPlotting", False)
            .bPlotMainSymbolOnly = goProfileIni.LoadData(sSection, "PlotMainSymbolOnly", False)
            .bRunStrategiesOnGroupSymbols = goProfileIni.LoadData(sSection, "RunStrategiesOnGroupSymbols", True)
        End With
    End Sub

    ''' <summary>
    ''' Whether the strategies run on group symbols (bGroupSymbol) or on the groups' members.
    ''' </summary>
    Public Function RunStrategiesOnGroups(ByVal bGroupSymbol As Boolean) As Boolean
        Dim tSettings As TypeGroupTraderSettings
        tSettings.bRunStrategiesOnGroupSymbols = True
        LoadGroupTraderSettings(Not bGroupSymbol, tSettings)
        Return tSettings.bRunStrategiesOnGroupSymbols
    End Function

    ''' <summary>
    ''' The base time frame a time frame is built from: the strategy manager's, else one-minute bars
    ''' for intraday and bar-count periods and daily bars for daily and longer ones. sLabel names it.
    ''' </summary>
    Public Shared Sub GetBasePeriodicity(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef nBasePeriodicity As enuPeriodicity, ByRef nBaseCompression As Short, ByRef sLabel As String)
        Dim oPeriod As CPeriod = Nothing
        If goVote IsNot Nothing Then oPeriod = goVote.Period(nPeriodicity, nCompression)
        If oPeriod IsNot Nothing AndAlso oPeriod.BasePeriodicity <> enuPeriodicity.None Then
            nBasePeriodicity = oPeriod.BasePeriodicity
            nBaseCompression = oPeriod.BaseCompression
        ElseIf nPeriodicity = enuPeriodicity.Tick OrElse nPeriodicity = enuPeriodicity.Daily Then
            nBasePeriodicity = nPeriodicity
            nBaseCompression = 1
        ElseIf nPeriodicity >= enuPeriodicity.Daily Then
            nBasePeriodicity = enuPeriodicity.Daily
            nBaseCompression = 1
        Else
            nBasePeriodicity = enuPeriodicity.Minute
            nBaseCompression = 1
        End If
        sLabel = CPeriod.GetDescription(nBasePeriodicity, nBaseCompression, CPeriod.enuCPeriodDescription.enuRegular)
    End Sub

    ''' <summary>
    ''' The query that stores one run's signal statistics of a strategy (sStrategy, or the whole
    ''' record for "") at a time frame into SignalStats; its parameters are the statistics and the
    ''' symbol (parSYMBOL, parCOUNTRY, parEXCHANGE, parSYMBOLTYPE). Nothing without a profile.
    ''' </summary>
    Public Function Get_SignalStatQuery(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As dao.QueryDef
        Dim oDB As dao.Database = goGlobals.gdbProfile
        Dim asFields() As String = {"STRATEGY", "SIGTYPE", "ADV", "BARS", "SIG", "GSIG", "GSigCount", _
            "BTHR", "BTAPR", "BTPROFPCT", "BTNL", "BTNS", "BTNT", "BTPL", "BTPS", "BTPT", "BTZS", "BTTDAYS", _
            "FTHR", "FTAPR", "FTPROFPCT", "FTNL", "FTNS", "FTNT", "FTPL", "FTPS", "FTPT", "FTZS", "FTTDAYS", _
            "ADVISORCUTOFF", "ATR", "BPY", "FULCRUM", "PAT", "PNAME", "STR", "PD", "SIGRUNDATE", _
            "SYMBOL", "COUNTRY", "EXCHANGE", "SYMBOLTYPE"}
        Dim sColumns As String = "[Name], [Periodicity], [Compression]"
        Dim sValues As String = "[parNAME], [parPERIODICITY], [parCOMPRESSION]"
        Dim sParameters As String = "PARAMETERS [parNAME] Text, [parPERIODICITY] Short, [parCOMPRESSION] Short"
        Dim oQuery As dao.QueryDef

        If oDB Is Nothing Then Return Nothing
        If Not DAOTableExists(oDB, SIGNAL_STATS_TABLE) Then
            Dim oCreate As New System.Text.StringBuilder("CREATE TABLE [" & SIGNAL_STATS_TABLE & "] ([Name] TEXT(64), [Periodicity] SHORT, [Compression] SHORT")
            For Each sField As String In asFields
                Select Case sField
                    Case "STRATEGY", "PAT", "PNAME", "SYMBOL", "COUNTRY", "EXCHANGE" : oCreate.Append(", [" & sField & "] TEXT(64)")
                    Case "SIGRUNDATE" : oCreate.Append(", [" & sField & "] DATETIME")
                    Case Else : oCreate.Append(", [" & sField & "] DOUBLE")
                End Select
            Next
            oDB.Execute(oCreate.Append(")").ToString())
        End If
        For Each sField As String In asFields
            sColumns &= ", [" & sField & "]"
            sValues &= ", [par" & sField & "]"
            Select Case sField
                Case "STRATEGY", "PAT", "PNAME", "SYMBOL", "COUNTRY", "EXCHANGE" : sParameters &= ", [par" & sField & "] Text"
                Case "SIGRUNDATE" : sParameters &= ", [par" & sField & "] DateTime"
                Case Else : sParameters &= ", [par" & sField & "] Double"
            End Select
        Next
        oQuery = oDB.CreateQueryDef("", sParameters & "; INSERT INTO [" & SIGNAL_STATS_TABLE & "] (" & sColumns & ") VALUES (" & sValues & ")")
        oQuery.Parameters("parNAME").Value = sStrategy
        oQuery.Parameters("parPERIODICITY").Value = CInt(nPeriodicity)
        oQuery.Parameters("parCOMPRESSION").Value = nCompression
        Return oQuery
    End Function

    ''' <summary>
    ''' The query that writes each strategy's signal at a time frame (parameter "par" and the
    ''' strategy's name) into the symbol's focus list row (parSYMBOL, parCOUNTRY, parEXCHANGE,
    ''' parSYMBOLTYPE); the strategies' columns are added to the focus list when missing. Nothing
    ''' without a profile or strategies.
    ''' </summary>
    Public Function Get_MasterStrategyQuery(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oSignals As CVotingSignalsBase) As dao.QueryDef
        Dim oDB As dao.Database = goGlobals.gdbProfile
        Dim sSet As String = ""
        Dim sParameters As String = "PARAMETERS [parSYMBOL] Text, [parCOUNTRY] Text, [parEXCHANGE] Text, [parSYMBOLTYPE] Short"
        Dim sColumn As String

        If oDB Is Nothing OrElse goVote Is Nothing OrElse goVote.NumStrategies = 0 Then Return Nothing
        If Not DAOTableExists(oDB, FOCUS_LIST_TABLE) Then Return Nothing
        For i As Integer = 0 To goVote.NumStrategies - 1
            sColumn = goVote.Strategy(i) & "_" & CInt(nPeriodicity) & "_" & nCompression
            If Not FieldExists(oDB, FOCUS_LIST_TABLE, sColumn) Then
                oDB.Execute("ALTER TABLE [" & FOCUS_LIST_TABLE & "] ADD COLUMN [" & sColumn & "] LONG")
            End If
            sSet &= IIf(sSet.Length = 0, "", ", ") & "[" & sColumn & "] = [par" & goVote.Strategy(i) & "]"
            sParameters &= ", [par" & goVote.Strategy(i) & "] Long"
        Next
        Return oDB.CreateQueryDef("", sParameters & "; UPDATE [" & FOCUS_LIST_TABLE & "] SET " & sSet & _
            " WHERE [Symbol] = [parSYMBOL] AND [Country] = [parCOUNTRY] AND [ExchangeName] = [parEXCHANGE] AND [Type] = [parSYMBOLTYPE]")
    End Function

    Private Shared Function FieldExists(ByVal oDB As dao.Database, ByVal sTable As String, ByVal sField As String) As Boolean
        Dim rs As dao.Recordset = oDB.OpenRecordset("SELECT * FROM [" & sTable & "] WHERE 1 = 0")
        Try
            For Each f As dao.Field In rs.Fields
                If String.Compare(f.Name, sField, StringComparison.OrdinalIgnoreCase) = 0 Then Return True
            Next
        Finally
            rs.Close()
        End Try
        Return False
    End Function

End Class
