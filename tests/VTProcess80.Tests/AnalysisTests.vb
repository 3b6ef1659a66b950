Imports System.IO

''' <summary>
''' The analysis of the symbols of the focus list as the program asks for it (the process callback's
''' CmdRequestAddSymbolToAnalyze for each symbol): each symbol's data analysed by the voting
''' engine's strategy manager (goVote), the results stored in the profile, progress reported.
''' </summary>
Public Class AnalysisTests

    Public Sub New()
        ProcessEnv.Start()
    End Sub

    <Fact>
    Public Sub EachSymbolOfTheFocusListIsAnalysedAndItsResultsStored()
        Dim asSymbols() As String = {"AAA", "BBB"}
        For Each sSymbol As String In asSymbols
            ProcessEnv.WriteBars(sSymbol, enuPeriodicity.Daily, 1, 60)
            goGlobals.gdbProfile.Execute("INSERT INTO [FocusList] ([Symbol], [Country], [ExchangeName], [Type]) VALUES ('" & sSymbol & "', 'US', '" & ProcessEnv.EXCHANGE & "', " & CInt(enuSymbolType.Stock) & ")")
        Next

        For Each sSymbol As String In asSymbols
            goOTProcessCallback.CmdRequestAddSymbolToAnalyze("", "", sSymbol, "US", ProcessEnv.EXCHANGE, enuSymbolType.Stock, enuSymbolCommand.enuSymbolAnalyze, enuSymbolTestPriority.enuPriorityBulk, enuProcessRequire.enuTestCommandAnalyze, enuNeuralNetworkPass.enuAnalyze)
        Next

        ' The vote of all strategies for each symbol: its statistics, and its row in that list.
        Assert.Equal(asSymbols, Column("SELECT [SYMBOL] FROM [SignalStats] WHERE [Name] = 'All Strategies' AND [Periodicity] = 2 ORDER BY [SYMBOL]"))
        Assert.Equal(asSymbols, Column("SELECT [Symbol] FROM [FocusList_All Strategies_2_1] ORDER BY [Symbol]"))
        Dim sLog As String = File.ReadAllText(Path.Combine(ProcessEnv.Dir, "VTProcess80.Tests.Log"))
        Assert.Contains("AAA: Analyzing", sLog)
        Assert.Contains("BBB: Analyzing", sLog)
    End Sub

    Private Shared Function Column(ByVal sSQL As String) As String()
        Dim colValues As New List(Of String)
        Dim rs As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset(sSQL)
        Do While Not rs.EOF
            colValues.Add(CStr(rs.Fields(0).Value))
            rs.MoveNext()
        Loop
        rs.Close()
        Return colValues.ToArray()
    End Function

End Class
