Imports VTPatternEngine80

<CollectionDefinition("Pattern engine", DisableParallelization:=True)>
Public Class PatternEngineCollection
End Class

''' <summary>The pattern engine as the program's core and analysis drive it, without a licence.</summary>
<Collection("Pattern engine")>
Public Class PatternEngineTests

    ''' The unlicensed program registers the program's own finders and those of version 3, not the
    ''' licensed CPRM4 ones. An analysis of a data pack finds the gaps, ranks them by the
    ''' classifications database, and the final pattern of each strength is the newest that ends
    ''' within the right edge: the gap down (strength 5) for every level, the older gap up
    ''' (strength 3) is outside. The results are kept: a new engine (the next start) still gives
    ''' them, also after the symbol's and the profile's analysis are reset; deleting the symbol's
    ''' results removes them.
    <Fact>
    Public Sub PatternsFoundRankedChosenKeptAndDeleted()
        Dim oApp As New CPatternApp
        Dim oDP As CTestSeries = CPatternApp.GapSeries()
        Dim oMgr As CPatternManager = oApp.NewManager()
        Dim oInfo As New CPatternInfo

        Assert.Equal(16, oMgr.NumPatterns)
        Assert.True(oMgr.PatternsEnabled)
        oMgr.AnalyzePatterns("Test", oDP, New CSeriesIndicators, oInfo)
        For Each nStrength As enuPatternPower In New enuPatternPower() {enuPatternPower.enuPatternPower1, enuPatternPower.enuPatternPower5}
            Assert.Equal("Gap Down", oInfo.FinalPattern(nStrength))
            Assert.Equal("Gap", oInfo.FinalShortName(nStrength))
            Assert.Equal(enuPatternPower.enuPatternPower5, oInfo.FinalStrength(nStrength))
            Assert.Equal(enuPatternDirection.enuShortCurrent, oInfo.FinalDirection(nStrength))
            Assert.Equal(oDP.Date(36), oInfo.FinalDate(nStrength))
        Next

        ' All patterns: the gap up is the latest strength 3 pattern of bars 30 to 35.
        Dim aoAll() As CPatternInfo = Nothing
        oMgr.GetAllPatterns(oDP, aoAll)
        Assert.Null(aoAll(29))
        Assert.Equal("Gap Up", aoAll(33).FinalPattern(enuPatternPower.enuPatternPower3))
        Assert.Equal(enuPatternDirection.enuLongCurrent, aoAll(33).FinalDirection(enuPatternPower.enuPatternPower3))
        Assert.Equal(oDP.Date(36), aoAll(39).FinalDate(enuPatternPower.enuPatternPower3))
        Assert.True(String.IsNullOrEmpty(aoAll(33).FinalPattern(enuPatternPower.enuPatternPower4)))

        oMgr.ResetSymbolAnalysis("TEST", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
        oMgr.ResetPatternAnalysis()
        Dim dSettings As Date = oMgr.SettingsDate
        oMgr.CloseProfile()
        oMgr.Dispose()

        Dim oNext As CPatternManager = oApp.NewManager()
        Assert.Equal(dSettings.ToString("s"), oNext.SettingsDate.ToString("s"))
        oInfo = New CPatternInfo
        oNext.GetFinalPatterns(oDP, oInfo)
        Assert.Equal("Gap Down", oInfo.FinalPattern(enuPatternPower.enuPatternPower5))

        oNext.DeletePatternResults("TEST", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
        oNext.GetFinalPatterns(oDP, oInfo)
        Assert.Equal("", oInfo.FinalPattern(enuPatternPower.enuPatternPower1))
        Assert.Equal(enuPatternPower.enuPatternPowerOff, oInfo.FinalStrength(enuPatternPower.enuPatternPower1))
        oNext.Dispose()
        Assert.False(modOTError.ErrorOccurred(), oApp.LogText())
    End Sub

    ''' Without the classifications databases nothing is analysed; with no finder enabled neither.
    <Fact>
    Public Sub NothingIsAnalysedWithoutClassificationsOrEnabledFinders()
        Dim oApp As New CPatternApp
        IO.File.Delete(IO.Path.Combine(oApp.AppDir, "Database", "Assistants.otd"))
        Dim oMgr As CPatternManager = oApp.NewManager()
        Dim oInfo As New CPatternInfo

        oMgr.AnalyzePatterns("Test", CPatternApp.GapSeries(), New CSeriesIndicators, oInfo)
        Assert.True(String.IsNullOrEmpty(oInfo.FinalPattern(enuPatternPower.enuPatternPower1)))
        Assert.DoesNotContain(oApp.Process.Calls, Function(s) s.StartsWith("set_ProcessMajor"))
        oMgr.Dispose()

        Dim oIni As New CIni(oApp.ProfilePath, "Ini")
        oIni.SaveData("Patterns_Gaps", "Enabled", False)
        oIni.Dispose()
        Assert.False(oApp.NewManager().PatternsEnabled)
    End Sub

    ''' The settings come from the profile: right edge, bars to run, Fibonacci terms, the finders'
    ''' lines; the pattern visibility is the right edge whatever the profile says, as the licence
    ''' for patterns is refused. Parameters the finder finds invalid are not taken, and the log
    ''' gives the finder's message.
    <Fact>
    Public Sub SettingsLoadedFromTheProfile()
        Dim oApp As New CPatternApp
        Dim oIni As New CIni(oApp.ProfilePath, "Ini")
        oIni.SaveData("Patterns", "RightEdge", 12)
        oIni.SaveData("Patterns", "MaxBars", 100)
        oIni.SaveData("Patterns", "FibonacciMT", True)
        oIni.SaveData("Patterns", "PatternVisibility", CInt(CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityAll))
        oIni.SaveData("Patterns_Gap", "Min Gap %", 0.0F)
        oIni.SaveData("Patterns_Gap", "LineColor1", &HFF00)
        oIni.Dispose()

        Dim oMgr As CPatternManager = oApp.NewManager()
        Assert.Equal(12, oMgr.RightEdge)
        Assert.Equal(100, oMgr.MaxBarsToRun)
        Assert.True(oMgr.FibonacciEnabled(enuTerm.enuTermMedium))
        Assert.False(oMgr.FibonacciEnabled(enuTerm.enuTermShort))
        Assert.Equal(CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge, oMgr.PatternVisibility)
        Dim oGap As CPatternBase = oMgr.GetPatternInfo().Single(Function(o) o.Pattern.UniqueID = "Gap").Pattern
        Assert.Equal(0.5F, oGap.ParameterValue(0))
        Assert.Equal(Drawing.Color.Lime.ToArgb, oGap.LineColor(1).ToArgb)
        Assert.Contains("Gaps (Patterns_Gap): Min Gap % must be above 0 and Island Bars at least 1.", oApp.LogText())
        oMgr.Dispose()
    End Sub

    ''' A copy of a finder's settings edited in its custom strength and its plot template leaves
    ''' the settings it was copied from as they were, and compares as changed.
    <Fact>
    Public Sub EditedCopyOfSettingsLeavesTheOriginal()
        Dim oApp As New CPatternApp
        Dim oMgr As CPatternManager = oApp.NewManager()
        Dim oGap As CPatternSettings = oMgr.GetPatternInfo().Single(Function(o) o.Pattern.UniqueID = "Gap")
        oGap.bCustomStrength = True
        Dim nHits As Integer = oGap.anMinHits(0), fProfit As Single = oGap.afMinProfit(1)
        Dim oCopy As CPatternSettings = CType(oGap.Clone(), CPatternSettings)
        oCopy.anMinHits(0) = nHits + 1
        oCopy.afMinProfit(1) = fProfit + 1
        Assert.Equal(nHits, oGap.anMinHits(0))
        Assert.Equal(fProfit, oGap.afMinProfit(1))
        Assert.NotEqual(0, oCopy.CompareTo(oGap))
        oCopy = CType(oGap.Clone(), CPatternSettings)
        oCopy.oPlotInfo.PlotArea = enuPCDChartZone.enuChartZoneVolumePlot
        Assert.NotEqual(enuPCDChartZone.enuChartZoneVolumePlot, oGap.oPlotInfo.PlotArea)
        Assert.NotEqual(0, oCopy.CompareTo(oGap))
        oMgr.Dispose()
    End Sub

    ''' PlotPatterns adds the pattern assistant to the chart's plot; drawn over the chart's bars it
    ''' draws the pattern within the right edge with the finder's bearish line and tags it with the
    ''' finder's short name in the tag colour; the older gap up is left out.
    <Fact>
    Public Sub PatternsPlottedOnTheChart()
        Dim oApp As New CPatternApp
        Dim oDP As CTestSeries = CPatternApp.GapSeries()
        Dim oMgr As CPatternManager = oApp.NewManager()
        Dim oPlot As New CFake(Of IOTSystemPlotEx)
        Dim oPicture As New CFake(Of IOTPicture)
        Dim oGraph As IOTGraph = Nothing
        oPlot.Handlers("AddGraph") = Function(aoArgs)
                                         oGraph = CType(aoArgs(0), IOTGraph)
                                         Return Nothing
                                     End Function

        oMgr.AnalyzePatterns("Test", oDP, New CSeriesIndicators, New CPatternInfo)
        oMgr.PlotPatterns("Test", oDP, New CSeriesIndicators, oPlot.Instance, enuPatternPower.enuPatternPower1, Date.MinValue, Date.MinValue, "", "")
        Assert.Equal(New String() {"AddGraph(VTPatternEngine80.CPatternPlotManager," & enuPCDChartZone.enuChartZonePricePlot.ToString() & ")"}, oPlot.Calls.ToArray())

        oGraph.Initialize(oPicture.Instance, Nothing, oDP)
        oGraph.Draw(0, 0, 400, 200, 0, 39)
        Dim asLines() As String = oPicture.Calls.Where(Function(s) s.StartsWith("Line(") OrElse s.StartsWith("Text(")).ToArray()
        Dim nRed As Integer = Drawing.ColorTranslator.ToWin32(Drawing.Color.Red)
        Assert.Equal(New String() {
            String.Format("Line(0,35,11,36,11,{0})", nRed), String.Format("Line(0,36,11,36,9.8,{0})", nRed),
            String.Format("Line(0,36,9.8,35,9.8,{0})", nRed), String.Format("Line(0,35,9.8,35,11,{0})", nRed),
            String.Format("Text(Gap,36,10.2,0,0,{0},,{1})", Drawing.ColorTranslator.ToWin32(Drawing.Color.Navy), CInt(enuTextFormat.enuTextFormatHCenter Or enuTextFormat.enuTextFormatBottom))}, asLines)
        oMgr.Dispose()
    End Sub

End Class
