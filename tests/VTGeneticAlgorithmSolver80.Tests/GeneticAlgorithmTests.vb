Imports System.IO
Imports VTBase80
Imports VTGeneticAlgorithmSolver80
Imports VTUtility80

Public Class GeneticAlgorithmTests
    Private Const GENES As Short = 3
    Private Const RECORDS As Integer = 800

    ''' An empty strategy database in a temp folder, as the program creates it.
    Private Shared Function NewStrategyDatabase() As String
        Dim sDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(sDir)
        modOTError.InitError(sDir, "GA.Log")
        Dim sPath As String = Path.Combine(sDir, "Strategy.vts")
        VCheck.modGlobals.goDBEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0").Close()
        Return sPath
    End Function

    Private Shared Function Connect(ByVal sPath As String) As CADOConnection
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Mode=Share Deny None;Data Source=" & sPath)
        oConn.Open()
        Return oConn
    End Function

    ''' Gene 1 is on/off, gene 2 has three states, gene 3 is a value the GA cuts into 4 bins. A
    ''' trade makes 5 when gene 1 is on and gene 2 is in state 2, and loses 1 otherwise.
    Private Shared Sub MakeSamples(ByRef afData(,) As Single, ByRef afProfit() As Single)
        Dim oRandom As New Random(3)
        ReDim afData(GENES - 1, RECORDS - 1)
        ReDim afProfit(RECORDS - 1)
        For i As Integer = 0 To RECORDS - 1
            afData(0, i) = oRandom.Next(2)
            afData(1, i) = oRandom.Next(3)
            afData(2, i) = CSng(oRandom.NextDouble() * 100)
            afProfit(i) = If(afData(0, i) = 1 And afData(1, i) = 2, 5, -1)
        Next
    End Sub

    Private Shared Function NewGA(ByVal sPath As String) As CGeneticAlgorithm
        Dim oGA As New CGeneticAlgorithm("GA1", GENES, sPath)
        For n As Integer = 0 To GENES - 1
            oGA.SetGeneType(n, n + 1, GENES, True)
        Next
        oGA.PopulationSize = 40
        oGA.NoOfRules = 10
        oGA.Iterations = 5
        oGA.Discretization = 4
        Return oGA
    End Function

    ''' Trains iterations nFirst to nLast, as the voting engine's block does.
    Private Shared Function Train(ByVal oGA As CGeneticAlgorithm, ByVal bResetRules As Boolean, ByVal nFirst As Integer, ByVal nLast As Integer) As Integer
        Dim afData(,) As Single = Nothing, afProfit() As Single = Nothing
        MakeSamples(afData, afProfit)
        Dim afZero(RECORDS - 1) As Single
        Dim anBars(RECORDS - 1) As Integer
        Dim nRules As Integer, fHighest As Single

        Assert.True(oGA.RescaleDataSet(GENES, RECORDS, afData, True))
        oGA.InitializePopulation(bResetRules, GENES, True)
        For nIter As Integer = nFirst To nLast
            oGA.CalculateFitness(afData, afProfit, afProfit, anBars, afZero, afZero, afZero, afZero, RECORDS, GENES)
            Dim fFitness As Single = oGA.OrderByFitness(nRules, True, GENES, fHighest)
            ' 50 members of 24 gene combinations always hold duplicates; once they are dropped, each
            ' slot still holds a chromosome of its own, so refilling one changes no kept member.
            Dim aoPopulation() As CChromosome = CType(GetType(CGeneticAlgorithm).GetField("matPopulation", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(oGA), CChromosome())
            Assert.Equal(aoPopulation.Length, aoPopulation.Distinct().Count())
            oGA.SaveInfo(True, nIter, fFitness, nRules, New Integer(GENES) {})
            oGA.Evolve(True, GENES)
        Next
        Return nRules
    End Function

    <Fact>
    Public Sub GARunSavesTheGoodRulesAndLoadsThemBack()
        Dim sPath As String = NewStrategyDatabase()
        Dim oConn As CADOConnection = Connect(sPath)
        oConn.ExecuteNonQuery("CREATE TABLE [GA1_GAGenes] ([Number] INT NOT NULL, [IterationsLong] INT NOT NULL, [IterationsShort] INT NOT NULL)")
        For n As Integer = 1 To GENES
            oConn.ExecuteNonQuery("INSERT INTO [GA1_GAGenes] VALUES (" & n & ", 0, 0)")
        Next
        oConn.Close()

        ' The default constraints apply: profit of at least 2, 10 hits and a 50 % hit rate.
        Dim oGA As CGeneticAlgorithm = NewGA(sPath)
        oGA.CreateInfoTable(True)
        ' The short side's rules table exists too: each side keeps its own unique index.
        oGA.CreateRulesTable(False, GENES)
        Dim nRules As Integer = Train(oGA, True, 1, oGA.Iterations)
        oGA.SaveGrid(GENES, True)

        Dim bLong, bShort, bSamples As Boolean
        oGA.CheckKBs(bLong, bShort, bSamples)
        Assert.True(bLong)
        Assert.True(bShort)
        Dim nIterations As Integer
        oGA.GetNoOfIterations(True, nIterations)
        Assert.Equal(5, nIterations)
        Assert.True(nRules > 0)
        Assert.Equal(nRules, oGA.CountRules(True))

        ' Only the profitable pattern meets the constraints.
        Dim atRules(nRules - 1) As CChromosome
        For n As Integer = 0 To nRules - 1
            atRules(n) = New CChromosome With {.Genes = New Integer(GENES - 1) {}}
        Next
        oGA.LoadRules(True, "GA1", GENES, New Boolean(GENES) {}, atRules)
        Assert.Equal(nRules, atRules.Length)
        Dim nMostHits As Integer
        For Each oRule As CChromosome In atRules
            Assert.Equal({1, 2}, oRule.Genes.Take(2).ToArray())
            Assert.True(oRule.Profit >= 2 And oRule.Hits >= 10 And oRule.HitRate >= 50)
            nMostHits = Math.Max(nMostHits, oRule.Hits)
        Next
        ' A filter keeps only the rules that pass it.
        oGA.FilterHitsEnabled = True
        oGA.FilterHits = nMostHits
        Assert.Equal(atRules.Count(Function(o) o.Hits >= nMostHits), oGA.CountRules(True))
        Assert.Equal(atRules.Where(Function(o) o.Hits >= nMostHits).Sum(Function(o) o.Hits), oGA.CountSignals(True))

        ' The rules, info and grid tables come back, and each iteration was counted per gene.
        Dim dtRulesL, dtRulesS, dtInfoL, dtInfoS, dtGridL, dtGridS As DataTable
        oGA.GetDataTables(dtRulesL, dtRulesS, dtInfoL, dtInfoS, dtGridL, dtGridS)
        Assert.Equal(nRules, dtRulesL.Rows.Count)
        Assert.Equal(5, dtInfoL.Rows.Count)
        Assert.Equal({1, 2, 3}, dtGridL.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("Type"))).ToArray())
        Assert.Equal(0, dtRulesS.Rows.Count)
        oConn = Connect(sPath)
        Assert.Equal(5, CInt(oConn.GetDataTable("SELECT * FROM [GA1_GAGenes] WHERE [Number] = 1", "GA1_GAGenes").Rows(0)("IterationsLong")))
        oConn.Close()

        ' A new run starts from the stored good rules and keeps them.
        Dim oGA2 As CGeneticAlgorithm = NewGA(sPath)
        oGA2.LoadGoodRules(True, GENES)
        Assert.True(Train(oGA2, False, 6, 6) >= nRules)
        Assert.False(modOTError.ErrorOccurred())
    End Sub

    <Fact>
    Public Sub SamplesAreCountedPerSideAndDeleted()
        Dim sPath As String = NewStrategyDatabase()
        Dim oGA As New CGeneticAlgorithm("GA1", 1, sPath)
        oGA.CreateDataTable(1)
        ' Three samples: one for both sides, one long only, one short only.
        Dim afData(,) As Single = {{0, 0, 0}, {1.5, 2.5, 3.5}}
        Dim asInfo(,) As String = {{"A", "B", "C"}, {"2024-01-02", "2024-01-03", "2024-01-04"}}
        Dim afConstraints(6, 2) As Single
        oGA.SaveDataToTable(afData, asInfo, afConstraints, afConstraints, {0, 1, 2})

        Assert.Equal(3, oGA.GetDataSetSize(CGeneticAlgorithm.enuRunFor.rfBoth))
        Assert.Equal(2, oGA.GetDataSetSize(CGeneticAlgorithm.enuRunFor.rfLong))
        Assert.Equal(2, oGA.GetDataSetSize(CGeneticAlgorithm.enuRunFor.rfShort))

        oGA.DeleteSamples()
        Dim bLong, bShort, bSamples As Boolean
        oGA.CheckKBs(bLong, bShort, bSamples)
        Assert.False(bSamples)
        Assert.Equal(0, oGA.GetDataSetSize(CGeneticAlgorithm.enuRunFor.rfBoth))
    End Sub

    <Fact>
    Public Sub LibraryErrorHandlingLogsAndResets()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(sDir)
        Dim oLib As New CGeneticAlgorithmLib
        oLib.InitError(sDir, "GA.Log")
        Assert.False(oLib.ErrorOccurred())

        oLib.TestErrorHandling(True)
        Assert.True(oLib.ErrorOccurred())
        Assert.Contains("ERROR -1: Testing error handling", File.ReadAllText(Path.Combine(sDir, "GA.Log")))

        oLib.ResetError()
        Assert.False(oLib.ErrorOccurred())
    End Sub
End Class
