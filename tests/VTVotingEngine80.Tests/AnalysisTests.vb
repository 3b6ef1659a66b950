''' <summary>
''' One symbol's data pack analysed by the enabled strategies, as the analysis engine (020) asks
''' the strategy manager.
''' </summary>
Public Class AnalysisTests

    Friend Shared Function Wave(ByVal nRec As Integer) As Single
        Return CSng(100 + 10 * Math.Sin(nRec / 8.0))
    End Function

    ''' The records where the close crosses its nPeriods-bar average (the shipped MA crossover
    ''' system): True crossing above, False below.
    Friend Shared Function Crossings(ByVal oDP As CNSDPBase, ByVal nPeriods As Integer) As SortedList(Of Integer, Boolean)
        Dim colCross As New SortedList(Of Integer, Boolean)
        Dim afAverage(oDP.NumRec - 1) As Single
        Dim dSum As Double
        For nRec As Integer = 0 To oDP.NumRec - 1
            dSum += oDP.Close(nRec)
            If nRec >= nPeriods Then dSum -= oDP.Close(nRec - nPeriods)
            afAverage(nRec) = CSng(dSum / Math.Min(nRec + 1, nPeriods))
            If nRec > 0 Then
                If oDP.Close(nRec - 1) <= afAverage(nRec - 1) And oDP.Close(nRec) > afAverage(nRec) Then colCross.Add(nRec, True)
                If oDP.Close(nRec - 1) >= afAverage(nRec - 1) And oDP.Close(nRec) < afAverage(nRec) Then colCross.Add(nRec, False)
            End If
        Next
        Return colCross
    End Function

    ''' The orders of voted signals: entry record, long or short, exit record.
    Friend Shared Function Orders(ByVal oSignals As CVotingSignalsBase) As List(Of Tuple(Of Integer, Boolean, Integer))
        Dim colOrders As New List(Of Tuple(Of Integer, Boolean, Integer))
        Dim anSig() As Integer = Nothing, anRec() As Integer = Nothing, anL() As Short = Nothing, anS() As Short = Nothing
        Dim nNum As Integer = oSignals.VotedSignals(enuPeriodicity.enuPeriodDaily, 1, anSig, anRec, anL, anS)
        Dim nEntry As Integer = -1
        Dim bLong As Boolean
        For i As Integer = 0 To nNum - 1
            If nEntry >= 0 AndAlso (anSig(i) And If(bLong, enumSignalMasks.enuExitMask, enumSignalMasks.enuExitSMask)) <> 0 Then
                colOrders.Add(Tuple.Create(nEntry, bLong, anRec(i)))
                nEntry = -1
            End If
            If nEntry < 0 AndAlso (anSig(i) And enumSignalMasks.enuSigActive) <> 0 Then
                nEntry = anRec(i)
                bLong = (anSig(i) And enumSignalMasks.enuSigLMask) <> 0
            End If
        Next
        Return colOrders
    End Function

    Friend Shared Function Settings(ByVal oDP As CNSDPBase) As TypeAnalyzeSettings
        Dim tSettings As New TypeAnalyzeSettings
        tSettings.nAnalyzedStrategies = 1
        tSettings.bFloatingBacktest = True
        tSettings.nLenBT = oDP.NumRec
        tSettings.bStatsAtLastBar = True
        Return tSettings
    End Function

    ''' Each enabled strategy runs its blocks on the data pack: the MA crossover system votes at
    ''' each crossing and the orders block enters on the next bar's open in the crossing's
    ''' direction and exits before the next entry. The manager's vote holds one child per
    ''' strategy; the best strategy chosen is kept by the profile, survives a reload while its
    ''' strategy loads, and is dropped (with BestStrategyChanged) when it no longer loads.
    <Fact>
    Public Sub EnabledStrategiesVoteOnADataPackAndTheBestStrategyIsKept()
        Using oFolder As New CEngineFolder(False)
            CVotingEngineLib.Initialize(oFolder.AppPath, "VotingEngine.Log", New SortedList)
            Dim sProfile As String = oFolder.NewProfile("Test")
            oFolder.NewStrategy("Trend")
            oFolder.NewStrategy("Swing", "Dual MA")
            Dim oManager As New CStrategyManager
            Dim nBestChanged As Integer
            AddHandler oManager.BestStrategyChanged, Sub() nBestChanged += 1
            oManager.AddPeriod(New CPeriod(enuPeriodicity.enuPeriodDaily, 1))
            oManager.EnableStrategy("Trend")
            oManager.EnableStrategy("Swing")
            oManager.LoadStrategies(sProfile, enuProfileMode.enuEOD, Nothing, False)

            Dim oDP As CDP = CEngineFolder.NewDP("ABC", 300, AddressOf Wave)
            Dim tSettings As TypeAnalyzeSettings = Settings(oDP)
            Dim oSignals As CVotingSignalsBase = Nothing
            oManager.Analyze(oDP, enuPeriodicity.enuPeriodDaily, 1, 0, oDP.NumRec, False, tSettings, Nothing, Nothing, oSignals)

            Assert.Equal(2, oSignals.NumChildSignals)
            Assert.NotNull(oSignals.GetSignals("Swing"))
            Dim colCross As SortedList(Of Integer, Boolean) = Crossings(oDP, 20)
            Dim colOrders As List(Of Tuple(Of Integer, Boolean, Integer)) = Orders(oSignals.GetSignals("Trend"))
            Assert.True(colOrders.Count >= colCross.Count - 1, oFolder.LogText())
            For i As Integer = 0 To colOrders.Count - 1
                Dim nCross As Integer = colOrders(i).Item1 - 1
                Assert.True(colCross.ContainsKey(nCross))
                Assert.Equal(colCross(nCross), colOrders(i).Item2)
                Assert.True(colOrders(i).Item3 > colOrders(i).Item1)
                If i < colOrders.Count - 1 Then Assert.True(colOrders(i).Item3 <= colOrders(i + 1).Item1)
            Next
            Assert.NotEmpty(Orders(oSignals))

            oManager.BestStrategy = "Trend"
            oManager.BestStrategy = "Trend"
            Assert.Equal(1, nBestChanged)
            oManager.LoadStrategies(sProfile, enuProfileMode.enuEOD, Nothing, False)
            Assert.Equal("Trend", oManager.BestStrategy)
            Assert.Equal(1, nBestChanged)
            oManager.DisableStrategy("Trend")
            oManager.LoadStrategies(sProfile, enuProfileMode.enuEOD, Nothing, False)
            Assert.Equal("", oManager.BestStrategy)
            Assert.Equal(2, nBestChanged)
            Assert.DoesNotContain("ERROR", oFolder.LogText())
        End Using
    End Sub

    ''' A script system (AppPath\VBA\Systems\Rising.txt: long when the close rises, else short),
    ''' built by the script IDE and listed by the loader (behind the Pro check, called here), votes
    ''' in a strategy's systems block. On the wave the close is highest on bar 13, so bar 14 votes
    ''' short and the trade opens on bar 15; it is lowest on bar 38, so the long trade opens on 40.
    ''' The rule written as a block If, its Returns indented, votes alike.
    <Theory>
    <InlineData("If Close > Close[1] Then Return 1 Else Return 2")>
    <InlineData("If Close > Close[1] Then" & vbCrLf & "    Return 1" & vbCrLf & "Else" & vbCrLf & vbTab & "Return 2" & vbCrLf & "End If")>
    Public Sub ScriptSystemVotesInTheSystemsBlock(ByVal sRule As String)
        Using oFolder As New CEngineFolder(False)
            Dim oIDE As New VTVBA80.CIDE
            Try
                Dim sErrors As String = Nothing
                VTVBA80.CIDE.SaveScript(enumVBAScriptType.enuSystems, "", "Rising", "#System" & vbCrLf & sRule, True)
                Assert.True(oIDE.Compile(enuVBACompileProject.enuGlobalAndOmniPilot, "", False, False, False, False, Nothing, sErrors), sErrors)
                CVotingEngineLib.Initialize(oFolder.AppPath, "VotingEngine.Log", New SortedList)
                modSDK.AddVBAScript(enumVBAScriptType.ciVBASystemScript, gcolAllSystems, gcolAllSystemsPath, gcolAllSystemObjects, "VBASystem.")
                Dim sProfile As String = oFolder.NewProfile("Test")
                oFolder.NewStrategy("Scripted", "Rising")
                Dim oManager As New CStrategyManager
                oManager.AddPeriod(New CPeriod(enuPeriodicity.enuPeriodDaily, 1))
                oManager.EnableStrategy("Scripted")
                oManager.LoadStrategies(sProfile, enuProfileMode.enuEOD, Nothing, False)

                Dim oDP As CDP = CEngineFolder.NewDP("ABC", 100, AddressOf Wave)
                Dim tSettings As TypeAnalyzeSettings = Settings(oDP)
                Dim oSignals As CVotingSignalsBase = Nothing
                oManager.Analyze(oDP, enuPeriodicity.enuPeriodDaily, 1, 0, oDP.NumRec, False, tSettings, Nothing, Nothing, oSignals)
                Dim colOrders As List(Of Tuple(Of Integer, Boolean, Integer)) = Orders(oSignals.GetSignals("Scripted"))
                Assert.True(colOrders.Count > 2, oFolder.LogText())
                Assert.Equal({Tuple.Create(15, False), Tuple.Create(40, True)}, colOrders.Skip(1).Take(2).Select(Function(o) Tuple.Create(o.Item1, o.Item2)))
            Finally
                oIDE.Dispose()
            End Try
        End Using
    End Sub

End Class
