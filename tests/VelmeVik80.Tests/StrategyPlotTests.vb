Imports System.Drawing
Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The strategies on a symbol's chart, through the running program: their trades' stops drawn
''' over the bars, and the probe of a strategy's systems block.
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>
    ''' A profile whose daily time frame is analysed by the strategy sStrategy (MA crossover, a Fixed
    ''' Loss stop), with 300 daily bars (a wave) of sSymbol analysed and charted: the chart window.
    ''' </summary>
    Private Function AnalysedChart(ByVal sSymbol As String, ByVal sStrategy As String) As Form
        Dim sProfile As String = P.ProfilePath(sStrategy)
        WriteDailyBars(sSymbol, 300, Function(i) CSng(100 + 10 * Math.Sin(i / 8.0)))
        P.UI(Sub()
                 NewStrategy(sStrategy, "Fixed Loss")
                 P.Core.mnuFileNewClick(sProfile)
                 VTUtility80.modUtilityMain.goVote.EnableStrategy(sStrategy)
                 SaveDailyTimeframe()
                 P.Core.mnuFileOpenClick(sProfile)
                 CType(P.Core, IOTSignalWatch).AddSymbol(sSymbol, "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
                 P.Core.txtSymbolKeyPress(sSymbol.ToLower())
                 VTUtility80.modUtilityMain.goOTProcessCallback.CmdRequestAddSymbolToAnalyze("", "", sSymbol, "US", "NYSE", enuSymbolType.Stock, enuSymbolCommand.enuSymbolAnalyze, enuSymbolTestPriority.enuPriorityBulk, enuProcessRequire.enuTestCommandAnalyze, enuNeuralNetworkPass.enuAnalyze)
             End Sub)
        Return P.UI(Function()
                        Dim oChart As Form = Application.OpenForms.Cast(Of Form).Single(Function(o) o.Name = "frmDirectX_1")
                        oChart.WindowState = FormWindowState.Normal
                        oChart.ClientSize = New Size(300, 200)
                        oChart.BringToFront()
                        Return oChart
                    End Function)
    End Function

    Private Sub DropStrategy(ByVal sStrategy As String)
        CloseCharts()
        P.UI(Sub() CType(VTUtility80.modUtilityMain.goVote, VTVotingEngine80.CStrategyManager).DeleteStrategy(sStrategy))
    End Sub

    ''' With Plot Stops on Chart (Edit > Chart Options) the chart draws over the bars the stop of
    ''' each trade the strategies voted (in the stop's red); without it none is drawn.
    <Fact>
    Public Sub ChartPlotsTheStopsOfTheStrategiesTradesWhenTheTemplateShowsStops()
        Dim fnShowStops As Action(Of Boolean) = Sub(bShow) WithDialog(Sub() P.Core.mnuEditChartOptionsClick(), "frmChartOptions",
                                                                       Function(oDialog)
                                                                           Member(Of CheckBox)(oDialog, "chkShowStops").Checked = bShow
                                                                           Member(Of Button)(oDialog, "cmdClose").PerformClick()
                                                                           Return True
                                                                       End Function)
        Try
            Dim oWindow As Form = AnalysedChart("PLT", "Plotted")
            Dim oPrices As New Rectangle(0, 60, 264, 115)
            Assert.Equal(0, CountColor(ChartImage(oWindow), Color.Red, oPrices))
            fnShowStops(True)
            Assert.True(CountColor(ChartImage(oWindow), Color.Red, oPrices) > 20, LogText())
        Finally
            fnShowStops(False)
            DropStrategy("Plotted")
        End Try
    End Sub

    ''' A right click on the vote line of a strategy's systems block, on the bar of a trade's signal,
    ''' opens the systems probe: it lists the system that voted there.
    <Fact>
    Public Sub SystemsProbeOfAStrategysBlockListsTheSystemVotingOnTheBar()
        Try
            AnalysedChart("PRS", "Probed")
            Dim asRow() As String = WithDialog(
                Sub()
                    Dim oAnalyze As VTProcess80.CAnalyze = VTProcess80.modMain.goAnalyzeServer.GetReference("PRS", "US", "NYSE", enuSymbolType.Stock, Nothing)
                    Dim oData As VTProcess80.CRTData = VTProcess80.modMain.goDataServer.GetReference("PRS", "US", "NYSE", enuSymbolType.Stock, Nothing)
                    Dim oSignals As CVotingSignalsBase = oAnalyze.SignalsPC("", enuPeriodicity.Daily, 1)
                    Dim aoOrders() As COrderStrategy = Nothing
                    oSignals.GetOrders(enuPeriodicity.Daily, 1, aoOrders)
                    Dim tSettings As TypeAnalyzeSettings
                    CType(VTUtility80.modUtilityMain.goVote, CStrategyBlockBase).ClickVote(2, 0, "Probed", "Systems", oData.DPObject(enuPeriodicity.Daily, 1), Nothing, oSignals, tSettings, Nothing, enuPeriodicity.Daily, 1, aoOrders(0).nSigEntryRec, "")
                    VTProcess80.modMain.goAnalyzeServer.FreeReference(oAnalyze, Nothing)
                    VTProcess80.modMain.goDataServer.FreeReference(oData, Nothing)
                End Sub, "Form",
                Function(oForm)
                    Dim oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid = Member(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oForm.Controls(0), "tdbSystems")
                    Dim dtRows As DataTable = CType(oGrid.DataSource, DataTable)
                    oForm.Close()
                    Return dtRows.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray()
                End Function)
            Assert.Equal({"MA Crossover"}, asRow)
        Finally
            DropStrategy("Probed")
        End Try
    End Sub

End Class
