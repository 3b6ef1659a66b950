Imports System.IO
Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The voting engine's probes through the running program: a click on a chart's vote line (the
''' signals under the bars) goes through the profile (goWorld.ClickVote) to the strategy manager.
''' </summary>
Partial Public Class ProgramTests

    ''' A daily time frame for the strategies and an enabled strategy analyse the charted symbol;
    ''' a right click on the chart's vote line then asks the strategy manager for a probe of all
    ''' the strategies' vote, which it answers with its own message.
    <Fact>
    Public Sub ClickOnAChartsVoteLineGoesToTheStrategyManager()
        WriteDailyBars("PRB", 300)
        P.UI(Sub()
                 NewStrategy("Prober")
                 P.Core.mnuFileNewClick(P.ProfilePath("Probes"))
             End Sub)
        Try
            Dim oVote As VTVotingEngine80.CStrategyManager = AddDailyTimeframeForStrategies()

            ' The symbol charted as the symbol box does (the chart takes its analysis), then the
            ' strategy enabled.
            P.UI(Function() CType(P.Core, IOTSignalWatch).AddSymbol("PRB", "US", "NYSE", enuSymbolType.enuSymbolTypeStock))
            P.UI(Sub() P.Core.txtSymbolKeyPress("prb"))
            Dim oWindow As Form = P.UI(Function() Application.OpenForms.Cast(Of Form).Single(Function(o) o.Name = "frmDirectX_1"))
            Dim oAnalyze As VTProcess80.CAnalyze = P.UI(Function() VTProcess80.modMain.goAnalyzeServer.GetReference("PRB", "US", "NYSE", enuSymbolType.Stock, Nothing))
            WithDialog(Sub() P.Field(Of ToolStripMenuItem)("mnuEditToDoList").PerformClick(), "frmToDoList",
                       Function(oList)
                           Dim oSelector As Object = Member(Of Object)(oList, "ctlStrategySelector")
                           oSelector.GetType().GetMethod("EnableStrategy").Invoke(oSelector, New Object() {"Prober", True})
                           Member(Of Button)(oList, "cmdOK").PerformClick()
                           Return True
                       End Function)
            Dim dEnd As Date = Now.AddSeconds(30)
            Do Until P.UI(Function() oAnalyze.SignalsPC("", enuPeriodicity.Daily, 1) IsNot Nothing) OrElse Now > dEnd
                Threading.Thread.Sleep(100)
            Loop
            P.UI(Sub() VTProcess80.modMain.goAnalyzeServer.FreeReference(oAnalyze, Nothing))

            ' The chart laid out in the window: its vote line is the bottom 14 pixels.
            P.UI(Sub() oWindow.Refresh())
            Dim nY As Integer = P.UI(Function() oWindow.ClientSize.Height) - 7
            Dim sMessage As String = WithMessage(Sub() GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oWindow, New Object() {New MouseEventArgs(MouseButtons.Right, 1, 150, nY, 0)}))
            P.UI(Sub() CType(CallByName(Member(Of Object)(P.Core, "moChartMenu"), "Strip", CallType.Get), ContextMenuStrip).Close())
            Assert.Equal("The vote probe for multiple strategies is not yet implemented. Please click on the individual strategies vote line.", sMessage)
        Finally
            ' The strategy goes (the other tests list AppPath\Strategies).
            CloseCharts()
            P.UI(Sub() CType(VTUtility80.modUtilityMain.goVote, VTVotingEngine80.CStrategyManager).DeleteStrategy("Prober"))
        End Try
    End Sub

End Class
