' Stores hand-made trades through OrdersFixture, checks the statistics COrders works out from
' them, and then checks the reports built from the same data or from a hand-filled DataSet.
' Printed reports are read back as text lines from the file that PrintedFile names; the GA rule
' report is read from its open form instead. PrintedFile must run before each GenerateReport so
' that only fresh output is read. LineAfter and Cells turn a report row into cells, and N2 gives
' the expected number text.
Imports System.IO
Imports System.Windows.Forms
Imports VTBase80
Imports VTReportingEngine80

''' <summary>
''' OrdersFixture replaces goGlobals and opens a results database, so this class shares the
''' "Profile" collection with OrdersTests, and xUnit runs the two one at a time.
''' </summary>
<Collection("Profile")>
Public Class ReportTests

    ''' <summary>
    ''' Where the Crystal stand-in prints a report on a machine without a printer.
    ''' </summary>
    Private Shared Function PrintedFile(ByVal sTitle As String) As String
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "Crystal Reports", sTitle & ".txt")
        ' Deleting the file first means that a report which fails to print leaves no file, rather
        ' than an old one the asserts would read.
        If File.Exists(sFile) Then File.Delete(sFile)
        Return sFile
    End Function

    ''' <summary>The line of the report that starts with sStart after the line sHeading.</summary>
    Private Shared Function LineAfter(ByVal asLines() As String, ByVal sHeading As String, ByVal sStart As String) As String
        ' The heading must match a whole line exactly, so "All Trades" does not match "Best
        ' Strategy: All Trades".
        Dim nLine As Integer = Array.IndexOf(asLines, sHeading)
        Assert.True(nLine >= 0, sHeading)
        ' The search starts at the heading line itself and takes the first line after it that
        ' starts with sStart. First throws if no line matches.
        Return asLines.Skip(nLine).First(Function(s) s.StartsWith(sStart))
    End Function

    Private Shared Function Cells(ByVal sLine As String) As String()
        ' Runs of padding spaces collapse, so each column gives one entry. A cell that holds a
        ' space would give two.
        Return sLine.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Private Shared Function N2(ByVal dValue As Double) As String
        ' Uses the current culture's number format; for example, -804 gives "-804.00" in en-US.
        Return dValue.ToString("N2")
    End Function

    ''' <summary>
    ''' Three backtest trades (+15 %, -12.5 %, +10 % of the capital) and one forward-test trade
    ''' (-10 %), worked out by hand.
    ''' </summary>
    <Fact>
    Public Sub PerformanceSummaryIsWorkedOutFromTheTrades()
        Dim oFixture As New OrdersFixture
        OrdersFixture.Save("Trend", New CTestDP("MSFT", "NASDAQ"), New COrderStrategy() { _
            OrdersFixture.Trade(True, 5, 10, 10, 12, 0.5), OrdersFixture.Trade(False, 15, 20, 18, 22, 0.5), _
            OrdersFixture.Trade(True, 20, 10, 24, 11), OrdersFixture.Trade(True, 45, 10, 50, 9)})

        Dim oOrders As New COrders
        oOrders.Initialize("Trend", OrdersFixture.Settings())
        oOrders.LoadOrders(enuPeriodicity.enuPeriodDaily, 1)
        ' Net profit: 1.5 - 2.5 + 1 over three trades.
        Assert.Equal(0.0F, oOrders.AverageNetProfit("", True, enuTradeTypes.enuBoth), 3)
        ' The trades make 15 %, -12.5 % and 10 % of the entry price after commission ((12 - 10 -
        ' 0.5) / 10, and so on), so the average is 12.5 / 3 = 4.1667.
        Assert.Equal(4.1667F, oOrders.AverageNetProfitPct("", True, enuTradeTypes.enuBoth), 3)
        Assert.Equal(66.667F, oOrders.AverageHitRate("", True, enuTradeTypes.enuBoth), 2)
        ' Drawdown of the longs: 10 down to 8 (20 %) and 10 down to 9.5 (5 %).
        Assert.Equal(12.5F, oOrders.AverageWDD("", True, enuTradeTypes.enuLongs), 3)
        ' The worst drawdown is the larger of the two longs' drawdowns (20 % and 5 %).
        Assert.Equal(20.0F, oOrders.WorstWDD("", True, enuTradeTypes.enuLongs), 3)
        ' APR weighted by bars: (750 * 5 - 1041.67 * 3 + 625 * 4) / 12.
        Assert.Equal(260.42F, oOrders.AverageAPR("", True, enuTradeTypes.enuBoth), 1)
        ' Sample deviation of 15, -12.5 and 10 around 4.1667: squared deviations sum to 429.17,
        ' divided by 2 is 214.58, and the square root is 14.649.
        Assert.Equal(14.649F, oOrders.StandardDeviation("", True, enuTradeTypes.enuBoth), 2)
        ' The trades span 5 + 3 + 4 = 12 of the 40 backtest bars, which is 30 %.
        Assert.Equal(30.0F, oOrders.PercentInTrade("", True, enuTradeTypes.enuBoth), 3)
        Assert.Equal(1, oOrders.ConsecutiveWins("", True, enuTradeTypes.enuBoth))
        ' The shortest trade is the short one, bars 15 to 18.
        Assert.Equal(3, oOrders.ShortestTrade("", True, enuTradeTypes.enuBoth))
        oOrders.Dispose()

        Dim oSummary As New CPerformanceSummary
        Dim asStrategies() As String = {"Trend"}
        Dim tSettings As TypeAnalyzeSettings = OrdersFixture.Settings()
        ' "Idle" has no saved orders and is expected to fail; "Trend" succeeds.
        Assert.False(oSummary.Initialize("Profile1", New String() {"Idle"}, "", enuPeriodicity.enuPeriodDaily, 1, tSettings))
        Assert.True(oSummary.Initialize("Profile1", asStrategies, "Trend", enuPeriodicity.enuPeriodDaily, 1, tSettings))
        Dim sFile As String = PrintedFile("Performance Summary Report")
        oSummary.GenerateReport(True, enuReportTypes.enuStrategyPerformanceSummary)

        Dim asLines() As String = File.ReadAllLines(sFile)
        Assert.Equal("Performance Summary Report", asLines(0))
        Assert.Contains("PROFILE_NAME: Profile1", asLines)
        ' Trades, won, hit rate, net % per symbol, net % per trade, bars per trade; backtest then forward test.
        Assert.Equal(New String() {"Trend", "3", "2", N2(66.67), N2(12.5), N2(4.17), N2(4), "1", "0", N2(0), N2(-10), N2(-10), N2(5)}, _
                     Cells(LineAfter(asLines, "All Trades", "Trend")))
        ' Longs: 15 % + 10 % = 25 %, or 12.5 % per trade, over (5 + 4) / 2 = 4.5 bars. The bar-45
        ' trade is the forward test's only trade, at -10 % over 5 bars.
        Assert.Equal(New String() {"Trend", "2", "2", N2(100), N2(25), N2(12.5), N2(4.5), "1", "0", N2(0), N2(-10), N2(-10), N2(5)}, _
                     Cells(LineAfter(asLines, "Long Trades", "Trend")))
        ' The single short loses 12.5 % over 3 bars and has no forward-test trade, so its forward
        ' columns are zero.
        Assert.Equal(New String() {"Trend", "1", "0", N2(0), N2(-12.5), N2(-12.5), N2(3), "0", "0", N2(0), N2(0), N2(0), N2(0)}, _
                     Cells(LineAfter(asLines, "Short Trades", "Trend")))
        Assert.Equal("3", Cells(LineAfter(asLines, "Best Strategy: All Trades", "Trend"))(1))
        ' The same summary made again shows the same rows, not each row twice.
        PrintedFile("Performance Summary Report")
        oSummary.GenerateReport(True, enuReportTypes.enuStrategyPerformanceSummary)
        Assert.Equal(asLines, File.ReadAllLines(sFile))
        Assert.False(modOTError.ErrorOccurred())
    End Sub

    <Fact>
    Public Sub BrokerageTransactionsArePrintedWithTheirTotals()
        Dim oBrokerage As New CBrokerage
        Dim dsTrades As New DataSet
        oBrokerage.Brokerage = "Paper Trading"
        oBrokerage.GetTransactionDataSchema(dsTrades)
        With dsTrades.Tables("Transactions")
            ' Totals: commission 1 + 1 + 1.5 = 3.5, fees 0.25 + 0.25 + 0 = 0.5, amount -1001.25 +
            ' 1198.75 - 1001.5 = -804.
            .Rows.Add("Acct1", "101", #3/2/2024#, "MSFT", "Buy", 100, 10.0, 1.0, 0.25, -1001.25)
            .Rows.Add("Acct1", "102", #3/9/2024#, "MSFT", "Sell", 100, 12.0, 1.0, 0.25, 1198.75)
            .Rows.Add("Acct1", "103", #3/10/2024#, "IBM", "Buy", 50, 20.0, 1.5, 0.0, -1001.5)
        End With

        Dim sFile As String = PrintedFile("Transaction Summary Report")
        oBrokerage.GenerateTransactionSummary(dsTrades, "Acct1", #3/1/2024#, #3/31/2024#, True)

        Dim asLines() As String = File.ReadAllLines(sFile)
        Assert.Equal("Transaction Summary Report", asLines(0))
        Assert.Contains("BROKER: Paper Trading", asLines)
        Assert.Contains("ACCOUNT_NAME: Acct1", asLines)
        Assert.Contains("BEGIN_DATE: " & #3/1/2024#.ToString("d"), asLines)
        ' One line per transaction, so no heading or total line may name either symbol.
        Assert.Equal(3, asLines.Count(Function(s) s.Contains("MSFT") Or s.Contains("IBM")))
        Assert.Contains("Count of Order: 3", asLines)
        Assert.Contains("Sum of Commission: " & N2(3.5), asLines)
        Assert.Contains("Sum of Fees: " & N2(0.5), asLines)
        Assert.Contains("Sum of Amount: " & N2(-804), asLines)
    End Sub

    <Fact>
    Public Sub GARuleReportShowsTheSamplesOfTheRule()
        Dim dsSamples As New DataSet
        Dim oSamples As DataTable = dsSamples.Tables.Add("[GA1_Data]")
        oSamples.Columns.Add("Symbol", GetType(String))
        oSamples.Columns.Add("Date", GetType(Date))
        oSamples.Columns.Add("BarsInTrade", GetType(Integer))
        oSamples.Columns.Add("Profit", GetType(Double))
        oSamples.Columns.Add("APR", GetType(Double))
        oSamples.Columns.Add("Excursion", GetType(Double))
        ' Expected totals: profit 4 - 1 + 6 = 9 (average 3), APR (200 - 25 + 500) / 3 = 225, and
        ' bars (5 + 10 + 3) / 3 = 6.
        oSamples.Rows.Add("MSFT", #1/6/2020#, 5, 4.0, 200.0, 1.0)
        oSamples.Rows.Add("IBM", #2/6/2020#, 10, -1.0, -25.0, 3.0)
        oSamples.Rows.Add("MSFT", #3/6/2020#, 3, 6.0, 500.0, 2.0)

        Dim oReport As New CGARulesReport
        oReport.Initialize("GA1", 4, dsSamples)
        ' False shows the report in a form rather than printing it, so the text is taken from that
        ' form.
        oReport.GenerateReport(False)

        ' Single throws if no form, or more than one, has this title.
        Dim frmView As Form = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = "GA Rule Report - GA1 Rule 4")
        Dim asLines() As String = frmView.Controls(0).Controls(0).Text.Split(New String() {Environment.NewLine}, StringSplitOptions.None)
        ' The form is closed before the asserts, so a failing assert leaves no window open.
        frmView.Close()
        Assert.Equal("GA Rule Report", asLines(0))
        Assert.Contains("GA_NAME: GA1", asLines)
        Assert.Contains("RULE: 4", asLines)
        Assert.Equal(2, asLines.Count(Function(s) s.StartsWith("MSFT")))
        Assert.Contains("Count of Symbol: 3", asLines)
        Assert.Contains("Sum of Profit: " & N2(9), asLines)
        Assert.Contains("Average of Profit: " & N2(3), asLines)
        Assert.Contains("Average of APR: " & N2(225), asLines)
        Assert.Contains("Average of BarsInTrade: " & N2(6), asLines)
    End Sub

End Class
