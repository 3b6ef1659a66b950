Imports System.IO

''' <summary>
''' The strategy manager over a profile and strategy files made as the program makes them.
''' </summary>
Public Class StrategyManagerTests

    ''' Only enabled strategies load; a strategy enabled later joins on the next load, a removed one
    ''' leaves (and is disabled), each with its event; a strategy's settings come back as saved;
    ''' the profile's results database is made and a strategy's results can be dropped.
    <Fact>
    Public Sub StrategiesLoadAddRemoveEnableAndKeepTheirSettings()
        Using oFolder As New CEngineFolder(False)
            CVotingEngineLib.Initialize(oFolder.AppPath, "VotingEngine.Log", New SortedList)
            Dim sProfile As String = oFolder.NewProfile("Test")
            Dim sTrend As String = oFolder.NewStrategy("Trend")
            Dim sSwing As String = oFolder.NewStrategy("Swing")

            Dim oManager As New CStrategyManager
            Dim colAdded As New List(Of String), colRemoved As New List(Of String)
            AddHandler oManager.StrategyAdded, Sub(sID As String) colAdded.Add(sID)
            AddHandler oManager.StrategyRemoved, Sub(sID As String) colRemoved.Add(sID)
            oManager.AddPeriod(New CPeriod(enuPeriodicity.enuPeriodDaily, 1))
            oManager.EnableStrategy("Trend")

            oManager.LoadStrategies(sProfile, enuProfileMode.enuEOD, Nothing, False)
            Assert.True(oManager.NumStrategies = 1, oFolder.LogText())
            Assert.Equal("Trend", oManager.Strategy(0))
            Assert.False(oManager.IsStrategyEnabled("Swing"))

            ' Without a database engine every strategy file is still listed by name.
            Dim oDBEngine As dao.DBEngine = VCheck.modGlobals.goDBEngine
            Dim atInfo() As TypeStrategyRecord = Nothing
            VCheck.modGlobals.goDBEngine = Nothing
            Try
                Assert.Equal(2, oManager.GetStrategiesInfo(atInfo))
            Finally
                VCheck.modGlobals.goDBEngine = oDBEngine
            End Try
            Assert.Equal({"Swing", "Trend"}, atInfo.Select(Function(t) t.sName).OrderBy(Function(s) s).ToArray)

            oManager.EnableStrategy("Swing")
            oManager.LoadStrategies(sProfile, enuProfileMode.enuEOD, Nothing, False)
            Assert.Equal(2, oManager.NumStrategies)
            Assert.Equal({"Swing", "Trend"}, colAdded.Skip(1).OrderBy(Function(s) s).ToArray)

            ' A block's setting saved in the strategy comes back on the next load.
            Dim oTrend As CStrategyMain = oManager.Strategy("Trend")
            oTrend.GetClassicOTVotingBlock.AdvisorCutOff = 3
            oTrend.SaveSettings("", False)
            oManager.LoadStrategies(sProfile, enuProfileMode.enuEOD, Nothing, False)
            Assert.Equal(3, oManager.Strategy("Trend").GetClassicOTVotingBlock.AdvisorCutOff)

            oManager.RemoveStrategy(sSwing)
            Assert.Equal({"Swing"}, colRemoved.ToArray)
            Assert.Equal(1, oManager.NumStrategies)
            Assert.False(oManager.IsStrategyEnabled("Swing"))

            ' The profile's results database holds a results table for each loaded strategy; a
            ' strategy's results can be dropped from it.
            Dim sResults As String = oFolder.AppPath & "\Results\Test.otr"
            Assert.True(ResultsTableExists(sResults, "Results_Trend"))
            oManager.DeleteStrategyResults(sResults, "Trend")
            Assert.False(ResultsTableExists(sResults, "Results_Trend"))
            Assert.DoesNotContain("ERROR", oFolder.LogText())
        End Using
    End Sub

    Private Shared Function ResultsTableExists(ByVal sResults As String, ByVal sTable As String) As Boolean
        Dim oDB As dao.Database = VCheck.modGlobals.goDBEngine.OpenDatabase(sResults)
        Try
            Return VTUtility80.modDBUtils.DAOTableExists(oDB, sTable)
        Finally
            oDB.Close()
        End Try
    End Function

End Class
