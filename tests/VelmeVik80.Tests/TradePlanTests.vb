Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The trade plans (047 trade plan engine) of the paper client, through the running program.
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>The paper client's trade plans with the template "Stop" (buy, then a 2 % stop) kept.</summary>
    Private Function PaperPlans() As ITradePlanManager
        Dim oPlans As ITradePlanManager = Broker("Paper").TradePlanManager
        Assert.True(P.UI(Function() oPlans.SaveTemplate(TradePlanTemplates.StopTemplate(oPlans, "Stop"), "")))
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
        WithDialog(Sub() Member(Of Button)(oWindow, "cmdClosePosition").PerformClick(), "frmClosePosition",
                   Function(oDialog)
                       oDialog.DialogResult = DialogResult.OK
                       Return True
                   End Function)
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
        Dim oChart As Form = ChartSymbol("QuickStop", "QTS", 41)
        Dim sBars As String = IO.Path.Combine(P.AppDir, "Data", "US", "NYSE", "QTS_1_2_1.csv")
        Dim asBars() As String = IO.File.ReadAllLines(sBars)
        IO.File.WriteAllLines(sBars, asBars.Take(40))
        ClickChartMenu(oChart, "mnuReloadData")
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

End Class
