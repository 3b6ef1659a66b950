''' <summary>
''' The blocks' probes, opened on what an analysis left as a chart's click asks for them.
''' </summary>
Public Class ProbeTests

    ''' The systems probe lists, for the clicked bar, each system voting there with its side.
    <Fact>
    Public Sub SystemTestingProbeListsTheSystemsVotingOnTheBar()
        ' The engine is started on its own temp program folder, so registering the plug-ins and
        ' loading strategies read only that folder's files.
        Using oFolder As New CEngineFolder(False)
            ' Initialize registers the shipped plug-ins by name before any strategy is loaded; the
            ' plug-in files it reads go into the SortedList, which this test does not check.
            CVotingEngineLib.Initialize(oFolder.AppPath, "VotingEngine.Log", New SortedList)
            Dim sProfile As String = oFolder.NewProfile("Test")
            oFolder.NewStrategy("Trend")
            ' One daily, compression 1 period is added and only Trend is enabled before
            ' LoadStrategies, so Analyze runs that one strategy on daily bars.
            Dim oManager As New CStrategyManager
            oManager.AddPeriod(New CPeriod(enuPeriodicity.enuPeriodDaily, 1))
            oManager.EnableStrategy("Trend")
            oManager.LoadStrategies(sProfile, enuProfileMode.enuEOD, Nothing, False)
            ' The data are 300 bars whose prices come from AnalysisTests.Wave, so the same
            ' crossings are found on every run.
            Dim oDP As CDP = CEngineFolder.NewDP("ABC", 300, AddressOf AnalysisTests.Wave)
            Dim tSettings As TypeAnalyzeSettings = AnalysisTests.Settings(oDP)
            Dim oSignals As CVotingSignalsBase = Nothing
            ' Analyze covers records 0 to NumRec and fills oSignals, passed ByRef, with the
            ' manager's signals; the strategy's signals hang under them by name.
            oManager.Analyze(oDP, enuPeriodicity.enuPeriodDaily, 1, 0, oDP.NumRec, False, tSettings, Nothing, Nothing, oSignals)
            ' Trend's first child signals are the ones handed to the probe below; their only
            ' voting system is expected to be MA Crossover.
            Dim oSystems As CVotingSignalsBase = oSignals.GetSignals("Trend").ChildSignals(0)
            ' The keys are the bars where the test's crossing occurs, in order; each value tells
            ' the side, True meaning a long vote, shown as "1", and False a short, shown as "-1".
            Dim colCross As SortedList(Of Integer, Boolean) = AnalysisTests.Crossings(oDP, 20)

            ' The probe is placed on a shown form, as on a chart, before it is set up.
            Using oForm As New Form, oProbe As New ctlBlockSystemTestingProbe
                oForm.Controls.Add(oProbe)
                oForm.Show()
                ' The third and fourth crossings (key indexes 2 and 3) are probed, so the wave
                ' must cross at least four times in 300 bars.
                For Each nRec As Integer In {colCross.Keys(2), colCross.Keys(3)}
                    ' Each call builds a new DataTable for bar nRec, so the grid's DataSource is
                    ' read again after every call.
                    oProbe.SetupVoteProbe(oSystems, Date.MaxValue, oDP, nRec, 0)
                    Dim dtRows As DataTable = CType(oProbe.tdbSystems.DataSource, DataTable)
                    Assert.Equal(1, dtRows.Rows.Count)
                    Assert.Equal("MA Crossover", dtRows.Rows(0)(0))
                    ' Column 1 holds the vote's side as text, and it must match the crossing's
                    ' direction on that bar.
                    Assert.Equal(If(colCross(nRec), "1", "-1"), dtRows.Rows(0)(1))
                Next
                ' The bar after a crossing has no vote, so the table is empty; the probe lists
                ' only systems voting on exactly the clicked bar.
                oProbe.SetupVoteProbe(oSystems, Date.MaxValue, oDP, colCross.Keys(2) + 1, 0)
                Assert.Equal(0, CType(oProbe.tdbSystems.DataSource, DataTable).Rows.Count)
            End Using
        End Using
    End Sub

    ''' The scoring probe shows each input of the probed side with its value (on/off inputs as
    ''' True or False), the score, its target (the N-Bar stop's bars) and the actual value as not
    ''' available before it is known.
    <Fact>
    Public Sub ScoringProbeShowsTheInputsAndTheScore()
        Using oFolder As New CEngineFolder(False)
            Dim colInputs As New Collection
            ' Input 1 is an on/off input with no side, so it is shown for either side; input 2 is
            ' Short-only and input 3 Long-only with timeframe 2.
            colInputs.Add(New modAIUtils.TypeInput With {.nNumber = 1, .sFormula = "Trend", .sSymbol = "", .nSignal = modAITypes.enuAISignalType.None, .nType = modAITypes.enuAIMeasurementType.aiBoolean})
            colInputs.Add(New modAIUtils.TypeInput With {.nNumber = 2, .sFormula = "Velocity", .sSymbol = "", .nSignal = modAITypes.enuAISignalType.Short})
            colInputs.Add(New modAIUtils.TypeInput With {.nNumber = 3, .sFormula = "Direction", .sSymbol = "", .nTimeframe = 2, .nSignal = modAITypes.enuAISignalType.Long})
            ' The probe is on the long side at record 10, so the Short-only Velocity input is left
            ' out of the grid.
            Dim oProbe As New CAIProbe With {.LongSig = True, .Rec = 10}
            ' The results line up with the inputs that are shown, one each in order: the first
            ' with BoolOperator set shows as "True", the second as its value 3.5.
            oProbe.AIResults.Add(False, 1)
            oProbe.AIResults(0).BoolOperator = True
            oProbe.AIResults.Add(False, 3.5)

            ' N-Bar is the enabled stop here, so the target line gives its bar count rather than
            ' the Next Pivot Point's term.
            Dim oNBar As New VTStops80.CStops_NBar With {.Enabled = True}
            ' No actual value is known (Single.NaN), so the actual label reads Not Available; the
            ' 70 passed is the score shown as "Score: 70".
            Using oForm As New frmBlockScoringProbe(enuSignals.Long, 70, colInputs, "Rules 12", VTNeuralNetworkSolver80.CNeuralNetwork.enuTargetType.APR, oNBar, New VTStops80.CStops_NextPivotPoint, oProbe, 0.42, Single.NaN, 0)
                oForm.Show()
                Dim dvRows As DataView = CType(oForm.tdbInputs.DataSource, DataView)
                Assert.Equal({"Trend", "Direction"}, dvRows.Cast(Of DataRowView).Select(Function(r) CStr(r("Input"))).ToArray)
                Assert.Equal({"True", "3.5"}, dvRows.Cast(Of DataRowView).Select(Function(r) CStr(r("Result"))).ToArray)
                ' A timeframe of 2 is shown relative to the current one, as "Current + 2".
                Assert.Equal("Current + 2", dvRows(1)("Timeframe"))
                Assert.Equal("Score: 70", oForm.lblCutOff.Text)
                Assert.Equal("Calculation: APR", oForm.lblCalculation.Text)
                Assert.Equal("Actual Value: Not Available", oForm.lblActual.Text)
                ' The bar count is read from the stop's first parameter rather than written out,
                ' so the test does not depend on N-Bar's default.
                Assert.Equal("Number of bars: " & oNBar.ParameterValue(0), oForm.lblTargetInfo.Text)
            End Using
        End Using
    End Sub

    ''' The consensus probe shows each input of the probed side with its bin (a binned input its
    ''' bin's number and edges, another its value), the score the matrix gives it, the target (the
    ''' Next Pivot Point stop's term) and how far the actual score was off.
    <Fact>
    Public Sub ConsensusProbeShowsTheInputsTheirBinsAndTheScore()
        Using oFolder As New CEngineFolder(False)
            Dim colInputs As New Collection
            ' The Bin input shows its bin's number and edges; the Value input Direction, with
            ' timeframe -1, shows only its value.
            colInputs.Add(New modAIUtils.TypeInput With {.nNumber = 1, .sFormula = "Trend", .sSymbol = "ABC", .nSignal = modAITypes.enuAISignalType.None, .nType = modAITypes.enuAIMeasurementType.Bin})
            colInputs.Add(New modAIUtils.TypeInput With {.nNumber = 2, .sFormula = "Velocity", .sSymbol = "", .nSignal = modAITypes.enuAISignalType.Short})
            colInputs.Add(New modAIUtils.TypeInput With {.nNumber = 3, .sFormula = "Direction", .sSymbol = "", .nTimeframe = -1, .nSignal = modAITypes.enuAISignalType.Long, .nType = modAITypes.enuAIMeasurementType.Value})
            Dim oProbe As New CAIProbe With {.LongSig = True, .Rec = 10}
            ' The third argument of each result is what the "Condition Result" column shows, True
            ' for Trend and False for Direction.
            oProbe.AIResults.Add(False, 1, True)
            oProbe.AIResults.Add(False, 3.5, False)
            ' Two bins an input: coefficients from -1 to 3, so 3 scores 100 and 2 scores 75.
            Dim oMatrix As New VTConsensusMatrixSolver80.CMatrix({New Single() {0, 1}, New Single() {2, 5}}, {New Single() {-1, 3}, New Single() {1, 2}})
            ' Here only the Next Pivot Point stop is enabled, so it is named as the target and its
            ' Medium term fills the target line.
            Dim oNPP As New VTStops80.CStops_NextPivotPoint With {.Enabled = True, .Term = enuTerm.Medium}

            Using oForm As New frmBlockConsensusProbe(enuSignals.Long, 70, colInputs, "Consensus of 2 inputs", VTConsensusMatrixSolver80.CMatrix.enuTargetType.Direction, New VTStops80.CStops_NBar, oNPP, oProbe, 0.42, 0.3, 63, oMatrix, "ABC_1")
                oForm.Show()
                Dim dvRows As DataView = CType(oForm.tdbInputs.DataSource, DataView)
                Assert.Equal({"Trend", "Direction"}, dvRows.Cast(Of DataRowView).Select(Function(r) CStr(r("Variable"))).ToArray)
                ' Trend's result of 1 is shown as bin 1, with 0 and 1 as the edges of that bin.
                Assert.Equal({"1", "0", "1"}, {CStr(dvRows(0)("Bin Value")), CStr(dvRows(0)("Low Value")), CStr(dvRows(0)("High Value"))})
                Assert.Equal({"3.5", "3.5"}, {CStr(dvRows(1)("Bin Value")), CStr(dvRows(1)("High Value"))})
                Assert.Equal({100.0F, 75.0F}, dvRows.Cast(Of DataRowView).Select(Function(r) CSng(r("Score"))).ToArray)
                Assert.Equal({"True", "False"}, dvRows.Cast(Of DataRowView).Select(Function(r) CStr(r("Condition Result"))).ToArray)
                Assert.Equal("Current - 1", dvRows(1)("Timeframe"))
                Assert.Equal("Score: 70", oForm.lblCutOff.Text)
                Assert.Equal("Calculation: Direction", oForm.lblCalculation.Text)
                Assert.Equal("Target: Next Pivot Point", oForm.lblTarget.Text)
                Assert.Equal("Term: Medium", oForm.lblTargetInfo.Text)
                ' The expected 10 % equals the 7 points between the score 70 and the 63 passed,
                ' taken as a share of 70.
                Assert.Equal("Score Error: 10 %", oForm.lblError.Text)
                Assert.Equal("Consensus Matrix Information", oForm.fraInformation.Text)
            End Using
        End Using
    End Sub

    ''' The GA block's form opens on its genes and tells how many rules could be made of them before
    ''' training; its accuracy control shows the chosen level's limits and gives back the ones typed.
    <Fact>
    Public Sub GABlockFormShowsItsGenesAndAccuracy()
        Using oFolder As New CEngineFolder(False)
            Dim sPath As String = oFolder.AppPath & "\GA.ots"
            ' An empty database is made at GA.ots first, since the GA is constructed on that path.
            VCheck.modGlobals.goDBEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0").Close()
            Dim oGA As New VTGeneticAlgorithmSolver80.CGeneticAlgorithm("GA", 2, sPath)
            ' The expected 10 possible configurations are counted from this discretization of 5
            ' over the two genes.
            oGA.Discretization = 5
            Dim colGenes As New Collection
            colGenes.Add(New modAIUtils.TypeInput With {.nNumber = 1, .sFormula = "Trend", .sSymbol = "", .nType = modAITypes.enuAIMeasurementType.enuScale})
            colGenes.Add(New modAIUtils.TypeInput With {.nNumber = 2, .sFormula = "Velocity", .sSymbol = "", .nType = modAITypes.enuAIMeasurementType.enuValue})
            ' There are four lookups; only the first gets limits, Hits 5 and APR 12, both enabled,
            ' so its SNR stays unset.
            Dim atCanned(3) As VTGeneticAlgorithmSolver80.CGeneticAlgorithm.TypeGALookup
            atCanned(0).SetLimit("Hits", True, 5)
            atCanned(0).SetLimit("APR", True, 12)

            Using oForm As New frmBlockGA
                oForm.Initialize(sPath, "GA", CBlockGASignals.enuCannedAccuracy.enuCustom, atCanned, New CBlockGASignals.TypeSymbolFilter, colGenes, Nothing, Nothing, oGA, "GA_", "", "")
                oForm.Show()
                Assert.Contains("There are 10 possible chromosome configurations", oForm.lblInformationLong.Text)
            End Using

            Using oForm As New Form, oAccuracy As New ctlGAAccuracy
                oForm.Controls.Add(oAccuracy)
                ' The same custom lookups are shown, and the first one's limits fill the boxes:
                ' Hits reads 5 and the unset SNR is empty.
                oAccuracy.Initialize(CBlockGASignals.enuCannedAccuracy.enuCustom, atCanned)
                oForm.Show()
                Assert.Equal("5", oAccuracy.txtHits.Text)
                Assert.Equal("", oAccuracy.txtSNR.Text)
                ' Typing 8 in Hits and clearing APR should come back from GetValues as an enabled
                ' minimum of 8 and a disabled APR limit.
                oAccuracy.txtHits.Text = "8"
                oAccuracy.txtAPR.Text = ""
                Dim nCanned As CBlockGASignals.enuCannedAccuracy
                Dim atResult() As VTGeneticAlgorithmSolver80.CGeneticAlgorithm.TypeGALookup = Nothing
                oAccuracy.GetValues(nCanned, atResult)
                Assert.Equal(8, atResult(0).MinHits)
                Assert.True(atResult(0).EnableMinHits)
                Assert.False(atResult(0).EnableMinAPR)
            End Using
        End Using
    End Sub

End Class
