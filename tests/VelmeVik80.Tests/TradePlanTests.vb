Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The trade plans (047 trade plan engine) of the paper client, through the running program.
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>
    ''' The paper client's trade plans with the templates "Stop" (buy at once, then a 2 % stop) and
    ''' "Next Open" (alike, buying at the next open) kept.
    ''' </summary>
    Private Function PaperPlans() As ITradePlanManager
        Dim oPlans As ITradePlanManager = Broker("Paper").TradePlanManager
        Assert.True(P.UI(Function() oPlans.SaveTemplate(TradePlanTemplates.StopTemplate(oPlans, "Stop", IOrder.enuOrderType.enuMarket), "") AndAlso
                                    oPlans.SaveTemplate(TradePlanTemplates.StopTemplate(oPlans, "Next Open"), "")))
        Return oPlans
    End Function

    ''' <summary>
    ''' A new profile of sSymbol (5 daily bars), a paper account of 100,000 and the paper client's
    ''' trade plans with the template "Stop".
    ''' </summary>
    Private Function PaperPlansOn(ByVal sProfile As String, ByVal sSymbol As String, ByVal sAccount As String) As ITradePlanManager
        WriteDailyBars(sSymbol, 5)
        P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath(sProfile)))
        P.UI(Function() CType(P.Core, IOTSignalWatch).AddSymbol(sSymbol, "US", "NYSE", enuSymbolType.enuSymbolTypeStock))
        P.UI(Function() Broker("Paper").AddAccount(sAccount, sAccount, 100000, Nothing, 1, False, ""))
        Return PaperPlans()
    End Function

    ''' <summary>
    ''' A chart of sSymbol's 41 bars (ChartSymbol) whose last bar is held back: its data file without
    ''' it, reloaded. The bars' file and its lines, all of them.
    ''' </summary>
    Private Function ChartHoldingBackABar(ByVal sProfile As String, ByVal sSymbol As String, ByRef oChart As Form, ByRef asBars() As String) As String
        oChart = ChartSymbol(sProfile, sSymbol, 41)
        Dim sBars As String = IO.Path.Combine(P.AppDir, "Data", "US", "NYSE", sSymbol & "_1_2_1.csv")
        asBars = IO.File.ReadAllLines(sBars)
        IO.File.WriteAllLines(sBars, asBars.Take(40))
        ClickChartMenu(oChart, "mnuReloadData")
        Return sBars
    End Function

    ''' <summary>
    ''' A plan of the template "Stop" buys 100 TPA (last close 104) for a paper account: the fill
    ''' opens the position the client's plans find the plan on; the brokerage window's Close... (its
    ''' dialog) takes the plan off as it sells the position.
    ''' </summary>
    <Fact>
    Public Sub TradePlanOnAPaperPositionIsFoundAndTakenOffWhenThePositionCloses()
        Dim oPlans As ITradePlanManager = PaperPlansOn("TradePlans", "TPA", "Plans")
        Dim oPaper As IBrokerClient = Broker("Paper")
        Dim sError As String = ""
        Assert.True(P.UI(Function() oPlans.CreateTradePlanAutoEx("", "Stop", "TPA", "US", "Plans", IOrder.enuOrderAction.enuBuy, 100, sError)), sError)
        Dim oPosition As IPosition = WaitFor(Function() oPaper.OpenPositionCollection.SubPositionsByAccount("Plans").FirstOrDefault())
        Assert.Equal({100.0, 104.0}, {CDbl(oPosition.CloseableQuantity), oPosition.EntryPrice})
        Dim oPlan As ITradePlan = P.UI(Function() oPlans.ActiveTradePlan("Plans", "TPA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock))
        Assert.Equal({True, 100.0F, 2}, {oPlan.LongSide, oPlan.InitialQuantity, oPlan.Steps.Count})

        Dim oWindow As Form = BrokerageWindow("tabPositions", "Plans")
        P.UI(Sub() Member(Of ListView)(oWindow, "lvwOpenPositions").Items.Cast(Of ListViewItem).Single(Function(o) CType(o.Tag, IPosition).Symbol = "TPA").Selected = True)
        ClosePosition(oWindow)
        WaitFor(Function() Not oPaper.OpenPositionCollection.SubPositionsByAccount("Plans").Any())
        Assert.Null(P.UI(Function() oPlans.ActiveTradePlan("Plans", "TPA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)))
        P.UI(Sub() oWindow.Close())
    End Sub

    ''' <summary>
    ''' Quick Trade buys 100 QTS at 139 with the template "Stop" (Fixed Loss 2 %: 136.22); a later
    ''' bar (low 129, close 130) is added to QTS's data and reloaded (the chart's Reload Data), and
    ''' the brokerage updates the portfolio: the plan's stop fires and its stop sell at 136.22, placed
    ''' through the paper client, sells the position at 130 (the price gapped below the stop); the
    ''' completed plan is taken off.
    ''' </summary>
    <Fact>
    Public Sub QuickTradePlansStopSellsThePositionAtALaterPrice()
        ' The last of QTS's 41 bars is held back until after the buy.
        Dim oChart As Form = Nothing, asBars() As String = Nothing
        Dim sBars As String = ChartHoldingBackABar("QuickStop", "QTS", oChart, asBars)
        Dim oQuick As Form = QuickTradeBuy("QuickStop")
        Dim oPaper As IBrokerClient = Broker("Paper")
        Assert.Equal(139.0, WaitFor(Function() oPaper.OpenPositionCollection.SubPositionsByAccount("QuickStop").FirstOrDefault()).EntryPrice)
        IO.File.AppendAllLines(sBars, {asBars(40).Split(","c)(0) & ",131,132,129,130,1000,0"})
        ClickChartMenu(oChart, "mnuReloadData")
        P.UI(Sub() VTUtility80.modUtilityMain.goBrokerManager.UpdatePortfolio())

        Dim oSold As IPosition = WaitFor(Function() oPaper.HistPositionCollection.SubPositionsByAccount("QuickStop").SingleOrDefault())
        Dim oSell As IOrder = oPaper.HistOrderCollection.OrdersByAccount("QuickStop").Single(Function(o) o.OrderAction = IOrder.enuOrderAction.enuSell)
        Assert.Equal({136.22, 130.0, -900.0}, {Math.Round(oSell.StopPrice, 2), oSell.ExecutionPrice, oSold.RealizedPL})
        Assert.Empty(oPaper.OpenPositionCollection.SubPositionsByAccount("QuickStop"))
        Assert.Null(P.UI(Function() oPaper.TradePlanManager.ActiveTradePlan("QuickStop", "QTS", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)))
        P.UI(Sub() oQuick.Close())
        CloseCharts()
        P.UI(Function() oPaper.DeleteAccount("QuickStop", ""))
    End Sub

    ''' <summary>
    ''' A plan applied to a paper position in the charted symbol TPC (40 bars up to a close of 139) is
    ''' drawn on its chart: a marker on the last bar and its stop 2 % under the entry; taken off, it
    ''' is no longer drawn.
    ''' </summary>
    <Fact>
    Public Sub TradePlanIsDrawnOnItsSymbolsChart()
        Dim oWindow As Form = ChartSymbol("TradePlanChart", "TPC", 40)
        Dim oChart As Object = P.UI(Function() Member(Of Object)(Member(Of IDictionary)(P.Core, "moChartViews").Values.Cast(Of Object).Single(Function(o) Member(Of Control)(o, "Window") Is oWindow), "Chart"))
        P.UI(Function() Broker("Paper").AddAccount("PlanChart", "PlanChart", 100000, Nothing, 1, False, ""))
        Dim oPlans As ITradePlanManager = PaperPlans()
        Dim fnLines As Func(Of List(Of Drawing.PointF())) = Function() P.UI(Function() New List(Of Drawing.PointF())(Member(Of List(Of Drawing.PointF()))(Member(Of Object)(oChart, "moTradePlanPlot"), "mcolLines")))
        Try
            Assert.True(P.UI(Function() oPlans.CreateTradePlanAutoEx("", "Stop", "TPC", "US", "PlanChart", IOrder.enuOrderAction.enuBuy, 100, "")))
            ChartImage(oWindow)
            Dim colLines As List(Of Drawing.PointF()) = fnLines()
            Assert.Equal(2, colLines.Count)
            Assert.Equal(139 * 0.98F, colLines(1)(0).Y, 3)
            Assert.Equal(colLines(1)(0).Y, colLines(1)(1).Y)
        Finally
            P.UI(Function() oPlans.UnapplyTradePlan("TPC", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, ""))
        End Try
        ChartImage(oWindow)
        Assert.Empty(fnLines())
        CloseCharts()
        P.UI(Function() Broker("Paper").DeleteAccount("PlanChart", ""))
    End Sub

    ''' <summary>
    ''' Edit > Strategies > New offers the shipped template Trade Plans (MA Crossover voted into a
    ''' trade plans block). Made while Brokerage\Templates is empty, the block has the manager's
    ''' empty template: two symbols analysed give no trades and no error is logged. Once the manager
    ''' keeps "Stop" (buy or sell short at the next open, 2 % stop), the profile reopened trades by it:
    ''' TPX (closes 100 + bar up to bar 39, then 90; opens half a point under, highs and lows a point
    ''' off) is bought after the vote of bar 1 at bar 2's open, 101.5, stopped (99.47) on bar 40,
    ''' which opens under the stop at 89.5, then sold short after bar 40's vote at 89.5, its stop
    ''' (91.29) never reached up to the last close, 90; TPY (50 + bar, then 45) is bought at 51.5,
    ''' stopped at bar 40's open, 44.5, and sold short there, stopped at 45.39 on bar 42 (high 46).
    ''' </summary>
    <Fact>
    Public Sub NewStrategyFromTheTradePlansTemplateTradesByTheDefaultPlan()
        Dim oGlobal As ITradePlanManager = VTUtility80.modUtilityMain.goBrokerManager.GlobalTradePlanManager
        Dim sTemplates As String = IO.Path.Combine(P.AppDir, "Brokerage", "Templates")
        If IO.Directory.Exists(sTemplates) Then Array.ForEach(IO.Directory.GetFiles(sTemplates), AddressOf IO.File.Delete)
        P.UI(Sub() oGlobal.CacheTemplates())
        Dim sProfile As String = P.ProfilePath("PlanStrategy")
        Dim nLog As Integer = LogText().Length
        P.UI(Sub() P.Core.mnuFileNewClick(sProfile))
        Dim oList As Form = WithDialog(Sub() P.Field(Of ToolStripMenuItem)("mnuEditToDoList").PerformClick(), "frmToDoList", Function(f) f)
        Try
            Dim oNew As Form = WithDialog(Sub() Member(Of Button)(Member(Of Object)(oList, "ctlStrategySelector"), "cmdNew").PerformClick(), "frmStrategyNew", Function(f) f)
            P.UI(Sub()
                     Member(Of ComboBox)(oNew, "cmbStrategyBase").SelectedItem = "Trade Plans"
                     Member(Of TextBox)(oNew, "txtStrategyName").Text = "Made Plans"
                 End Sub)
            WithDialog(Sub() Member(Of Button)(oNew, "cmdOK").PerformClick(), "frmBlockSystems",
                       Function(f)
                           Member(Of Button)(f, "cmdOK").PerformClick()
                           Return True
                       End Function)
            WithDialog(Sub()
                       End Sub, "frmTemplateEditor",
                       Function(f)
                           Member(Of Button)(f, "cmdCancel").PerformClick()
                           Return True
                       End Function)
            P.UI(Sub() Member(Of Button)(oList, "cmdOK").PerformClick())
            WriteDailyBars("TPX", 60, Function(i) If(i < 40, 100 + i, 90))
            WriteDailyBars("TPY", 60, Function(i) If(i < 40, 50 + i, 45))
            P.UI(Sub()
                     SaveDailyTimeframe()
                     CType(P.Core, IOTSignalWatch).AddSymbol("TPX", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
                     CType(P.Core, IOTSignalWatch).AddSymbol("TPY", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
                     P.Core.mnuFileOpenClick(sProfile)
                 End Sub)
            Assert.Equal({0, 0}, {StrategyOrders("TPX").Length, StrategyOrders("TPY").Length})
            Assert.DoesNotContain("NullReferenceException", LogText().Substring(nLog))

            Assert.True(P.UI(Function() oGlobal.SaveTemplate(TradePlanTemplates.StopTemplate(oGlobal, "Stop"), "")))
            P.UI(Sub() P.Core.mnuFileOpenClick(sProfile))
            Dim asTrades() As String = {"TPX", "TPY"}.Select(Function(sSymbol) String.Join(" ", StrategyOrders(sSymbol).Select(Function(o) String.Join(",", If(o.bLong, "L", "S"), o.nEntryRec, o.aoOrderTradePlan.First.fPrice, o.nExitRec, o.aoOrderTradePlan.Last.fPrice)))).ToArray
            Assert.Equal({"L,2,101.5,40,89.5 S,41,89.5,59,90", "L,2,51.5,40,44.5 S,41,44.5,42,45.39"}, asTrades)
        Finally
            P.UI(Sub()
                     If oList.Visible Then oList.Close()
                     CType(VTUtility80.modUtilityMain.goVote, VTVotingEngine80.CStrategyManager).DeleteStrategy("Made Plans")
                 End Sub)
        End Try
    End Sub

    ''' <summary>
    ''' A plan of "Stop" buys 100 TPD (39 bars of 41 charted, last close 138) at once: its stop's
    ''' line stands at the plan's stop, 2 % under the fill (135.24). The next bar (low 135, close
    ''' 137) reaches the stop, whose stop sell waits at the paper client there: the line stays at the
    ''' order's level (not 2 % under the last close). Dragged 10 pixels down on the chart, the line
    ''' moves the plan's stop and the client's order to the price dropped at and is drawn there at
    ''' once; the last bar (open 135, low 120) fills the sell there.
    ''' </summary>
    <Fact>
    Public Sub DraggedStopLineMovesThePlansStopAndReplacesItsOrder()
        Dim oWindow As Form = Nothing, asBars() As String = Nothing
        Dim sBars As String = ChartHoldingBackABar("PlanDrag", "TPD", oWindow, asBars)
        IO.File.WriteAllLines(sBars, asBars.Take(39))
        ClickChartMenu(oWindow, "mnuReloadData")
        Dim oPaper As IBrokerClient = Broker("Paper")
        P.UI(Function() oPaper.AddAccount("PlanDrag", "PlanDrag", 100000, Nothing, 1, False, ""))
        Dim oPlans As ITradePlanManager = PaperPlans()
        Assert.True(P.UI(Function() oPlans.CreateTradePlanAutoEx("", "Stop", "TPD", "US", "PlanDrag", IOrder.enuOrderAction.enuBuy, 100, "")))
        Dim oChart As Object = P.UI(Function() Member(Of Object)(Member(Of IDictionary)(P.Core, "moChartViews")(Member(Of Short)(oWindow, "mnWindowID")), "Chart"))
        Dim fnLine As Func(Of Single) = Function()
                                            ChartImage(oWindow)
                                            Return P.UI(Function() Member(Of List(Of Drawing.PointF()))(Member(Of Object)(oChart, "moTradePlanPlot"), "mcolLines")(1)(0).Y)
                                        End Function
        Assert.Equal(138 * 0.98F, fnLine(), 3)
        Dim sFireBar As String = asBars(39).Split(","c)(0) & ",137,138,135,137,1000,0"
        IO.File.WriteAllLines(sBars, asBars.Take(39).Concat({sFireBar}))
        ClickChartMenu(oWindow, "mnuReloadData")
        P.UI(Sub() VTUtility80.modUtilityMain.goBrokerManager.UpdatePortfolio())
        Dim oStop As IOrder = WaitFor(Function() oPaper.OpenOrderCollection.OrdersByAccount("PlanDrag").FirstOrDefault())
        Dim fLine As Single = fnLine()
        Assert.Equal({135.24, CSng(oStop.StopPrice)}, {Math.Round(oStop.StopPrice, 2), fLine})

        Dim fnConvert As Func(Of Boolean, Single, Single) = Function(bToDevice, fValue) P.UI(Function()
                                                                                                   Dim aoArgs() As Object = {[Enum].Parse(oChart.GetType().GetNestedType("enuChartArea"), "enuChartAreaPrice"), bToDevice, 100.0F, fValue, 0.0F, 0.0F}
                                                                                                   oChart.GetType().GetMethod("ConvertCoordinates", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oChart, aoArgs)
                                                                                                   Return CSng(aoArgs(5))
                                                                                               End Function)
        Dim fY As Single = fnConvert(True, fLine)
        Dim nWindowID As Short = Member(Of Short)(oWindow, "mnWindowID")
        P.UI(Sub()
                 P.Core.FormMouseDown(nWindowID, 1, 0, 100, fY)
                 P.Core.FormMouseMove(nWindowID, 1, 0, 100, fY + 5)
                 P.Core.FormMouseUp(nWindowID, 1, 0, 100, fY + 10)
             End Sub)
        Dim fDropped As Single = fnConvert(False, fY + 10)
        Dim oCondition As ITradeCondition = P.UI(Function() oPlans.ActiveTradePlan("PlanDrag", "TPD", "US", "NYSE", enuSymbolType.enuSymbolTypeStock).Steps(1).Conditions(0))
        Assert.True(fDropped < fLine - 1)
        Assert.Equal({fDropped, fDropped, fDropped}, {CSng(oCondition.AdjustedOffset), CSng(oPaper.OpenOrderCollection.OrdersByAccount("PlanDrag").Single.StopPrice), fnLine()})

        IO.File.WriteAllLines(sBars, asBars.Take(39).Concat({sFireBar, asBars(40).Split(","c)(0) & ",135,136,120,121,1000,0"}))
        ClickChartMenu(oWindow, "mnuReloadData")
        P.UI(Sub() VTUtility80.modUtilityMain.goBrokerManager.UpdatePortfolio())
        Dim oSell As IOrder = WaitFor(Function() oPaper.HistOrderCollection.OrdersByAccount("PlanDrag").FirstOrDefault(Function(o) o.OrderAction = IOrder.enuOrderAction.enuSell AndAlso o.OrderEvent = IOrder.enuOrderEvent.enuOrderExecuted))
        Assert.Equal(fDropped, CSng(oSell.ExecutionPrice))
        CloseCharts()
        P.UI(Function() oPaper.DeleteAccount("PlanDrag", ""))
    End Sub

End Class
