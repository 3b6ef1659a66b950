''' <summary>
''' File > Print Reports: the brokerage reports of the default broker (037 CBrokerManager.GenerateReport,
''' laid out by the reporting engine 019) and the vote line report of each time frame the open
''' profile analyses, which the program makes when the reporting engine asks for it (its event
''' GenerateVotingLineReportDB): the performance summary of the profile's strategies from the orders
''' the analysis stored for the reports (019 CPerformanceSummary).
''' </summary>
Partial Public Class CVTMDIMain

    Private WithEvents moReportingEngine As New VTReportingEngine80.CReportingEngineLib

    ''' <summary>
    ''' Prints the account summary, then for each account its open positions and orders, and its
    ''' closed positions, transactions and Schedule D (short and long term) of this year; then the
    ''' vote line reports of the open profile.
    ''' </summary>
    Private Sub PrintReports()
        Dim oBroker As IBrokerClient = goBrokerManager.DefaultBroker
        Dim dEnd As Date = Today
        Dim dBegin As New Date(dEnd.Year, 1, 1)

        If oBroker IsNot Nothing Then
            goBrokerManager.GenerateReport(moDPMgr, enuReportTypes.ReportAccountBalance, "", dBegin, dEnd, False, True)
            For Each oAccount As IAccount In oBroker.AccountCollection.Accounts
                For Each nReport As enuReportTypes In {enuReportTypes.ReportOpenPositions, enuReportTypes.ReportOpenOrders, enuReportTypes.ReportClosePositions, enuReportTypes.ReportTransactions}
                    goBrokerManager.GenerateReport(moDPMgr, nReport, oAccount.AccountName, dBegin, dEnd, False, True)
                Next
                goBrokerManager.GenerateReport(moDPMgr, enuReportTypes.ReportScheduleD, oAccount.AccountName, dBegin, dEnd, True, True)
                goBrokerManager.GenerateReport(moDPMgr, enuReportTypes.ReportScheduleD, oAccount.AccountName, dBegin, dEnd, False, True)
            Next
        End If

        If goProfile Is Nothing Then Exit Sub
        For nPeriod As Integer = 0 To goVote.NumPeriods - 1
            If goVote.Period(nPeriod).AnalyzeStrategies Then
                moReportingEngine.GenerateVoteLineReportDB("", enuReportTypes.enuStrategyPerformanceSummary, goVote.Period(nPeriod).Periodicity, goVote.Period(nPeriod).Compression)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The vote line report of the open profile's strategies at a time frame, printed; nothing when
    ''' the analysis stored no trades for them. Its data is made first: the profile's symbols
    ''' analysed at the time frame with their orders kept for the reports, in place of those an
    ''' earlier analysis kept.
    ''' </summary>
    Private Sub moReportingEngine_GenerateVotingLineReportDB(ByVal sSymbol As String, ByVal nReportType As enuReportTypes, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Handles moReportingEngine.GenerateVotingLineReportDB
        Dim oSummary As New VTReportingEngine80.CPerformanceSummary
        Dim asStrategies() As String = Nothing
        Dim tSettings As TypeAnalyzeSettings

        goProfile.EnableDataForReports = True
        For Each aoSymbol As Object() In FocusListSymbols()
            goVote.DeleteSymbolOrders(goProfile.Name, CStr(aoSymbol(0)), CStr(aoSymbol(1)), CType(CInt(aoSymbol(3)), enuSymbolType))
            goOTProcessCallback.CmdRequestAddSymbolToAnalyzeEx("", "", CStr(aoSymbol(0)), CStr(aoSymbol(1)), CStr(aoSymbol(2)), CType(CInt(aoSymbol(3)), enuSymbolType), nPeriodicity, nCompression, enuSymbolCommand.enuSymbolAnalyze, enuSymbolTestPriority.enuPriorityBulk, enuProcessRequire.enuTestCommandAnalyze, enuNeuralNetworkPass.enuAnalyze)
        Next
        goProfile.EnableDataForReports = False
        goVote.GetStrategyNames(asStrategies)
        goProfile.GetAnalyzeSettings(Nothing, nPeriodicity, nCompression, tSettings)
        If oSummary.Initialize(goProfile.Name, asStrategies, goVote.BestStrategy, nPeriodicity, nCompression, tSettings) Then
            oSummary.GenerateReport(True, nReportType)
        End If
    End Sub

End Class
