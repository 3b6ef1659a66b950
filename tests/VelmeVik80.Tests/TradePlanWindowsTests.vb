Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The trade plan windows (047) through the running program: Edit > Trade Plans and its template
''' editor, View > Quick Trade, and, behind their licence check (the stand-in refuses it, so the
''' menus stay hidden and the tests call them), View > Trade Throttle, View > Fulcrum Manager and
''' the list's Trade Basket.
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>A visible window of the program by its type name.</summary>
    Private Function OpenWindow(ByVal sFormType As String) As Form
        Return WaitFor(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = sFormType AndAlso f.Visible))
    End Function

    ''' <summary>A condition added in the template editor: its step, kind, stop parameters, order and next step.</summary>
    Private Shared Sub AddCondition(ByVal oEditor As Form, ByVal sStep As String, ByVal sKind As String, ByVal sParams As String, ByVal nAction As IOrder.enuOrderAction, ByVal nType As IOrder.enuOrderType, ByVal sQuantity As String, ByVal sNext As String)
        Member(Of TextBox)(oEditor, "txtStep").Text = sStep
        Member(Of ComboBox)(oEditor, "cboKind").SelectedItem = sKind
        Member(Of TextBox)(oEditor, "txtParams").Text = sParams
        Member(Of ComboBox)(oEditor, "cboAction").SelectedItem = nAction
        Member(Of ComboBox)(oEditor, "cboOrderType").SelectedItem = nType
        Member(Of TextBox)(oEditor, "txtQuantity").Text = sQuantity
        Member(Of TextBox)(oEditor, "txtNext").Text = sNext
        Member(Of Button)(oEditor, "cmdAdd").PerformClick()
    End Sub

    ''' <summary>
    ''' Edit > Trade Plans: New makes "Enter" (a buy at the next open; refused while its name is
    ''' empty) and "Guard" (a buy, then in step 2 the Fixed Loss stop at 3 % with a stop sell);
    ''' Edit... halves Enter's buy. Both are kept in the templates folder and read back from it, as
    ''' at the program's next start.
    ''' </summary>
    <Fact>
    Public Sub EditTradePlansMakesEditsAndKeepsTemplates()
        Dim oTemplates As Form = WithDialog(Sub() P.Core.mnuEditTradePlansClick(), "frmTemplates", Function(f) f)
        Dim sRefused As String = WithDialog(Sub() Member(Of Button)(oTemplates, "cmdNew").PerformClick(), "frmTemplateEditor",
                   Function(oEditor)
                       AddCondition(oEditor, "1", "Orders", "", IOrder.enuOrderAction.enuBuy, IOrder.enuOrderType.MARKET_ON_OPEN, "100", "0")
                       Member(Of Button)(oEditor, "cmdOK").PerformClick()
                       Dim sError As String = Member(Of Label)(oEditor, "lblError").Text
                       Member(Of TextBox)(oEditor, "txtName").Text = "Enter"
                       Member(Of Button)(oEditor, "cmdOK").PerformClick()
                       Return sError
                   End Function)
        Assert.Equal("The template has no name.", sRefused)
        WithDialog(Sub() Member(Of Button)(oTemplates, "cmdNew").PerformClick(), "frmTemplateEditor",
                   Function(oEditor)
                       Member(Of TextBox)(oEditor, "txtName").Text = "Guard"
                       AddCondition(oEditor, "1", "Orders", "", IOrder.enuOrderAction.enuBuy, IOrder.enuOrderType.MARKET_ON_OPEN, "100", "2")
                       AddCondition(oEditor, "2", "Fixed Loss", "3", IOrder.enuOrderAction.enuSell, IOrder.enuOrderType.STOP_ON_MARKET, "100", "0")
                       Member(Of Button)(oEditor, "cmdOK").PerformClick()
                       Return True
                   End Function)
        P.UI(Sub() Member(Of ListBox)(oTemplates, "lstTemplates").SelectedItem = "Enter")
        WithDialog(Sub() Member(Of Button)(oTemplates, "cmdEdit").PerformClick(), "frmTemplateEditor",
                   Function(oEditor)
                       Member(Of ListBox)(oEditor, "lstConditions").SelectedIndex = 0
                       Member(Of Button)(oEditor, "cmdRemove").PerformClick()
                       AddCondition(oEditor, "1", "Orders", "", IOrder.enuOrderAction.enuBuy, IOrder.enuOrderType.MARKET_ON_OPEN, "50", "0")
                       Member(Of Button)(oEditor, "cmdOK").PerformClick()
                       Return True
                   End Function)
        P.UI(Sub() Member(Of Button)(oTemplates, "cmdClose").PerformClick())

        Assert.True(IO.File.Exists(IO.Path.Combine(P.AppDir, "Brokerage", "Templates", "Guard.tpl")))
        Dim oPlans As ITradePlanManager = VTUtility80.modUtilityMain.goBrokerManager.GlobalTradePlanManager
        P.UI(Sub() oPlans.CacheTemplates())
        Dim oEnter As ITradePlanTemplate = P.UI(Function() oPlans.TradePlanTemplate("Enter"))
        Dim oGuard As ITradePlanTemplate = P.UI(Function() oPlans.TradePlanTemplate("Guard"))
        Assert.Equal(50.0F, oEnter.LongPlan.Steps(0).Conditions(0).Orders(0).QuantityPercent)
        Assert.Equal(IOrder.enuOrderAction.enuSellShort, oEnter.ShortPlan.Steps(0).Conditions(0).Orders(0).OrderAction)
        Dim oStop As ITradeCondition = oGuard.LongPlan.Steps(1).Conditions(0)
        Assert.Equal({"1", "Fixed Loss", "3"}, {CStr(oGuard.LongPlan.Steps(0).Conditions(0).NextStep), oStop.Stop.Name, CStr(oStop.Stop.ParameterValue(0))})
    End Sub

    ''' <summary>
    ''' View > Quick Trade on the charted symbol buys 100 with the template sTemplate for the new paper
    ''' account sAccount; the window.
    ''' </summary>
    Private Function QuickTradeBuy(ByVal sAccount As String, Optional ByVal sTemplate As String = "Stop") As Form
        P.UI(Function() Broker("Paper").AddAccount(sAccount, sAccount, 100000, Nothing, 1, False, ""))
        PaperPlans()
        P.UI(Sub() P.Core.mnuViewQuickTradeClick())
        Dim oQuick As Form = OpenWindow("frmQuickTrade")
        P.UI(Sub()
                 Member(Of ComboBox)(oQuick, "cboAccount").SelectedItem = sAccount
                 Member(Of ComboBox)(oQuick, "cboTemplate").SelectedItem = sTemplate
                 Member(Of TextBox)(oQuick, "txtQuantity").Text = "100"
                 Member(Of Button)(oQuick, "cmdBuy").PerformClick()
             End Sub)
        Return oQuick
    End Function

    ''' <summary>
    ''' View > Quick Trade on the charted QTC (40 bars of 41, last close 139): 100 bought with the
    ''' template "Next Open" for a paper account wait for the next bar (open 139.5, close 140), whose
    ''' open they fill at, and the position has the plan.
    ''' </summary>
    <Fact>
    Public Sub QuickTradeBuysTheChartedSymbolWithATemplatesPlan()
        ' The last of QTC's 41 bars is held back until after the buy.
        Dim oChart As Form = Nothing, asBars() As String = Nothing
        Dim sBars As String = ChartHoldingBackABar("QuickTrade", "QTC", oChart, asBars)
        Dim oQuick As Form = QuickTradeBuy("Quick", "Next Open")
        Dim oPlans As ITradePlanManager = Broker("Paper").TradePlanManager
        Assert.Empty(Broker("Paper").OpenPositionCollection.SubPositionsByAccount("Quick"))
        IO.File.WriteAllLines(sBars, asBars)
        ClickChartMenu(oChart, "mnuReloadData")
        P.UI(Sub() VTUtility80.modUtilityMain.goBrokerManager.UpdatePortfolio())
        Dim oPosition As IPosition = WaitFor(Function() Broker("Paper").OpenPositionCollection.SubPositionsByAccount("Quick").FirstOrDefault())
        Assert.Equal({"QTC", "100", "139.5"}, {oPosition.Symbol, CStr(oPosition.CloseableQuantity), CStr(oPosition.EntryPrice)})
        Assert.NotNull(P.UI(Function() oPlans.ActiveTradePlan("Quick", "QTC", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)))
        Assert.Equal({"QTC", "139.00"}, P.UI(Function() {Member(Of Label)(oQuick, "lblSymbol").Text, Member(Of Label)(oQuick, "lblPrice").Text}))
        P.UI(Sub() oQuick.Close())
        CloseCharts()
        P.UI(Function() Broker("Paper").DeleteAccount("Quick", ""))
    End Sub

    ''' <summary>
    ''' View > Trade Throttle lists the plan of 100 TTA with the template "Half" (its buy is half
    ''' the plan's quantity) with its paper position's quantity (Long, 50); Close Plan sells the
    ''' position and the plan leaves the list.
    ''' </summary>
    <Fact>
    Public Sub TradeThrottleListsThePositionsQuantityAndClosesAPlan()
        Dim oPlans As ITradePlanManager = PaperPlansOn("Throttle", "TTA", "Throttle")
        Dim oPaper As IBrokerClient = Broker("Paper")
        Dim oHalf As ITradePlanTemplate = P.UI(Function() TradePlanTemplates.StopTemplate(oPlans, "Half", IOrder.enuOrderType.enuMarket))
        oHalf.LongPlan.Steps(0).Conditions(0).Orders(0).QuantityPercent = 50
        Assert.True(P.UI(Function() oPlans.SaveTemplate(oHalf, "")))
        Assert.True(P.UI(Function() oPlans.CreateTradePlanAutoEx("", "Half", "TTA", "US", "Throttle", IOrder.enuOrderAction.enuBuy, 100, "")))
        WaitFor(Function() oPaper.OpenPositionCollection.SubPositionsByAccount("Throttle").FirstOrDefault())
        P.UI(Sub() P.Core.mnuViewTradeThrottleClick())
        Dim oThrottle As Form = OpenWindow("frmTradeThrottle")
        Dim fnRows As Func(Of List(Of String)) = Function() P.UI(Function() Member(Of ListView)(oThrottle, "lvwPlans").Items.Cast(Of ListViewItem).Select(Function(o) String.Join(" ", o.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).ToList())
        Assert.Contains("Throttle TTA Long 50 1", fnRows())
        P.UI(Sub()
                 Member(Of ListView)(oThrottle, "lvwPlans").Items.Cast(Of ListViewItem).Single(Function(o) o.SubItems(1).Text = "TTA").Selected = True
                 Member(Of Button)(oThrottle, "cmdClosePlan").PerformClick()
             End Sub)
        WaitFor(Function() Not oPaper.OpenPositionCollection.SubPositionsByAccount("Throttle").Any())
        Assert.DoesNotContain(fnRows(), Function(sRow) sRow.Contains("TTA"))
        P.UI(Sub() oThrottle.Close())
    End Sub

    ''' <summary>View > Fulcrum Manager lists the fulcrum manager's fulcrums (none: this version makes none).</summary>
    <Fact>
    Public Sub FulcrumManagerListsTheFulcrums()
        P.UI(Sub() P.Core.mnuViewFulcrumManagerClick())
        Dim oList As Form = OpenWindow("frmFulcrums")
        Assert.Equal(0, P.UI(Function() oList.Controls.OfType(Of ListView).Single().Items.Count))
        P.UI(Sub() oList.Close())
    End Sub

    ''' <summary>
    ''' View > List's menu hides Trade Basket and Close Basket, as the main window hides View >
    ''' Trade Throttle, while the trade throttle's licence is refused.
    ''' </summary>
    <Fact>
    Public Sub ListMenuHidesTheBasketWhileItsLicenceIsRefused()
        Dim oGrid As DataGridView = ShowFocusList("BasketLicence", 5)
        Try
            Assert.Equal({False, False, False}, P.UI(Function() {Member(Of ToolStripMenuItem)(oGrid.FindForm(), "mnuPopupTradeBasket").Available,
                                                                 Member(Of ToolStripMenuItem)(oGrid.FindForm(), "mnuPopupCloseBasket").Available,
                                                                 P.Field(Of ToolStripMenuItem)("mnuViewTradeThrottle").Available}))
        Finally
            P.UI(Sub() P.Core.mnuViewListClick())
        End Try
    End Sub

    ''' <summary>
    ''' The list's Trade Basket with BKA and BKB selected in View > List (of BKA, BKB and BKC; the
    ''' right click on BKB keeps both) buys 10 of each for a paper account at their last close,
    ''' 104: the account's cash is 100,000 less 2,080.
    ''' </summary>
    <Fact>
    Public Sub TradeBasketBuysTheSymbolsSelectedInTheList()
        Dim oGrid As DataGridView = ShowFocusList("Basket", 5, "BKA", "BKB", "BKC")
        Dim oPaper As IBrokerClient = Broker("Paper")
        P.UI(Function() oPaper.AddAccount("Basket", "Basket", 100000, Nothing, 1, False, ""))
        Try
            P.UI(Sub()
                     oGrid.ClearSelection()
                     oGrid.Rows(0).Selected = True
                     oGrid.Rows(1).Selected = True
                 End Sub)
            RightClickList(oGrid, 0, 1)
            P.UI(Sub() P.Core.mnuPopupTradeBasketClick())
            Dim oBasket As Form = OpenWindow("frmBasket")
            P.UI(Sub()
                     Member(Of ComboBox)(oBasket, "cboAccount").SelectedItem = "Basket"
                     Member(Of TextBox)(oBasket, "txtQuantity").Text = "10"
                     Member(Of Button)(oBasket, "cmdPlace").PerformClick()
                 End Sub)
            WaitFor(Function() oPaper.OpenPositionCollection.SubPositionsByAccount("Basket").Count = 2)
            Assert.Equal({"BKA 10", "BKB 10"}, P.UI(Function() oPaper.OpenPositionCollection.SubPositionsByAccount("Basket").Select(Function(o) o.Symbol & " " & o.CloseableQuantity).OrderBy(Function(s) s).ToArray()))
            Assert.Equal(97920.0, P.UI(Function() oPaper.AccountCollection.Account("Basket").CurrentCash))
            P.UI(Sub() oBasket.Close())
        Finally
            P.UI(Sub() P.Core.mnuViewListClick())
            P.UI(Function() oPaper.DeleteAccount("Basket", ""))
        End Try
    End Sub

End Class
