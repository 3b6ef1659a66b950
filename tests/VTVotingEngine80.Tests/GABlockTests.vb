' Tests the genetic-algorithm block against an engine folder created and disposed per test. Each
' test initialises CVotingEngineLib on that folder, writes GA strategy files through
' NewGAStrategy, and ends by checking the folder's log text for "ERROR". The training tests build
' seeded synthetic samples whose profit depends on known gene values, store them with
' CreateDataTable and then SaveDataToTable, run them through frmGARun.Run, and read the rules
' back. Private members of CBlockGASignals are reached by reflection by name, so renaming them
' breaks these tests.
Imports VTGeneticAlgorithmSolver80

''' <summary>
''' The genetic-algorithm block: its licence gate, and the training it runs through the solver (005).
''' </summary>
Public Class GABlockTests

    ''' Without the ARM3 licence the GA block collects no samples for a symbol and leaves its vote
    ''' line empty, whatever the pass.
    <Fact>
    Public Sub GABlockIsHeldBackWithoutItsLicence()
        Using oFolder As New CEngineFolder(False)
            ' Each test initialises the library on the folder's app path before any strategy or GA
            ' is created.
            CVotingEngineLib.Initialize(oFolder.AppPath, "VotingEngine.Log", New SortedList)
            Dim sProfile As String = oFolder.NewProfile("Test")
            Dim sLearner As String = oFolder.NewGAStrategy("Learner", "Trend ST", "Velocity")
            Dim oManager As New CStrategyManager
            oManager.AddPeriod(New CPeriod(enuPeriodicity.enuPeriodDaily, 1))
            oManager.EnableStrategy("Learner")
            oManager.LoadStrategies(sProfile, enuProfileMode.enuEOD, Nothing, False)
            Dim oDP As CDP = CEngineFolder.NewDP("ABC", 300, AddressOf AnalysisTests.Wave)
            Dim oSignals As CVotingSignalsBase = Nothing

            ' A precondition, not the result: the gate is only exercised if the folder's security
            ' refuses ARM3 for stocks.
            Assert.False(oFolder.Security.AuthorizedARM3(enuSymbolType.enuSymbolTypeStock))
            ' All four passes run in turn on the same oSignals, which Analyze fills ByRef, so the
            ' checks below see what the last pass left.
            For Each nPass As enuNeuralNetworkPass In {enuNeuralNetworkPass.nnPassInfluential, enuNeuralNetworkPass.nnPassData, enuNeuralNetworkPass.nnPassTrain, enuNeuralNetworkPass.nnPassNone}
                ' Rebuilt from oDP each time, so only nPass differs between passes.
                Dim tSettings As TypeAnalyzeSettings = AnalysisTests.Settings(oDP)
                tSettings.nPass = nPass
                oManager.Analyze(oDP, enuPeriodicity.enuPeriodDaily, 1, 0, oDP.NumRec, False, tSettings, Nothing, Nothing, oSignals)
            Next

            ' The gene count 2 matches the two signals named for the strategy at 308.
            Dim oGA As New CGeneticAlgorithm("GA", 2, sLearner)
            Dim bLong, bShort, bSamples As Boolean
            ' CheckKBs reports through its ByRef flags whether long and short knowledge bases and
            ' samples exist.
            oGA.CheckKBs(bLong, bShort, bSamples)
            Assert.False(bLong Or bShort)
            Assert.Equal(0, oGA.GetDataSetSize(CGeneticAlgorithm.enuRunFor.rfBoth))
            Assert.Equal(0, oSignals.GetSignals("Learner").NumVotedSignals(enuPeriodicity.enuPeriodDaily, 1))
            Assert.DoesNotContain("ERROR", oFolder.LogText())
        End Using
    End Sub

    ''' The GA run window trains the solver on the samples a data pass stored (the long side here):
    ''' only the profitable pattern (gene 1 on, gene 2 in its third state) makes rules; run again
    ''' with resume, it goes on from the iterations done.
    <Fact>
    Public Sub GARunTrainsOnTheStoredSamplesAndResumes()
        Using oFolder As New CEngineFolder(False)
            CVotingEngineLib.Initialize(oFolder.AppPath, "VotingEngine.Log", New SortedList)
            Dim sLearner As String = oFolder.NewGAStrategy("Learner", "Trend ST", "Direction ST", "Velocity")
            Const NUM_SAMPLES As Integer = 600
            Dim oRandom As New Random(5)
            ' Row 0 of afData is never set, so it stays 0; rows 1–3 hold the three genes.
            Dim afData(3, NUM_SAMPLES - 1) As Single, asInfo(1, NUM_SAMPLES - 1) As String
            Dim afLong(6, NUM_SAMPLES - 1) As Single, afShort(6, NUM_SAMPLES - 1) As Single
            For n As Integer = 0 To NUM_SAMPLES - 1
                afData(1, n) = oRandom.Next(2)
                afData(2, n) = oRandom.Next(3)
                afData(3, n) = CSng(oRandom.NextDouble * 100)
                asInfo(0, n) = "ABC" : asInfo(1, n) = "2023-01-02"
                ' A sample pays 5 only when gene 1 is 1 and gene 2 is 2. For example, (1, 2) gives
                ' 5 and (1, 1) gives −1. Row 0 stays 0. About one sample in six is profitable, and
                ' seed 5 keeps the set the same on every run.
                afLong(0, n) = 0 : afLong(1, n) = If(afData(1, n) = 1 And afData(2, n) = 2, 5, -1) : afLong(2, n) = afLong(1, n)
            Next
            Dim oGA As New CGeneticAlgorithm("GA", 3, sLearner)
            ' The table is created for three genes before the samples are saved into it.
            oGA.CreateDataTable(3)
            oGA.SaveDataToTable(afData, asInfo, afLong, afShort, New Integer(NUM_SAMPLES - 1) {})
            oGA.RunFor = CGeneticAlgorithm.enuRunFor.rfLong
            ' A small population and 5 iterations keep each run short. The resume check at 377
            ' depends on Iterations being 5.
            oGA.PopulationSize = 40 : oGA.NoOfRules = 10 : oGA.Iterations = 5 : oGA.Discretization = 4
            oGA.SetGeneType(0, 1, 3, True)
            oGA.SetGeneType(1, 2, 3, True)
            oGA.SetGeneType(2, 3, 3, True)

            Using oRun As New frmGARun(oGA)
                oRun.Show()
                ' The first run starts fresh (resume False).
                Assert.True(oRun.Run(oGA, {0, 0, 0, 0}, False))
                ' The long side's rule count must equal what the run form reports for the long
                ' side.
                Dim nRules As Integer = oGA.CountRules(True)
                Assert.True(nRules > 0)
                Assert.Equal(nRules, oRun.RulesFound(True))
                ' Each rule is given a three-gene array beforehand for LoadRules to fill.
                Dim atRules(nRules - 1) As CChromosome
                For n As Integer = 0 To nRules - 1
                    atRules(n) = New CChromosome With {.Genes = New Integer(2) {}}
                Next
                oGA.LoadRules(True, "GA", 3, New Boolean(3) {}, atRules)
                ' Only the first two genes are checked, since the pattern fixes them; gene 3 is
                ' free.
                Assert.All(atRules, Sub(oRule) Assert.Equal({1, 2}, oRule.Genes.Take(2).ToArray))

                ' With resume True, the run continues from the 5 iterations done, so 5 more give
                ' the 10 asserted below.
                Assert.True(oRun.Run(oGA, {0, 0, 0, 0}, True))
                Dim nIterations As Integer
                oGA.GetNoOfIterations(True, nIterations)
                Assert.Equal(10, nIterations)
            End Using
            Assert.DoesNotContain("ERROR", oFolder.LogText())
        End Using
    End Sub

    ''' The GA block's settings (behind its licence, as its dialog opens them on the block's GA):
    ''' Reset offers what the GA has, asks to confirm, and deletes the knowledge bases chosen from
    ''' the strategy file while the samples stay.
    <Fact>
    Public Sub GASettingsResetDeletesTheChosenKnowledgeBases()
        Using oFolder As New CEngineFolder(False)
            CVotingEngineLib.Initialize(oFolder.AppPath, "VotingEngine.Log", New SortedList)
            Dim sLearner As String = oFolder.NewGAStrategy("Learner", "Trend ST", "Velocity")
            Dim oGA As New CGeneticAlgorithm("GA", 2, sLearner)
            ' Creating both the data and the long rules tables gives the reset dialog both options
            ' to offer.
            oGA.CreateDataTable(2)
            oGA.CreateRulesTable(True, 2)
            ' Holds the confirmation's title. While it is still empty, the reset dialog has not
            ' yet been confirmed, which stops the handler from clicking OK twice.
            Dim sQuestion As String = ""
            Dim bBothOffered As Boolean

            Using oForm As New frmBlockGASignals
                oForm.Initialize(sLearner, "GA", New Collection, Nothing, Nothing, oGA, "", "", "")
                oForm.Show()
                ' Reset opens modal dialogs that block cmdReset.PerformClick. A WinForms timer
                ' still ticks inside their message loop, so the handler can drive them.
                Dim oTimer As New Timer With {.Interval = 200}
                AddHandler oTimer.Tick,
                    Sub()
                        Dim oReset As frmGAReset = Application.OpenForms.OfType(Of frmGAReset)().FirstOrDefault(Function(f) f.Visible)
                        ' Any visible form other than the block's form and the reset dialog is
                        ' taken as the confirmation.
                        Dim oBox As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f IsNot oForm AndAlso f IsNot oReset)
                        ' The confirmation is handled first, so once it shows it is answered Yes.
                        If oBox IsNot Nothing Then
                            sQuestion = oBox.Text
                            oBox.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Yes").PerformClick()
                        ElseIf oReset IsNot Nothing AndAlso sQuestion = "" Then
                            ' Both options are enabled only when the GA has knowledge bases and
                            ' samples, as set up at 392–393.
                            bBothOffered = oReset.Controls("chkResetKBs").Enabled And oReset.Controls("chkResetSamples").Enabled
                            CType(oReset.Controls("chkResetKBs"), CheckBox).Checked = True
                            ' BeginInvoke posts the OK click so that it runs after this Tick
                            ' handler returns, rather than opening the confirmation from inside
                            ' it.
                            oReset.BeginInvoke(New MethodInvoker(AddressOf oReset.cmdOK.PerformClick))
                        End If
                    End Sub
                oTimer.Start()
                ' Returns only after the whole reset flow is closed, so stopping the timer here
                ' ends the polling.
                oForm.cmdReset.PerformClick()
                oTimer.Stop()
            End Using

            Dim bLong, bShort, bSamples As Boolean
            oGA.CheckKBs(bLong, bShort, bSamples)
            Assert.True(bBothOffered)
            Assert.Equal("Reset", sQuestion)
            ' The long knowledge base is gone while the samples remain.
            Assert.False(bLong)
            Assert.True(bSamples)
            Assert.DoesNotContain("ERROR", oFolder.LogText())
        End Using
    End Sub

    ''' The GA block's own training, as its rerun pass runs it behind its licence check: on the
    ''' samples a data pass stored (long trades pay only when the first gene is high), the block's
    ''' GA typed from its genes is run with its minimum-profit constraint on, its rules saved to the
    ''' strategy file, and the block loads them back, each meeting that minimum.
    <Fact>
    Public Sub GABlockTrainsItsGAAndLoadsTheRulesBack()
        Using oFolder As New CEngineFolder(False)
            CVotingEngineLib.Initialize(oFolder.AppPath, "VotingEngine.Log", New SortedList)
            Dim sLearner As String = oFolder.NewGAStrategy("Learner", "Trend ST", "Velocity")
            ' The block's UniqueID "GA" is the name its settings and rules are stored under in the
            ' strategy file.
            Dim oBlock As New CBlockGASignals With {.UniqueID = "GA"}
            oBlock.LoadSettings(sLearner, "", "", "")
            Dim oFlags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
            ' The private GA and gene collection are read by field name; renaming either field
            ' breaks this test.
            Dim oGA As CGeneticAlgorithm = CType(GetType(CBlockGASignals).GetField("moGeneticAlgorithm", oFlags).GetValue(oBlock), CGeneticAlgorithm)
            Dim colGenes As Collection = CType(GetType(CBlockGASignals).GetField("mcolGenes", oFlags).GetValue(oBlock), Collection)

            Const NUM_SAMPLES As Integer = 600
            Dim oRandom As New Random(7)
            ' Two genes in rows 1 and 2; row 0 is unused.
            Dim afData(2, NUM_SAMPLES - 1) As Single, asInfo(1, NUM_SAMPLES - 1) As String
            Dim afLong(6, NUM_SAMPLES - 1) As Single, afShort(6, NUM_SAMPLES - 1) As Single
            For n As Integer = 0 To NUM_SAMPLES - 1
                afData(1, n) = CSng(oRandom.NextDouble * 100)
                afData(2, n) = CSng(oRandom.NextDouble * 100)
                asInfo(0, n) = "ABC" : asInfo(1, n) = "2023-01-02"
                ' A long trade pays 5 only when gene 1 is above 75, otherwise −1, which is about a
                ' quarter of the samples. Gene 2 is noise.
                afLong(1, n) = If(afData(1, n) > 75, 5, -1) : afLong(2, n) = afLong(1, n)
            Next
            oGA.CreateDataTable(2)
            oGA.SaveDataToTable(afData, asInfo, afLong, afShort, New Integer(NUM_SAMPLES - 1) {})
            oGA.RunFor = CGeneticAlgorithm.enuRunFor.rfLong
            oGA.PopulationSize = 40 : oGA.NoOfRules = 10 : oGA.Iterations = 5 : oGA.Discretization = 4
            ' With the minimum-profit constraint on at 2, the assertion at 470 checks every rule
            ' loaded back against it.
            oGA.ConstraintMinProfitEnabled = True : oGA.ConstraintMinProfit = 2

            ' The block's own gene typing replaces the explicit SetGeneType calls of the earlier
            ' test.
            GetType(CBlockGASignals).GetMethod("SetGeneTypes", oFlags).Invoke(oBlock, Nothing)
            Using oRun As New frmGARun(oGA)
                oRun.Show()
                ' The signal types come from the block's genes, as the block's own rerun passes
                ' them.
                Assert.True(oRun.Run(oGA, modAIUtils.GetSignalTypes(colGenes), False))
            End Using
            ' GetRules loads the saved rules into the block's private matLongRules, which is read
            ' next.
            GetType(CBlockGASignals).GetMethod("GetRules", oFlags).Invoke(oBlock, Nothing)

            Dim atRules() As CChromosome = CType(GetType(CBlockGASignals).GetField("matLongRules", oFlags).GetValue(oBlock), CChromosome())
            Assert.True(atRules.Length > 0)
            ' The block must load exactly as many long rules as the GA counts.
            Assert.Equal(oGA.CountRules(True), atRules.Length)
            Assert.All(atRules, Sub(oRule) Assert.True(oRule.Profit >= 2))
            Assert.DoesNotContain("ERROR", oFolder.LogText())
        End Using
    End Sub

End Class
