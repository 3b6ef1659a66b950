Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

' The Crystal reports of this library: each names the tables of its data set it shows, with their
' columns, and the totals under them. The data sets come from the schema files beside this one.

''' <summary>
''' Strategy performance (Performance_Summary.xsd): all trades, longs and shorts for every strategy,
''' then the same for the best strategy.
''' </summary>
Friend Class CReportPerformanceSummary
    Inherits ReportClass

    Public Sub New()
        AddSection("Perf_Summ_Both", "All Trades")
        AddSection("Perf_Summ_Longs", "Long Trades")
        AddSection("Perf_Summ_Shorts", "Short Trades")
        AddSection("Perf_Summ_AVG_Both", "Best Strategy: All Trades")
        AddSection("Perf_Summ_AVG_Longs", "Best Strategy: Long Trades")
        AddSection("Perf_Summ_AVG_Shorts", "Best Strategy: Short Trades")
    End Sub
End Class

''' <summary>
''' Brokerage_Accounts.xsd: each account's balances, with the equity and profit totals.
''' </summary>
Friend Class CReportBrokerageAccounts
    Inherits ReportClass

    Public Sub New()
        AddSection("Accounts", "Accounts")
        AddSummary("Accounts", "CurrentEquity", SummaryOperation.Sum)
        AddSummary("Accounts", "RealizedPL", SummaryOperation.Sum)
        AddSummary("Accounts", "UnrealizedPL", SummaryOperation.Sum)
    End Sub
End Class

''' <summary>
''' Brokerage_Positions.xsd: the open positions of an account and their open profit.
''' </summary>
Friend Class CReportBrokerageOpenPositions
    Inherits ReportClass

    Public Sub New()
        AddSection("Positions", "Open Positions", "Symbol", "Quantity", "EntryDate", "EntryPrice", "LastPrice", "BarsInTrade", "CurrentPL")
        AddSummary("Positions", "Symbol", SummaryOperation.Count)
        AddSummary("Positions", "CurrentPL", SummaryOperation.Sum)
    End Sub
End Class

''' <summary>
''' Brokerage_Positions.xsd: the positions an account closed, their profit and commissions.
''' </summary>
Friend Class CReportBrokerageClosedPositions
    Inherits ReportClass

    Public Sub New()
        AddSection("Positions", "Closed Positions", "Symbol", "Quantity", "EntryDate", "EntryPrice", "ExitDate", "ExitPrice", "BarsInTrade", "RealizedPL", "Commission")
        AddSummary("Positions", "Symbol", SummaryOperation.Count)
        AddSummary("Positions", "RealizedPL", SummaryOperation.Sum)
        AddSummary("Positions", "Commission", SummaryOperation.Sum)
    End Sub
End Class

''' <summary>
''' Brokerage_Orders.xsd: an account's pending orders.
''' </summary>
Friend Class CReportBrokerageOpenOrders
    Inherits ReportClass

    Public Sub New()
        AddSection("Orders", "Open Orders", "OrderNumber", "OrderDate", "Symbol", "Action", "OrderType", "Quantity", "Price", "Status")
        AddSummary("Orders", "OrderNumber", SummaryOperation.Count)
    End Sub
End Class

''' <summary>
''' Brokerage_Transactions.xsd: an account's fills, with their count and the commissions, fees
''' and amounts summed.
''' </summary>
Friend Class CReportBrokerageTransactions
    Inherits ReportClass

    Public Sub New()
        AddSection("Transactions", "Transactions", "TransDate", "OrderNumber", "Symbol", "Action", "Quantity", "Price", "Commission", "Fees", "Amount")
        AddSummary("Transactions", "OrderNumber", SummaryOperation.Count)
        AddSummary("Transactions", "Commission", SummaryOperation.Sum)
        AddSummary("Transactions", "Fees", SummaryOperation.Sum)
        AddSummary("Transactions", "Amount", SummaryOperation.Sum)
    End Sub
End Class

''' <summary>
''' Brokerage_Positions.xsd as the tax form lists sales: what was sold, when bought and sold, at
''' what prices, and the gain or loss, totalled.
''' </summary>
Friend Class CReportBrokerageScheduleD
    Inherits ReportClass

    Public Sub New()
        AddSection("Positions", "Capital Gains and Losses", "Symbol", "Quantity", "EntryDate", "ExitDate", "ExitPrice", "EntryPrice", "RealizedPL")
        AddSummary("Positions", "RealizedPL", SummaryOperation.Sum)
    End Sub
End Class

''' <summary>
''' The samples a GA rule selects (CGARulesReport): each trade, its count and the average profit,
''' APR, bars in trade and excursion.
''' </summary>
Friend Class CReportGARules
    Inherits ReportClass

    Public Sub New()
        AddSection("Samples", "Samples Selected by the Rule")
        AddSummary("Samples", "Symbol", SummaryOperation.Count)
        AddSummary("Samples", "Profit", SummaryOperation.Sum)
        AddSummary("Samples", "Profit", SummaryOperation.Average)
        AddSummary("Samples", "APR", SummaryOperation.Average)
        AddSummary("Samples", "BarsInTrade", SummaryOperation.Average)
        AddSummary("Samples", "Excursion", SummaryOperation.Average)
    End Sub
End Class

''' <summary>
''' The pattern statistics table the pattern window builds (CPatternReport).
''' </summary>
Friend Class CReportPatterns
    Inherits ReportClass

    Public Sub New()
        AddSection("Table", "Pattern Statistics")
    End Sub
End Class
