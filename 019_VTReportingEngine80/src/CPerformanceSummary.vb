' Builds the performance summary report. Initialize stores the profile, strategy list, period and
' settings, and uses COrders to check that at least one strategy has trades. Only then does it
' create the shared DataSet from the Performance_Summary.xsd schema. GenerateReport then takes one
' of two paths: it fills that DataSet for all symbols and shows the report at once, or it opens a
' symbol dialog given this instance and the first strategy's symbols. GetSymbolReport fills the
' same DataSet for one given symbol and returns the report object instead of showing it. Both fill
' paths clear every table, then add an aggregate row and one row per strategy to the Both, Longs
' and Shorts tables, plus one best-strategy row to each AVG table.
Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTUtility80
Imports System.Runtime.InteropServices
Imports VTReportingEngine80.CCrystalUtils


''' <summary>
''' Exposes the class to COM with a fixed class GUID and interface GUID; registered COM clients
''' depend on these values staying the same.
''' </summary>
<ComClass("33E7A6F6-B577-47B5-B264-0F9D1C4A04B9", "346BFFEC-CAAD-4009-986B-03808B34A3E7")> _
Public Class CPerformanceSummary

    '---------------------------------------------------------------------------------------
    ' Consts
    '---------------------------------------------------------------------------------------
    Private Const STATS_DS_SCHEMA_NAME As String = "Performance_Summary.xsd"
    ''' <summary>
    ''' Name given to the DataSet. Its tables, such as Perf_Summ_Both and Perf_Summ_AVG_Longs, come
    ''' from the schema file above, so every table and column name used below must match that
    ''' schema.
    ''' </summary>
    Private Const STATS_DS_NAME As String = "Performance_Summary"
    ''' <summary>
    ''' Used both as the REPORT_TITLE parameter inside the report and as the title passed to
    ''' ShowReport.
    ''' </summary>
    Private Const REPORT_TITLE As String = "Performance Summary Report"


    '---------------------------------------------------------------------------------------
    ' Member Variables
    '---------------------------------------------------------------------------------------
    Private msProfileName As String
    ''' <summary>
    ''' Holds the caller's array reference rather than a copy, so later changes to the caller's
    ''' elements show here. Index 0 is the strategy whose symbols fill the symbol dialog.
    ''' </summary>
    Private masStrategyNames() As String
    ''' <summary>
    ''' Never empty after Initialize: it falls back to the literal All Strategies. That is the same
    ''' key the setup methods pass to COrders for the aggregate row, so the AVG tables are then
    ''' filled from that same key.
    ''' </summary>
    Private msBestStrategy As String
    Private mnPeriodicity As VTBase80.enuPeriodicity
    Private mnCompression As Short
    Private mtSettings As TypeAnalyzeSettings

    ''' <summary>
    ''' Created only when Initialize finds trades and Nothing until then, which GenerateReport
    ''' checks. Every report reuses it, clearing its rows first.
    ''' </summary>
    Private moStats As DataSet


    '--------------------------------------------------------------------------------
    ' Procedure:            Initialize
    '
    ' Modification history:
    '
    ' Date      Reason
    ' 07/10/06  Initial Code
    '--------------------------------------------------------------------------------
    Public Function Initialize(ByVal sProfileName As String, ByRef asStrategyNames() As String, ByVal sBestStrategy As String, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As VTBase80.TypeAnalyzeSettings) As Boolean
        Const sPROC_NAME As String = "Initialize"
        Dim sNativeStack As String = String.Empty


        Try
            msProfileName = sProfileName
            masStrategyNames = asStrategyNames
            If sBestStrategy.Length > 0 Then
                msBestStrategy = sBestStrategy
            Else
                msBestStrategy = "All Strategies"
            End If
            mnPeriodicity = nPeriodicity
            mnCompression = nCompression
            mtSettings = tSettings

            ' A Nothing or empty strategy array skips everything below. The function then returns
            ' its default False, and moStats keeps whatever it held before.
            If (Not (masStrategyNames Is Nothing)) Then
                If masStrategyNames.Length > 0 Then

                    'check to make sure there is at least 1 trade
                    Dim oOrders As COrders
                    Dim nIndex As Integer
                    Dim bNoTrades As Boolean

                    ' One COrders object is reused for each strategy; Initialize and then
                    ' LoadOrders run before NumOrders is read for that strategy.
                    oOrders = New COrders()

                    bNoTrades = True
                    For nIndex = 0 To masStrategyNames.Length - 1
                        oOrders.Initialize(masStrategyNames(nIndex), mtSettings)
                        oOrders.LoadOrders(mnPeriodicity, mnCompression)
                        ' ANDs across strategies, so bNoTrades stays True only if every strategy
                        ' has no trades. For example, counts of 0 and 3 give True And True, then
                        ' True And False, so the check passes.
                        bNoTrades = bNoTrades And (oOrders.NumOrders(enuTradeTypes.enuBoth) <= 0)
                    Next

                    oOrders.Dispose()

                    ' Returning False here leaves moStats unset on a first call, so a later
                    ' GenerateReport does nothing.
                    If bNoTrades Then
                        Initialize = False
                        Exit Function
                    End If

                    moStats = New DataSet(STATS_DS_NAME)
                    ' Loads the table layout from the schema file; the column names written in
                    ' SetupSummaryRow rely on it.
                    CCrystalUtils.SetFromXMLSchema(moStats, STATS_DS_SCHEMA_NAME)

                    Initialize = True
                End If
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            ' The exception is caught only when FilterNativeException returns True; otherwise it
            ' propagates to the caller. When it is caught, Initialize returns False unless it was
            ' already set True.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function


    '--------------------------------------------------------------------------------
    ' Procedure:            GenerateReport
    '
    ' Modification history:
    '
    ' Date      Reason
    ' 03/14/06  Initial Code
    '--------------------------------------------------------------------------------
    Public Sub GenerateReport(ByVal bPrint As Boolean, ByVal nReportType As VTBase80.enuReportTypes)
        Const sPROC_NAME As String = "GenerateReport"
        Dim sNativeStack As String = String.Empty


        Try
            ' Returns without showing or logging anything when no successful Initialize has
            ' created the DataSet.
            If moStats Is Nothing Then Exit Sub

            ' Any report type other than the strategy performance summary takes the symbol path.
            If nReportType = enuReportTypes.enuStrategyPerformanceSummary Then
                GenerateStrategySummary(bPrint)
            Else
                GenerateSymbolSummary()
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub


    '--------------------------------------------------------------------------------
    ' Procedure:            GetSymbolReport
    '
    ' Modification history:
    '
    ' Date      Reason
    ' 03/14/06  Initial Code
    '--------------------------------------------------------------------------------
    Friend Function GetSymbolReport(ByVal sSymbol As String) As CReportPerformanceSummary
        ' Fills the shared DataSet for one symbol and returns the report unshown for the caller to
        ' display. It needs moStats from a successful Initialize, since the table loop reads it
        ' directly.
        Dim oCrystal As CReportPerformanceSummary
        Dim oTable As DataTable


        oCrystal = New CReportPerformanceSummary()

        ' moStats is shared by every report, so its old rows are cleared first; otherwise the new
        ' rows would be appended to them.
        For Each oTable In moStats.Tables
            oTable.Rows.Clear()
        Next

        SetupSymbolSummary(sSymbol)


        CCrystalUtils.SetDataSources(oCrystal, moStats)

        oCrystal.SetParameterValue("REPORT_TITLE", REPORT_TITLE)
        oCrystal.SetParameterValue("PROFILE_NAME", msProfileName)
        oCrystal.SetParameterValue("PERIODICITY", VTUtility80.CProfile.GetPeriod(mnPeriodicity, mnCompression).DescriptionNiceCaseTL)
        oCrystal.SetParameterValue("STRATEGY_NAME", msBestStrategy)
        oCrystal.SetParameterValue("SYMBOL", sSymbol)
        ' The strategy summary sends ALL SYMBOLS and Strategy here instead. This report names the
        ' symbol and labels rows by symbol and strategy, matching the Item text that
        ' SetupSummaryData builds when bSymbolBased is True.
        oCrystal.SetParameterValue("REPORT_ON", "Symbol-Strategy")

        GetSymbolReport = oCrystal
    End Function


    '--------------------------------------------------------------------------------
    ' Procedure:            GenerateStrategySummary
    '
    ' Modification history:
    '
    ' Date      Reason
    ' 03/14/06  Initial Code
    '--------------------------------------------------------------------------------
    Private Sub GenerateStrategySummary(ByVal bPrint As Boolean)
        ' Fills the shared DataSet for all symbols and shows the report at once; bPrint is passed
        ' through unchanged to ShowReport.
        Dim oCrystal As CReportPerformanceSummary
        Dim oTable As DataTable

        oCrystal = New CReportPerformanceSummary()

        For Each oTable In moStats.Tables
            oTable.Rows.Clear()
        Next

        SetupStrategySummary()

        CCrystalUtils.SetDataSources(oCrystal, moStats)

        oCrystal.SetParameterValue("REPORT_TITLE", REPORT_TITLE)
        oCrystal.SetParameterValue("PROFILE_NAME", msProfileName)
        oCrystal.SetParameterValue("PERIODICITY", VTUtility80.CProfile.GetPeriod(mnPeriodicity, mnCompression).DescriptionNiceCaseTL)
        oCrystal.SetParameterValue("STRATEGY_NAME", msBestStrategy)
        oCrystal.SetParameterValue("SYMBOL", "ALL SYMBOLS")
        oCrystal.SetParameterValue("REPORT_ON", "Strategy")

        ShowReport(oCrystal, enuReportTypes.enuStrategyPerformanceSummary, REPORT_TITLE, Nothing, bPrint, True)
    End Sub


    '--------------------------------------------------------------------------------
    ' Procedure:            GenerateSymbolSummary
    '
    ' Modification history:
    '
    ' Date      Reason
    ' 03/14/06  Initial Code
    '--------------------------------------------------------------------------------
    Private Sub GenerateSymbolSummary()
        ' Lets the user pick a symbol from a modal dialog, which receives this instance together
        ' with the symbol list.
        Dim frmReport As frmSymbolReport
        Dim sSymbolList() As String
        Dim oOrders As COrders

        frmReport = New frmSymbolReport()

        oOrders = New COrders()

        ' Symbols come from the first strategy only. masStrategyNames(0) exists whenever moStats
        ' was created by the latest Initialize, because that required a non-empty array.
        oOrders.Initialize(masStrategyNames(0), mtSettings)
        sSymbolList = oOrders.GetSymbols(mnPeriodicity, mnCompression)

        oOrders.Dispose()

        frmReport.Initialize(Me, sSymbolList)
        ' ShowDialog blocks until the dialog closes, so the form is disposed only after the user
        ' is finished with it.
        frmReport.ShowDialog()
        frmReport.Dispose()
    End Sub


    '--------------------------------------------------------------------------------
    ' Procedure:            SetupStrategySummary
    '
    ' Modification history:
    '
    ' Date      Reason
    ' 03/14/06  Initial Code
    '--------------------------------------------------------------------------------
    Private Sub SetupStrategySummary()
        ' Fills the tables for all symbols, passing an empty symbol. Each Both, Longs and Shorts
        ' table gets the All Strategies row first, then one row per strategy in array order, so
        ' two strategies give three rows per table. Each AVG table gets a single row for
        ' msBestStrategy.
        Dim nStrategyIndex As Integer
        Dim sStrategyName As String
        Dim oOrders As COrders

        oOrders = New COrders()

        oOrders.Initialize("All Strategies", mtSettings)
        oOrders.LoadOrders(mnPeriodicity, mnCompression)


        SetupSummaryData(moStats.Tables("Perf_Summ_Both"), oOrders, enuTradeTypes.enuBoth, "All Strategies", "", False)
        SetupSummaryData(moStats.Tables("Perf_Summ_Longs"), oOrders, enuTradeTypes.enuLongs, "All Strategies", "", False)
        SetupSummaryData(moStats.Tables("Perf_Summ_Shorts"), oOrders, enuTradeTypes.enuShorts, "All Strategies", "", False)


        For nStrategyIndex = 0 To masStrategyNames.Length - 1
            sStrategyName = masStrategyNames(nStrategyIndex)
            oOrders.Initialize(sStrategyName, mtSettings)
            oOrders.LoadOrders(mnPeriodicity, mnCompression)

            SetupSummaryData(moStats.Tables("Perf_Summ_Both"), oOrders, enuTradeTypes.enuBoth, sStrategyName, "", False)
            SetupSummaryData(moStats.Tables("Perf_Summ_Longs"), oOrders, enuTradeTypes.enuLongs, sStrategyName, "", False)
            SetupSummaryData(moStats.Tables("Perf_Summ_Shorts"), oOrders, enuTradeTypes.enuShorts, sStrategyName, "", False)
        Next

        ' The AVG tables read only the best strategy, which is the All Strategies key when no best
        ' strategy was given to Initialize.
        oOrders.Initialize(msBestStrategy, mtSettings)
        oOrders.LoadOrders(mnPeriodicity, mnCompression)

        SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Both"), oOrders, enuTradeTypes.enuBoth, msBestStrategy, "", False)
        SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Longs"), oOrders, enuTradeTypes.enuLongs, msBestStrategy, "", False)
        SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Shorts"), oOrders, enuTradeTypes.enuShorts, msBestStrategy, "", False)

        oOrders.Dispose()
    End Sub


    '--------------------------------------------------------------------------------
    ' Procedure:            SetupSymbolSummary
    '
    ' Modification history:
    '
    ' Date      Reason
    ' 03/14/06  Initial Code
    '--------------------------------------------------------------------------------
    Private Sub SetupSymbolSummary(ByVal sSymbol As String)
        ' Same row layout and order as SetupStrategySummary, but it passes sSymbol to every stat
        ' call and labels rows symbol-strategy; for example, symbol ABC with strategy Trend gives
        ' ABC-Trend.
        Dim nStrategyIndex As Integer
        Dim sStrategyName As String
        Dim oOrders As COrders

        oOrders = New COrders()

        oOrders.Initialize("All Strategies", mtSettings)
        oOrders.LoadOrders(mnPeriodicity, mnCompression)


        SetupSummaryData(moStats.Tables("Perf_Summ_Both"), oOrders, enuTradeTypes.enuBoth, "All Strategies", sSymbol, True)
        SetupSummaryData(moStats.Tables("Perf_Summ_Longs"), oOrders, enuTradeTypes.enuLongs, "All Strategies", sSymbol, True)
        SetupSummaryData(moStats.Tables("Perf_Summ_Shorts"), oOrders, enuTradeTypes.enuShorts, "All Strategies", sSymbol, True)


        For nStrategyIndex = 0 To masStrategyNames.Length - 1
            sStrategyName = masStrategyNames(nStrategyIndex)
            oOrders.Initialize(sStrategyName, mtSettings)
            oOrders.LoadOrders(mnPeriodicity, mnCompression)

            SetupSummaryData(moStats.Tables("Perf_Summ_Both"), oOrders, enuTradeTypes.enuBoth, sStrategyName, sSymbol, True)
            SetupSummaryData(moStats.Tables("Perf_Summ_Longs"), oOrders, enuTradeTypes.enuLongs, sStrategyName, sSymbol, True)
            SetupSummaryData(moStats.Tables("Perf_Summ_Shorts"), oOrders, enuTradeTypes.enuShorts, sStrategyName, sSymbol, True)
        Next

        oOrders.Initialize(msBestStrategy, mtSettings)
        oOrders.LoadOrders(mnPeriodicity, mnCompression)

        SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Both"), oOrders, enuTradeTypes.enuBoth, msBestStrategy, sSymbol, True)
        SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Longs"), oOrders, enuTradeTypes.enuLongs, msBestStrategy, sSymbol, True)
        SetupSummaryData(moStats.Tables("Perf_Summ_AVG_Shorts"), oOrders, enuTradeTypes.enuShorts, msBestStrategy, sSymbol, True)

        oOrders.Dispose()
    End Sub


    '--------------------------------------------------------------------------------
    ' Procedure:            SetupSummaryData
    '
    ' Modification history:
    '
    ' Date      Reason
    ' 03/14/06  Initial Code
    '--------------------------------------------------------------------------------
    Private Sub SetupSummaryData(ByVal oTable As DataTable, ByVal oOrders As COrders, ByVal nOrderType As enuTradeTypes, ByVal sStrategy As String, ByVal sSymbol As String, ByVal bSymbolBased As Boolean)
        ' Adds one row to oTable, labelled by the strategy, or by symbol and strategy when
        ' bSymbolBased is True. The stats come from SetupSummaryRow, and the row is added only
        ' after all its columns are set.
        Dim oRow As DataRow
        Dim sText As String

        If bSymbolBased Then
            sText = sSymbol + "-" + sStrategy
        Else
            sText = sStrategy
        End If

        oRow = oTable.NewRow

        oRow.Item("Item") = sText

        SetupSummaryRow(oRow, oOrders, nOrderType, sSymbol)
        oTable.Rows.Add(oRow)
    End Sub


    '--------------------------------------------------------------------------------
    ' Procedure:            SetupSummaryRow
    '
    ' Modification history:
    '
    ' Date      Reason
    ' 03/14/06  Initial Code
    '--------------------------------------------------------------------------------
    Private Sub SetupSummaryRow(ByVal oRow As DataRow, ByVal oOrders As COrders, ByVal nOrderType As enuTradeTypes, ByVal sSymbol As String)
        ' Each stat is read twice with the same symbol and trade type: the True flag fills the BT
        ' (backtest) columns and False fills the FT (forward test) columns. Every column name must
        ' exist in the schema, or DataRow.Item throws an ArgumentException.
        With oRow
            'backtest
            .Item("BTTotalTrades") = oOrders.NumberofTrades(sSymbol, True, nOrderType)
            .Item("BTProfitableTrades") = oOrders.ProfitableTrades(sSymbol, True, nOrderType)
            .Item("BTAvgHitRate") = oOrders.AverageHitRate(sSymbol, True, nOrderType)
            .Item("BTAvgNetProfitSymbol") = oOrders.AverageNetProfitPctSymbol(sSymbol, True, nOrderType)
            .Item("BTAvgNetProfitTrade") = oOrders.AverageNetProfitPct(sSymbol, True, nOrderType)
            .Item("BTAvgTradeLength") = oOrders.AverageTradeLength(sSymbol, True, nOrderType)

            'forward test
            .Item("FTTotalTrades") = oOrders.NumberofTrades(sSymbol, False, nOrderType)
            .Item("FTProfitableTrades") = oOrders.ProfitableTrades(sSymbol, False, nOrderType)
            .Item("FTAvgHitRate") = oOrders.AverageHitRate(sSymbol, False, nOrderType)
            .Item("FTAvgNetProfitSymbol") = oOrders.AverageNetProfitPctSymbol(sSymbol, False, nOrderType)
            .Item("FTAvgNetProfitTrade") = oOrders.AverageNetProfitPct(sSymbol, False, nOrderType)
            .Item("FTAvgTradeLength") = oOrders.AverageTradeLength(sSymbol, False, nOrderType)
        End With
    End Sub


End Class
