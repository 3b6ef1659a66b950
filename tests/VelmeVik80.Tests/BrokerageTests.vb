Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The brokerage engine (037) the program started, through the running program: paper orders from
''' the broker window, the broker settings, the licence that keeps the FIX and MB Trading clients
''' off, lab and game sessions, and the alerts of a chart with their context menu.
''' </summary>
Partial Public Class ProgramTests

    Private Function Broker(ByVal sName As String) As IBrokerClient
        Return VTUtility80.modUtilityMain.goBrokerManager.BrokerClients.Client(sName)
    End Function

    ''' <summary>
    ''' View > Brokerage of a paper account: a limit order placed, edited and cancelled in the
    ''' window; a market order filled at XYZ's last close (the program's data store), and the
    ''' chart's positions menu and the list's Close Basket (XYZ selected) closing the position.
    ''' </summary>
    <Fact>
    Public Sub BrokerageWindowTradesAPaperAccountAndTheChartsMenuClosesItsPosition()
        Dim oPaper As IBrokerClient = Broker("Paper")
        NewProfileTrading("Orders", "XYZ")
        P.UI(Function() oPaper.AddAccount("Orders", "Orders", 10000, Nothing, 1, True, ""))
        Dim oWindow As Form = BrokerageWindow("tabOrders", "Orders")

        ' Place...: a limit buy of 100 XYZ at 20 waits, acknowledged, in the account.
        WithDialog(Sub() Member(Of Button)(oWindow, "cmdPlaceOrder").PerformClick(), "frmOrderSetup",
                   Function(oDialog)
                       Member(Of TextBox)(oDialog, "txtSymbol").Text = "xyz"
                       Member(Of ComboBox)(oDialog, "cboOrderType").SelectedItem = IOrder.enuOrderType.enuLimit
                       Member(Of ComboBox)(oDialog, "cboAction").SelectedItem = IOrder.enuOrderAction.enuBuy
                       Member(Of TextBox)(oDialog, "txtQuantity").Text = "100"
                       Member(Of TextBox)(oDialog, "txtLimitPrice").Text = "20"
                       oDialog.DialogResult = DialogResult.OK
                       Return True
                   End Function)
        Dim oOrder As IOrder = WaitFor(Function() oPaper.OpenOrderCollection.OrdersByAccount("Orders").FirstOrDefault())
        Assert.Equal({"XYZ", "100", "20"}, {oOrder.Symbol, CStr(oOrder.Quantity), CStr(oOrder.LimitPrice)})
        Assert.Equal(IOrder.enuOrderEvent.enuOrderAcknowleged, oOrder.OrderEvent)

        ' Edit...: the limit goes to 21; Cancel: the order leaves the open orders, cancelled.
        P.UI(Sub() Member(Of ListView)(oWindow, "lvwOpenOrders").Items(0).Selected = True)
        WithDialog(Sub() Member(Of Button)(oWindow, "cmdEditOrder").PerformClick(), "frmOrderSetup",
                   Function(oDialog)
                       Member(Of TextBox)(oDialog, "txtLimitPrice").Text = "21"
                       oDialog.DialogResult = DialogResult.OK
                       Return True
                   End Function)
        WaitFor(Function() oPaper.OpenOrderCollection.OrdersByAccount("Orders").Any(Function(o) o.LimitPrice = 21))
        P.UI(Sub() Member(Of ListView)(oWindow, "lvwOpenOrders").Items(0).Selected = True)
        P.UI(Sub() Member(Of Button)(oWindow, "cmdCancelOrder").PerformClick())
        Assert.Empty(oPaper.OpenOrderCollection.OrdersByAccount("Orders"))
        Assert.Equal(IOrder.enuOrderEvent.enuOrderCanceled, oPaper.HistOrderCollection.Orders.Last(Function(o) o.AccountName = "Orders").OrderEvent)

        ' A market buy of 100 fills at 25; the chart's positions menu, then the list's Close
        ' Basket (XYZ selected in View > List), sell it at 25 again.
        P.UI(Sub() P.Core.ReplaceChart("XYZ", True, False))
        P.UI(Sub() P.Core.mnuViewListClick())
        Dim oGrid As DataGridView = ListGrid()
        P.UI(Sub() oGrid.Rows(0).Selected = True)
        For Each oClose As Action In {Sub() P.Core.mnuPopupPositionsClosePositionClick(), Sub() P.Core.mnuPopupCloseBasketPositionsClick()}
            PlaceMarketOrder(oWindow, "XYZ", IOrder.enuOrderAction.enuBuy, "100")
            WaitFor(Function() oPaper.OpenPositionCollection.SubPositionsByAccount("Orders").Any())
            Assert.Equal(7500.0, oPaper.AccountCollection.Account("Orders").CurrentCash)
            P.UI(oClose)
            Assert.Empty(oPaper.OpenPositionCollection.SubPositionsByAccount("Orders"))
            Assert.Equal(10000.0, oPaper.AccountCollection.Account("Orders").CurrentCash)
        Next
        P.UI(Sub() P.Core.mnuViewListClick())
    End Sub

    ''' <summary>View > Brokerage, on its tab sTab for the account sAccount.</summary>
    Private Function BrokerageWindow(ByVal sTab As String, ByVal sAccount As String) As Form
        P.UI(Sub() P.Core.mnuViewBrokerageClick())
        Dim oWindow As Form = P.UI(Function() Application.OpenForms.Cast(Of Form).Single(Function(f) f.GetType().Name = "frmBrokerManager" AndAlso f.Visible))
        P.UI(Sub()
                 Dim oTab As TabPage = Member(Of TabPage)(oWindow, sTab)
                 CType(oTab.Parent, TabControl).SelectedTab = oTab
                 Member(Of ComboBox)(oWindow, "cboAccount").SelectedItem = sAccount
             End Sub)
        Return oWindow
    End Function

    ''' <summary>
    ''' View > Brokerage > New... makes two paper accounts; Open... on the Positions tab, given no
    ''' symbol type, opens a stock on the entry day chosen, valued at once at PPR's last close (25),
    ''' which a market order sells with its profit realized.
    ''' </summary>
    <Fact>
    Public Sub BrokerageWindowMakesAccountsAndAHandOpenedPositionIsValuedAndSold()
        Dim oPaper As IBrokerClient = Broker("Paper")
        NewProfileTrading("Paper", "PPR")
        P.UI(Sub() P.Core.mnuViewBrokerageClick())
        Dim oWindow As Form = P.UI(Function() Application.OpenForms.Cast(Of Form).Single(Function(f) f.GetType().Name = "frmBrokerManager" AndAlso f.Visible))
        For Each oNew In {New With {.Name = "PaperA", .Cash = 100000.0}, New With {.Name = "PaperB", .Cash = 50000.0}}
            WithDialog(Sub() Member(Of Button)(oWindow, "cmdNewAccount").PerformClick(), "Form",
                       Function(oDialog)
                           oDialog.Controls("txtName").Text = oNew.Name
                           oDialog.Controls("txtCash").Text = oNew.Cash.ToString()
                           oDialog.DialogResult = DialogResult.OK
                           Return True
                       End Function)
            Assert.Equal(oNew.Cash, oPaper.AccountCollection.Account(oNew.Name).CurrentCash)
        Next
        Assert.Contains("PaperB", P.UI(Function() Member(Of ComboBox)(oWindow, "cboAccount").Items.Cast(Of String).ToList()))

        P.UI(Sub() P.Core.mnuViewPositionsClick())
        P.UI(Sub() Member(Of ComboBox)(oWindow, "cboAccount").SelectedItem = "PaperA")
        Dim dShown As Date = WithDialog(Sub() Member(Of Button)(oWindow, "cmdOpenPosition").PerformClick(), "frmNewPosition",
                   Function(oDialog)
                       Member(Of TextBox)(oDialog, "txtSymbol").Text = "PPR"
                       Member(Of TextBox)(oDialog, "txtCountry").Text = "US"
                       Member(Of TextBox)(oDialog, "txtExchange").Text = "NYSE"
                       Member(Of TextBox)(oDialog, "txtQuantity").Text = "100"
                       Member(Of TextBox)(oDialog, "txtEntryPrice").Text = "20"
                       Dim dDefault As Date = Member(Of DateTimePicker)(oDialog, "dtpEntryDate").Value
                       Member(Of DateTimePicker)(oDialog, "dtpEntryDate").Value = Today.AddDays(-2)
                       oDialog.DialogResult = DialogResult.OK
                       Return dDefault
                   End Function)
        Assert.Equal(Today, dShown)
        Dim oPosition As IPosition = WaitFor(Function() oPaper.OpenPositionCollection.SubPositionsByAccount("PaperA").SingleOrDefault())
        Assert.Equal(enuSymbolType.enuSymbolTypeStock, oPosition.SymbolType)
        Assert.Equal(Today.AddDays(-2), oPosition.EntryDate)
        Assert.Equal({25.0, 500.0, 500.0}, {oPosition.LastPrice, oPosition.CurrentPL, oPaper.AccountCollection.Account("PaperA").UnrealizedPL})

        Dim tSell As New IBrokerClient.TypePlaceOrderDetails With {.sAccountName = "PaperA", .sSymbol = "PPR", .nSymbolType = enuSymbolType.enuSymbolTypeStock, .nPeriodicity = enuPeriodicity.enuPeriodDaily, .nCompression = 1, .nOrderAction = IOrder.enuOrderAction.enuSell, .nOrderType = IOrder.enuOrderType.enuMarket, .nOrderTIF = IOrder.enuTimeInForce.enuGTC, .fQuantity = 100}
        Dim sError As String = ""
        Assert.True(P.UI(Function() oPaper.PlaceOrder(tSell, sError)), sError)
        Assert.Equal(500.0, WaitFor(Function() oPaper.HistPositionCollection.SubPositionsByAccount("PaperA").SingleOrDefault()).RealizedPL)
        Assert.Equal(100500.0, oPaper.AccountCollection.Account("PaperA").CurrentCash)
    End Sub

    ''' <summary>
    ''' The Positions tab's closed list shows what each closed position held (100, 200), also once
    ''' the paper client has read its portfolio again, as at the program's start.
    ''' </summary>
    <Fact>
    Public Sub BrokerageWindowsClosedListShowsWhatThePositionsHeld()
        Dim oPaper As IBrokerClient = Broker("Paper")
        NewProfileTrading("ClosedQuantity", "CLQ")
        P.UI(Function() oPaper.AddAccount("Closed", "Closed", 100000, Nothing, 1, True, ""))
        Dim sError As String = ""
        For Each fQuantity As Single In {100, 200}
            For Each nAction As IOrder.enuOrderAction In {IOrder.enuOrderAction.enuBuy, IOrder.enuOrderAction.enuSell}
                Dim tOrder As New IBrokerClient.TypePlaceOrderDetails With {.sAccountName = "Closed", .sSymbol = "CLQ", .nSymbolType = enuSymbolType.enuSymbolTypeStock, .nPeriodicity = enuPeriodicity.enuPeriodDaily, .nCompression = 1, .nOrderAction = nAction, .nOrderType = IOrder.enuOrderType.enuMarket, .nOrderTIF = IOrder.enuTimeInForce.enuGTC, .fQuantity = fQuantity}
                Assert.True(P.UI(Function() oPaper.PlaceOrder(tOrder, sError)), sError)
            Next
        Next
        For Each bStart As Boolean In {False, True}
            If bStart Then P.UI(Sub()
                                    oPaper.Disconnect()
                                    oPaper.Connect("", "", "", "", 0, 0, 0, 0.0!, "", "", sError)
                                End Sub)
            Dim oWindow As Form = BrokerageWindow("tabPositions", "Closed")
            Assert.Equal({"100", "200"}, P.UI(Function() Member(Of ListView)(oWindow, "lvwHistPositions").Items.Cast(Of ListViewItem).Where(Function(o) o.SubItems(1).Text = "CLQ").Select(Function(o) o.SubItems(2).Text).ToArray()))
        Next
    End Sub

    ''' <summary>
    ''' A symbol typed into the symbol box joins the profile with no exchange: Open... proposes the
    ''' country and exchange the profile holds for it; the position opened with them (100 at 20)
    ''' is sold in part by a market order (10 at 25: 50 realized) and closed by Close... (at 25:
    ''' 500 realized in all).
    ''' </summary>
    <Fact>
    Public Sub AHandOpenedPositionOfATypedSymbolIsSoldAndClosed()
        Dim oPaper As IBrokerClient = Broker("Paper")
        NewProfileTrading("Typed", "DDD", True)
        P.UI(Function() oPaper.AddAccount("Typed", "Typed", 10000, Nothing, 1, True, ""))
        Dim oWindow As Form = BrokerageWindow("tabPositions", "Typed")
        Dim asProposed() As String = OpenByHand(oWindow, "ddd", "20")
        Assert.Equal({"US", ""}, asProposed)
        Dim oPosition As IPosition = WaitFor(Function() oPaper.OpenPositionCollection.SubPositionsByAccount("Typed").SingleOrDefault())

        Dim tSell As New IBrokerClient.TypePlaceOrderDetails With {.sAccountName = "Typed", .sSymbol = "DDD", .nSymbolType = enuSymbolType.enuSymbolTypeStock, .nPeriodicity = enuPeriodicity.enuPeriodDaily, .nCompression = 1, .nOrderAction = IOrder.enuOrderAction.enuSell, .nOrderType = IOrder.enuOrderType.enuMarket, .nOrderTIF = IOrder.enuTimeInForce.enuGTC, .fQuantity = 10}
        Dim sError As String = ""
        Assert.True(P.UI(Function() oPaper.PlaceOrder(tSell, sError)), sError)
        Assert.Equal({90.0, 50.0}, P.UI(Function() {CDbl(oPosition.AggregateQuantity), oPosition.RealizedPL}))

        P.UI(Sub() Member(Of ListView)(oWindow, "lvwOpenPositions").Items(0).Selected = True)
        ClosePosition(oWindow)
        Assert.Equal(500.0, WaitFor(Function() oPaper.HistPositionCollection.SubPositionsByAccount("Typed").SingleOrDefault()).RealizedPL)
        Assert.Empty(oPaper.OpenPositionCollection.SubPositionsByAccount("Typed"))
        Assert.Equal(10500.0, oPaper.AccountCollection.Account("Typed").CurrentCash)
    End Sub

    ''' <summary>Place... of the orders window: a market order of the typed symbol.</summary>
    Private Sub PlaceMarketOrder(ByVal oWindow As Form, ByVal sTyped As String, ByVal nAction As IOrder.enuOrderAction, ByVal sQuantity As String)
        WithDialog(Sub() Member(Of Button)(oWindow, "cmdPlaceOrder").PerformClick(), "frmOrderSetup",
                   Function(oDialog)
                       Member(Of TextBox)(oDialog, "txtSymbol").Text = sTyped
                       Member(Of ComboBox)(oDialog, "cboOrderType").SelectedItem = IOrder.enuOrderType.enuMarket
                       Member(Of ComboBox)(oDialog, "cboAction").SelectedItem = nAction
                       Member(Of TextBox)(oDialog, "txtQuantity").Text = sQuantity
                       oDialog.DialogResult = DialogResult.OK
                       Return True
                   End Function)
    End Sub

    ''' <summary>Close... of the positions window on the selected position, answered OK.</summary>
    Private Sub ClosePosition(ByVal oWindow As Form)
        WithDialog(Sub() Member(Of Button)(oWindow, "cmdClosePosition").PerformClick(), "frmClosePosition",
                   Function(oDialog)
                       oDialog.DialogResult = DialogResult.OK
                       Return True
                   End Function)
    End Sub

    ''' <summary>Open... of the positions window: 100 of the typed symbol at the price, two days ago; the country and exchange it proposed.</summary>
    Private Function OpenByHand(ByVal oWindow As Form, ByVal sTyped As String, ByVal sPrice As String) As String()
        Return WithDialog(Sub() Member(Of Button)(oWindow, "cmdOpenPosition").PerformClick(), "frmNewPosition",
                   Function(oDialog)
                       Member(Of TextBox)(oDialog, "txtSymbol").Text = sTyped
                       Member(Of TextBox)(oDialog, "txtQuantity").Text = "100"
                       Member(Of TextBox)(oDialog, "txtEntryPrice").Text = sPrice
                       Member(Of DateTimePicker)(oDialog, "dtpEntryDate").Value = Today.AddDays(-2)
                       oDialog.DialogResult = DialogResult.OK
                       Return {Member(Of TextBox)(oDialog, "txtCountry").Text, Member(Of TextBox)(oDialog, "txtExchange").Text}
                   End Function)
    End Function

    ''' <summary>
    ''' A position of a CA/TSX symbol, opened with what Open... proposes (100 at 22), is sold in
    ''' part by Place... (a market sell of 40 at 25: 3 x 40 = 120 realized) and closed by Close...
    ''' (60 at 25: 180 more, 300 in all; cash 10000 - 2200 + 1000 + 1500 = 10300).
    ''' </summary>
    <Fact>
    Public Sub AHandOpenedPositionOfACanadianSymbolIsSoldAndClosed()
        Dim oPaper As IBrokerClient = Broker("Paper")
        NewProfileTrading("Canadian", "FFF", False, "CA", "TSX")
        P.UI(Function() oPaper.AddAccount("Canadian", "Canadian", 10000, Nothing, 1, True, ""))
        Dim oWindow As Form = BrokerageWindow("tabPositions", "Canadian")
        Dim asProposed() As String = OpenByHand(oWindow, "fff", "22")
        Assert.Equal({"CA", "TSX"}, asProposed)
        Dim oPosition As IPosition = WaitFor(Function() oPaper.OpenPositionCollection.SubPositionsByAccount("Canadian").SingleOrDefault())

        BrokerageWindow("tabOrders", "Canadian")
        PlaceMarketOrder(oWindow, "fff", IOrder.enuOrderAction.enuSell, "40")
        Assert.Equal({60.0, 120.0}, P.UI(Function() {CDbl(oPosition.AggregateQuantity), oPosition.RealizedPL}))

        BrokerageWindow("tabPositions", "Canadian")
        P.UI(Sub() Member(Of ListView)(oWindow, "lvwOpenPositions").Items(0).Selected = True)
        ClosePosition(oWindow)
        Dim oClosed As IPosition = WaitFor(Function() oPaper.HistPositionCollection.SubPositionsByAccount("Canadian").SingleOrDefault())
        Assert.Equal({"CA", "TSX", "300"}, {oClosed.Country, oClosed.Exchange, CStr(oClosed.RealizedPL)})
        Assert.Empty(oPaper.OpenPositionCollection.SubPositionsByAccount("Canadian"))
        Assert.Equal(10300.0, oPaper.AccountCollection.Account("Canadian").CurrentCash)
    End Sub

    ''' <summary>
    ''' A new profile of sSymbol (NYSE, or sCountry/sExchange), which the program's data store holds as daily bars of the
    ''' last two days closing at 25; the main time frame, which orders take, is daily (the profile analyses none).
    ''' With bTyped the symbol is typed into the symbol box, which adds it with no exchange.
    ''' </summary>
    Private Sub NewProfileTrading(ByVal sProfile As String, ByVal sSymbol As String, Optional ByVal bTyped As Boolean = False, Optional ByVal sCountry As String = "US", Optional ByVal sExchange As String = "NYSE")
        Dim sBars As String = IO.Path.Combine(P.AppDir, "Data", sCountry, sExchange, sSymbol & "_1_2_1.csv")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sBars))
        IO.File.WriteAllLines(sBars, {-2, -1}.Select(Function(n) Today.AddDays(n).ToString("yyyy-MM-dd HH:mm:ss") & ",24,26,23,25,1000,0").ToArray())
        P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath(sProfile)))
        If bTyped Then
            P.UI(Sub() P.Core.txtSymbolKeyPress(sSymbol.ToLower()))
        Else
            Assert.True(P.UI(Function() CType(P.Core, IOTSignalWatch).AddSymbol(sSymbol, sCountry, sExchange, enuSymbolType.enuSymbolTypeStock)))
        End If
    End Sub

    ''' <summary>
    ''' Polls the program's objects (on its window thread) until fnValue gives something.
    ''' </summary>
    Private Function WaitFor(Of T)(ByVal fnValue As Func(Of T)) As T
        Dim dEnd As Date = Now.AddSeconds(10)
        Do
            Dim oValue As T = P.UI(fnValue)
            If oValue IsNot Nothing AndAlso Not oValue.Equals(False) Then Return oValue
            If Now > dEnd Then Throw New TimeoutException(LogText())
            Threading.Thread.Sleep(100)
        Loop
    End Function

    <Fact>
    Public Sub EditBrokerSettingsSavesItsOptionsAndReadsThemBack()
        For Each bChecked As Boolean In {True, False}
            WithDialog(Sub() P.Core.mnuEditBrokerSettingsClick(), "frmBrokerageSettings",
                       Function(oDialog)
                           Member(Of CheckBox)(oDialog, "chkNoBrokerWarnings").Checked = bChecked
                           oDialog.DialogResult = DialogResult.OK
                           Return True
                       End Function)
            Assert.Equal(bChecked, WithDialog(Sub() P.Core.mnuEditBrokerSettingsClick(), "frmBrokerageSettings",
                                              Function(oDialog)
                                                  oDialog.DialogResult = DialogResult.Cancel
                                                  Return Member(Of CheckBox)(oDialog, "chkNoBrokerWarnings").Checked
                                              End Function))
        Next
    End Sub

    ''' <summary>
    ''' The licence server's stand-in refuses: the FIX (GXTrader) and MB Trading clients are not
    ''' made, so neither can be chosen as broker; the paper clients are there.
    ''' </summary>
    <Fact>
    Public Sub TheRefusedLicenceKeepsTheFIXAndMBTradingBrokersOff()
        Dim oBrokers As IBrokerClientCollection = VTUtility80.modUtilityMain.goBrokerManager.BrokerClients
        Assert.False(VTBrokerageEngine80.modBrokerageEngine.goSecurity.AuthorizedBrokerage)
        Assert.False(oBrokers.ContainsClient("GXTrader"))
        Assert.False(oBrokers.ContainsClient("MB Trading"))
        Assert.Equal({"Paper", "Paper-GameMode", "Simulation", "SimulationMode"}, oBrokers.Clients.Select(Function(o) o.Name).OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub LabAndGameSessionsStartAdvanceAndEndOnThePaperClients()
        Dim oLab As ILabControl = VTUtility80.modUtilityMain.goBrokerManager.LabControl
        P.UI(Sub() oLab.StartLabSession(#1/2/2020#, 25000))
        Assert.True(oLab.Client.Connected)
        Assert.Equal(25000.0, oLab.Client.AccountCollection.Account("Lab Mode").CurrentCash)
        P.UI(Sub() oLab.AdvanceBar(enuPeriodicity.enuPeriodDaily, 1))
        P.UI(Sub() oLab.EndLabSession())
        Assert.False(oLab.Client.Connected)

        Dim oGame As IGameControl = VTUtility80.modUtilityMain.goBrokerManager.GameControl
        Dim dCash, dLongs, dShorts, dMargin, dEquity As Double
        P.UI(Sub() oGame.StartGameSession(#1/2/2020#, 10000, 100, False))
        P.UI(Sub() oGame.GetAccountValues(dCash, dLongs, dShorts, dMargin, dEquity))
        Assert.Equal({10000.0, 10000.0}, {dCash, dEquity})
        P.UI(Sub() oGame.EndGameSession())
        Assert.Empty(oGame.Client.OpenOrderCollection.OrdersByAccount(oGame.GameModeAccountName))
    End Sub

    ''' <summary>
    ''' A chart's trendline alert is made by the program's alert manager in the profile; a price
    ''' that reaches the line fires it; the chart's alerts menu deletes the acknowledged, then all.
    ''' </summary>
    <Fact>
    Public Sub AChartsTrendlineAlertFiresAtItsPriceAndTheAlertsMenuDeletesIt()
        Dim oAlerts As VTBrokerageEngine80.CVTAlertManager = CType(VTUtility80.modUtilityMain.goBrokerManager.AlertManager, VTBrokerageEngine80.CVTAlertManager)
        Dim nBand As Short, bAbove As Boolean
        P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath("Alerts")))
        P.UI(Function() CType(P.Core, IOTSignalWatch).AddSymbol("ABC", "US", "NYSE", enuSymbolType.enuSymbolTypeStock))
        ' A flat line at 20, under the last price known (none here: the line's own price).
        Dim anIDs() As Integer = P.UI(Function() {1, 2}.Select(Function(n) CType(oAlerts, IAlertManager).AddTrendlineAlertEx("ABC", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodDaily, 1, Today, Today.AddDays(-10), 20, Today, 20, 0, nBand, bAbove)).ToArray())
        Dim oAlert As VTBrokerageEngine80.CVTAlert = oAlerts.GetAlert(anIDs(0))
        P.UI(Sub() oAlert.CheckAlert(20.5F, Today, oAlert.Mode))
        Assert.False(oAlert.Fired)
        P.UI(Sub() oAlert.CheckAlert(19.5F, Today, oAlert.Mode))
        Assert.True(oAlert.Fired)
        ' The chart is told that its alert line fired (it is switched off).
        Assert.Contains("Alert " & anIDs(0) & " of ABC disabled", LogText())
        Assert.Equal({"True", "19.5"}, P.UI(Function() ProfileRow("SELECT [Fired], [FiredAt] FROM [Alerts] WHERE [AlertID] = " & anIDs(0))))
        ' Opened again, the profile's alerts come back from it.
        P.UI(Sub() P.Core.mnuFileOpenClick(P.ProfilePath("Alerts")))
        Assert.Equal(anIDs, oAlerts.Alerts.Keys.Cast(Of Integer).ToArray())
        Assert.True(oAlerts.GetAlert(anIDs(0)).Fired)

        P.UI(Sub() oAlerts.Acknowledge(anIDs(0)))
        P.UI(Sub() P.Core.mnuPopupAlertsDeleteAllAcknowledgedClick())
        Assert.Equal({anIDs(1)}, oAlerts.Alerts.Values.Cast(Of VTBrokerageEngine80.CVTAlert).Select(Function(o) o.AlertID).ToArray())
        P.UI(Sub() P.Core.mnuPopupAlertsDeleteAllClick())
        Assert.Equal(0, oAlerts.Alerts.Count)
        Assert.Equal({"0"}, P.UI(Function() ProfileRow("SELECT COUNT(*) FROM [Alerts]")))
    End Sub

    Private Function ProfileRow(ByVal sSQL As String) As String()
        Dim rs As DAO.Recordset = CType(CType(P.Core.GetgoGlobals, Object).gdbProfile, DAO.Database).OpenRecordset(sSQL)
        Dim asRow() As String = rs.Fields.Cast(Of DAO.Field).Select(Function(o) CStr(o.Value)).ToArray()
        rs.Close()
        Return asRow
    End Function

End Class
