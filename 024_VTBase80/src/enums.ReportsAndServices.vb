''' <summary>
''' Names the report kinds, numbered implicitly from 0 in the order listed, and the data services a
''' request can ask for as bit flags. The brokerage-engine names at the end reuse the portfolio
''' report values rather than adding new ones.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("C82591CD-37F7-43BA-8590-3BCDD0F0F39C")> Public Enum enuReportTypes
    enuStrategyPerformanceDetail
    enuSymbolPerformanceDetail
    enuStrategyPerformanceSummary
    enuSymbolPerformanceSummary
    enuStrategyPortfolioSimulation
    enuSymbolPortfolioSimulation
    enuVoteLineSummary
    enuVoteLineReport
    enuSystemsSummary
    enuSystemsPerformance
    enuGARuleSummary
    enuPortfolioAccountSummary
    enuPortfolioOrdersPending
    enuPortfolioOpenPositions
    enuPortfolioClosedPositions
    enuPortfolioTransactionHistory
    enuPortfolioScheduleD
    enuPortfolioEquity
    enuTradeReport
    enuTradesStatsReport
    enuConsensusReport
    enuPatternReport
    ' The same members under the names the brokerage engine uses.
    ReportAccountBalance = enuPortfolioAccountSummary
    ReportOpenPositions = enuPortfolioOpenPositions
    ReportClosePositions = enuPortfolioClosedPositions
    ReportOpenOrders = enuPortfolioOrdersPending
    ReportScheduleD = enuPortfolioScheduleD
    ReportTransactions = enuPortfolioTransactionHistory
End Enum

<Global.System.Runtime.InteropServices.Guid("5092FAFE-05DD-4E59-BFC3-A7B5CD863BED")> Public Enum enuService
    enuServiceQuotes = 1
    enuServiceIntraday = 2
    enuServiceHistorical = 4
    ''' <summary>
    ''' &amp;HFFFF sets all sixteen low bits, so it covers quotes, intraday and historical along
    ''' with any flag added below bit 16.
    ''' </summary>
    enuServiceAll = &HFFFF
    ' The names the process library (020) uses for these values:
    rt_All = enuServiceAll
End Enum
