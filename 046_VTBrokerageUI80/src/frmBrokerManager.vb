''' <summary>
''' A broker's window: its accounts (balances and cash transactions), open and filled orders and
''' open and closed positions. It shows the client's own collections and refreshes them when the
''' client's account, order and position events reach it; what the user asks for (place, edit,
''' cancel orders, open, edit, close positions, edit cash) goes back to the client as events.
''' Closing the window only hides it until the client shuts it down.
''' </summary>
Public Class frmBrokerManager
    Inherits Form
    Implements IAccountEventsNotify, IOrderEventsNotify, IPositionEventsNotify

    ''' <summary>
    ''' The window changes no broker data itself. Each user action leaves as one of these events,
    ''' carrying names, numbers or the listed object. The lists change only through the client's
    ''' notifications or its *Added calls.
    ''' </summary>
    Public Event OnAccountChanged(ByVal sAccountName As String)
    Public Event OnNewAccount(ByVal sAccountName As String, ByVal dCash As Double)
    Public Event OnPlaceOrder(ByVal sAccountName As String)
    Public Event OnEditOrder(ByVal sOrderNumber As String)
    Public Event OnCancelOrder(ByVal sOrderNumber As String)
    Public Event OnDeleteOrder(ByVal sOrderNumber As String)
    Public Event OnCancelAllOrdersByAcct(ByVal sAccountName As String)
    ''' <summary>
    ''' bHistorical is False from Open... and True from Add Closed..., telling the client which
    ''' collection the new position belongs to.
    ''' </summary>
    Public Event OnOpenPosition(ByVal sAccountName As String, ByVal bHistorical As Boolean)
    Public Event OnEditPosition(ByVal oPosition As IPosition, ByVal bHistorical As Boolean)
    Public Event OnClosePosition(ByVal sAccountName As String, ByVal sManagerID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Public Event OnCloseAllPositions()
    Public Event OnCloseAllPositionsByAcct(ByVal sAccountName As String)
    Public Event OnHistoricalPositionAdded(ByVal oPosition As IPosition)
    ''' <summary>
    ''' Raised only by the Remove button, which always passes bConfirm True. bHistorical says
    ''' whether the selected row came from the closed list.
    ''' </summary>
    Public Event OnPositionRemoved(ByVal oPosition As IPosition, ByVal bHistorical As Boolean, ByVal bConfirm As Boolean)
    Public Event OnPositionUpdated(ByVal oPosition As IPosition, ByVal bHistorical As Boolean)
    ''' <summary>
    ''' The number is the row's index in lvwTransactions. ShowAccount fills that list in the order
    ''' of Transaction(0) to Transaction(NumTransactions - 1), so row and transaction index match.
    ''' </summary>
    Public Event OnTransactionEdit(ByVal sAccountName As String, ByVal nTransactionNumber As Integer)
    Public Event OnChartSymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    Private WithEvents tabMain As New TabControl
    Private tabAccounts As New TabPage(TL("Accounts"))
    Private tabOrders As New TabPage(TL("Orders"))
    Private tabPositions As New TabPage(TL("Positions"))
    Private WithEvents cboAccount As New ComboBox
    Private WithEvents cmdNewAccount As New Button
    Private lvwAccount As New ListView
    Private WithEvents lvwTransactions As New ListView
    Private WithEvents lvwOpenOrders As New ListView
    Private lvwHistOrders As New ListView
    Private WithEvents lvwOpenPositions As New ListView
    Private WithEvents lvwHistPositions As New ListView
    Private WithEvents cmdPlaceOrder As New Button
    Private WithEvents cmdEditOrder As New Button
    Private WithEvents cmdCancelOrder As New Button
    Private WithEvents cmdDeleteOrder As New Button
    Private WithEvents cmdCancelAllOrders As New Button
    Private WithEvents cmdOpenPosition As New Button
    Private WithEvents cmdAddHistPosition As New Button
    Private WithEvents cmdClosePosition As New Button
    Private WithEvents cmdRemovePosition As New Button
    Private WithEvents cmdCloseAllPositions As New Button
    Private WithEvents cmdCloseAccountPositions As New Button
    Private WithEvents cmdChart As New Button

    ''' <summary>
    ''' These collections belong to the client and are held by reference. Every refresh reads them
    ''' anew, so a list shows whatever they hold at that moment.
    ''' </summary>
    Private mcolAccounts As IAccountCollection
    Private mcolOpenOrders As IOrderCollection
    Private mcolHistOrders As IOrderCollection
    Private mcolOpenPositions As IPositionCollection
    Private mcolHistPositions As IPositionHistCollection
    ''' <summary>
    ''' Initialize mirrors this into the buttons' Enabled state. Double clicks are not buttons, so
    ''' their handlers check this flag themselves.
    ''' </summary>
    Private mbAllowTrading As Boolean = True
    Private mbShutdown As Boolean
    ' Set while the account list is filled again, so the selection it restores is not reported as
    ' the user's choice (a client that answers the choice with an account event would refill it).
    Private mbRefreshingAccounts As Boolean

    Public Sub New()
        Text = TL("Broker Manager")
        ClientSize = New Size(760, 460)
        tabMain.Dock = DockStyle.Fill
        tabMain.TabPages.AddRange(New TabPage() {tabAccounts, tabOrders, tabPositions})
        Controls.Add(tabMain)

        cboAccount.DropDownStyle = ComboBoxStyle.DropDownList
        cboAccount.SetBounds(10, 10, 200, 22)
        ' MakeList divides the given width among the named columns. The transactions list is a
        ' WithEvents field so that its double click can ask for a transaction edit.
        MakeList(lvwAccount, 10, 40, 730, 120, TL("Item"), TL("Value"))
        MakeList(lvwTransactions, 10, 170, 730, 240, TL("Date"), TL("Type"), TL("Amount"), TL("Memo"))
        ' MakeButton adds the button to the tab itself, which is why the AddRange that follows
        ' lists only the combo and the two lists.
        MakeButton(tabAccounts, cmdNewAccount, TL("New..."), 220, 8)
        tabAccounts.Controls.AddRange(New Control() {cboAccount, lvwAccount, lvwTransactions})

        MakeList(lvwOpenOrders, 10, 10, 730, 180, TL("Order"), TL("Account"), TL("Symbol"), TL("Action"), TL("Type"), TL("Quantity"), TL("Limit"), TL("Stop"), TL("Status"))
        MakeList(lvwHistOrders, 10, 230, 730, 180, TL("Order"), TL("Account"), TL("Symbol"), TL("Action"), TL("Type"), TL("Filled"), TL("Price"), TL("Date"), TL("Status"))
        MakeButton(tabOrders, cmdPlaceOrder, TL("Place..."), 10, 196)
        MakeButton(tabOrders, cmdEditOrder, TL("Edit..."), 100, 196)
        MakeButton(tabOrders, cmdCancelOrder, TL("Cancel"), 190, 196)
        MakeButton(tabOrders, cmdDeleteOrder, TL("Delete"), 280, 196)
        MakeButton(tabOrders, cmdCancelAllOrders, TL("Cancel All"), 370, 196)
        tabOrders.Controls.AddRange(New Control() {lvwOpenOrders, lvwHistOrders})

        MakeList(lvwOpenPositions, 10, 10, 730, 180, TL("Account"), TL("Symbol"), TL("Quantity"), TL("Entry"), TL("Last"), TL("Profit"))
        MakeList(lvwHistPositions, 10, 230, 730, 180, TL("Account"), TL("Symbol"), TL("Quantity"), TL("Entry"), TL("Exit"), TL("Profit"))
        MakeButton(tabPositions, cmdOpenPosition, TL("Open..."), 10, 196)
        MakeButton(tabPositions, cmdAddHistPosition, TL("Add Closed..."), 100, 196)
        MakeButton(tabPositions, cmdClosePosition, TL("Close..."), 190, 196)
        MakeButton(tabPositions, cmdRemovePosition, TL("Remove"), 280, 196)
        MakeButton(tabPositions, cmdCloseAccountPositions, TL("Close Account"), 370, 196)
        MakeButton(tabPositions, cmdCloseAllPositions, TL("Close All"), 460, 196)
        MakeButton(tabPositions, cmdChart, TL("Chart"), 550, 196)
        tabPositions.Controls.AddRange(New Control() {lvwOpenPositions, lvwHistPositions})
    End Sub

#Region " Called by the client "

    ''' <summary>
    ''' bAllowTrading False leaves only viewing (the buttons are off); bShowHistory False hides the
    ''' filled orders and closed positions. The window is shown centred on nParentHandle's window
    ''' when it is one of the program's.
    ''' </summary>
    Public Sub Initialize(ByVal bAllowTrading As Boolean, ByVal bShowHistory As Boolean, ByVal nParentHandle As Integer)
        ' Control.FromHandle gives Nothing for a handle that is not one of this program's
        ' controls. The TypeOf test then fails and the window keeps its default start position.
        Dim oParent As Control = Control.FromHandle(New IntPtr(nParentHandle))

        mbAllowTrading = bAllowTrading
        ' These twelve buttons are the ones that change something. cmdChart is left out, so
        ' charting still works when only viewing is allowed.
        For Each oButton As Button In New Button() {cmdNewAccount, cmdPlaceOrder, cmdEditOrder, cmdCancelOrder, cmdDeleteOrder, cmdCancelAllOrders, cmdOpenPosition, cmdAddHistPosition, cmdClosePosition, cmdRemovePosition, cmdCloseAllPositions, cmdCloseAccountPositions}
            oButton.Enabled = bAllowTrading
        Next
        ' Hiding the history lists does not stop RefreshOrders and RefreshPositions from filling
        ' them. They are only not seen.
        lvwHistOrders.Visible = bShowHistory
        lvwHistPositions.Visible = bShowHistory
        cmdAddHistPosition.Visible = bShowHistory
        If TypeOf oParent Is Form Then
            ' Setting Owner keeps this window above the parent window and lets CenterParent place
            ' it over that window when it is shown.
            Owner = CType(oParent, Form)
            StartPosition = FormStartPosition.CenterParent
        End If
    End Sub

    ''' <summary>
    ''' Each *Added call replaces the held collection and refills only its own tab's lists. An
    ''' account refresh also restores or picks the selected account.
    ''' </summary>
    Public Sub AccountsAdded(ByVal colAccounts As IAccountCollection)
        mcolAccounts = colAccounts
        RefreshAccounts()
    End Sub

    Public Sub OpenOrdersAdded(ByVal colOrders As IOrderCollection)
        mcolOpenOrders = colOrders
        RefreshOrders()
    End Sub

    Public Sub HistOrdersAdded(ByVal colOrders As IOrderCollection)
        ' RefreshOrders clears and fills both order lists, so adding either collection redraws the
        ' open and the filled orders together.
        mcolHistOrders = colOrders
        RefreshOrders()
    End Sub

    Public Sub OpenPositionsAdded(ByVal colPositions As IPositionCollection)
        mcolOpenPositions = colPositions
        RefreshPositions()
    End Sub

    Public Sub HistPositionsAdded(ByVal colPositions As IPositionHistCollection)
        mcolHistPositions = colPositions
        RefreshPositions()
    End Sub

    Public Sub ShowAccountInfo()
        ' ShowTab also shows a hidden window. These three calls are how the client brings the
        ' window back after the user has closed it.
        ShowTab(tabAccounts)
    End Sub

    Public Sub ShowOrderInfo()
        ShowTab(tabOrders)
    End Sub

    Public Sub ShowPositionInfo()
        ShowTab(tabPositions)
    End Sub

    Public Sub ShowError(ByVal sMessage As String)
        ' The box is owned by this window and is modal, so it blocks input to the window until it
        ' is dismissed.
        MessageBox.Show(Me, sMessage, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ''' <summary>
    ''' Closes the window for good.
    ''' </summary>
    Public Sub Shutdown()
        ' The flag must be set before Close, or OnFormClosing would cancel the close and only hide
        ' the window.
        mbShutdown = True
        Close()
    End Sub

#End Region

#Region " Client events "

    ''' <summary>
    ''' One name serves all three notification interfaces, so the client sees the window under the
    ''' same name for accounts, orders and positions.
    ''' </summary>
    Private ReadOnly Property NotifyName() As String Implements IAccountEventsNotify.Name, IOrderEventsNotify.Name, IPositionEventsNotify.Name
        Get
            Return "frmBrokerManager"
        End Get
    End Property

    ''' <summary>
    ''' One handler takes every account notification and ignores the account passed. The whole list
    ''' is rebuilt on the window's thread through RunOnUI.
    ''' </summary>
    Private Sub AccountChanged(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountAdded, IAccountEventsNotify.AccountRemoved, IAccountEventsNotify.AccountUpdated, IAccountEventsNotify.AccountChanged, IAccountEventsNotify.AccountDefaultChanged
        RunOnUI(AddressOf RefreshAccounts)
    End Sub

    ''' <summary>
    ''' Every order notification rebuilds both order lists, whatever the order and the event.
    ''' </summary>
    Private Sub OrderChanged(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderSubmitted, IOrderEventsNotify.OrderAcknowledged, IOrderEventsNotify.OrderExecuted, IOrderEventsNotify.OrderExecuting, _
            IOrderEventsNotify.OrderReplacePlaced, IOrderEventsNotify.OrderReplaceRejected, IOrderEventsNotify.OrderRemoved, IOrderEventsNotify.OrderHistoryAdded, IOrderEventsNotify.OrderHistoryRemoved
        RunOnUI(AddressOf RefreshOrders)
    End Sub

    ''' <summary>
    ''' The lists are refreshed before the error box appears. Invoke waits and the box is modal, so
    ''' the thread that raised the event is held until the user dismisses it.
    ''' </summary>
    Private Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String) Implements IOrderEventsNotify.OrderSubmissionError
        RunOnUI(AddressOf RefreshOrders)
        RunOnUI(Sub() ShowError(sError))
    End Sub

    ''' <summary>
    ''' Both position lists are rebuilt for any change to an open or a closed position.
    ''' </summary>
    Private Sub PositionChanged(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionAdded, IPositionEventsNotify.PositionRemoved, IPositionEventsNotify.PositionUpdated, _
            IPositionEventsNotify.PositionHistoryAdded, IPositionEventsNotify.PositionHistoryRemoved, IPositionEventsNotify.PositionHistoryUpdated
        RunOnUI(AddressOf RefreshPositions)
    End Sub

#End Region

#Region " Lists "

    Private Sub RefreshAccounts()
        ' The selection is read as a name before Clear, because clearing the items loses it.
        Dim sSelected As String = CStr(cboAccount.SelectedItem)

        cboAccount.Items.Clear()
        If mcolAccounts Is Nothing Then Exit Sub
        For Each oAccount As IAccount In mcolAccounts.Accounts
            cboAccount.Items.Add(oAccount.AccountName)
        Next
        mbRefreshingAccounts = True
        ' The previous account stays selected if it still exists, otherwise the default account is
        ' chosen. With neither, nothing is selected and ShowAccount leaves both account lists
        ' empty.
        If sSelected IsNot Nothing AndAlso cboAccount.Items.Contains(sSelected) Then
            cboAccount.SelectedItem = sSelected
        ElseIf mcolAccounts.DefaultAccount IsNot Nothing Then
            cboAccount.SelectedItem = mcolAccounts.DefaultAccount.AccountName
        End If
        ' The flag is cleared before ShowAccount, so a later choice by the user is reported again.
        mbRefreshingAccounts = False
        ' This explicit call covers the case where no item gets selected, since then no
        ' SelectedIndexChanged runs. When a selection was set, the account is simply shown once
        ' more.
        ShowAccount()
    End Sub

    Private Sub ShowAccount()
        Dim oAccount As IAccount = SelectedAccount()
        Dim tTrans As IAccount.TypeAccountTransaction

        ' Both lists are emptied first, so no selected account, or an unknown name, leaves them
        ' blank.
        lvwAccount.Items.Clear()
        lvwTransactions.Items.Clear()
        If oAccount Is Nothing Then Exit Sub
        ' Six label and value rows. Money is formatted with N2 in the current culture, for example
        ' 1234.5 as 1,234.50 in English cultures.
        For Each oPair As String() In New String()() { _
                New String() {TL("Account number"), oAccount.AccountNumber}, _
                New String() {TL("Cash"), oAccount.CurrentCash.ToString("N2")}, _
                New String() {TL("Equity"), oAccount.CurrentEquity.ToString("N2")}, _
                New String() {TL("Buying power"), oAccount.CurrentBP.ToString("N2")}, _
                New String() {TL("Realized profit"), oAccount.RealizedPL.ToString("N2")}, _
                New String() {TL("Unrealized profit"), oAccount.UnrealizedPL.ToString("N2")}}
            lvwAccount.Items.Add(New ListViewItem(oPair))
        Next
        ' The rows keep the transactions' index order, which OnTransactionEdit relies on.
        For nIndex As Integer = 0 To oAccount.NumTransactions - 1
            tTrans = oAccount.Transaction(nIndex)
            lvwTransactions.Items.Add(New ListViewItem(New String() {tTrans.dTransDate.ToString("g"), tTrans.nTransType.ToString(), tTrans.dAmount.ToString("N2"), tTrans.sMemo}))
        Next
    End Sub

    Private Sub RefreshOrders()
        ' Both lists are rebuilt from scratch, which drops any selection. The button handlers
        ' therefore read the selection only at click time.
        lvwOpenOrders.Items.Clear()
        lvwHistOrders.Items.Clear()
        If mcolOpenOrders IsNot Nothing Then
            For Each oOrder As IOrder In mcolOpenOrders.Orders
                ' The Tag holds the order itself, and SelectedTag reads it back for edit, cancel
                ' and delete.
                AddItem(lvwOpenOrders, oOrder, oOrder.OrderNumber, oOrder.AccountName, oOrder.Symbol, COrderUtils.OrderActionToString(oOrder.OrderAction), COrderUtils.OrderTypeToString(oOrder.OrderType), _
                        oOrder.Quantity.ToString(), oOrder.LimitPrice.ToString(), oOrder.StopPrice.ToString(), COrderUtils.OrderEventToString(oOrder.OrderEvent))
            Next
        End If
        If mcolHistOrders IsNot Nothing Then
            For Each oOrder As IOrder In mcolHistOrders.Orders
                ' The filled-orders columns take the filled quantity, execution price and
                ' execution date in place of quantity, limit and stop.
                AddItem(lvwHistOrders, oOrder, oOrder.OrderNumber, oOrder.AccountName, oOrder.Symbol, COrderUtils.OrderActionToString(oOrder.OrderAction), COrderUtils.OrderTypeToString(oOrder.OrderType), _
                        oOrder.QuantityFilled.ToString(), oOrder.ExecutionPrice.ToString(), oOrder.ExecutionDate.ToString("g"), COrderUtils.OrderEventToString(oOrder.OrderEvent))
            Next
        End If
    End Sub

    Private Sub RefreshPositions()
        lvwOpenPositions.Items.Clear()
        lvwHistPositions.Items.Clear()
        If mcolOpenPositions IsNot Nothing Then
            For Each oPosition As IPosition In mcolOpenPositions.SubPositions
                AddItem(lvwOpenPositions, oPosition, oPosition.AccountName, oPosition.Symbol, oPosition.AggregateQuantity.ToString(), oPosition.EntryPrice.ToString(), oPosition.LastPrice.ToString(), oPosition.CurrentPL.ToString("N2"))
            Next
        End If
        If mcolHistPositions IsNot Nothing Then
            For Each oPosition As IPosition In mcolHistPositions.SubPositions
                ' Closed positions show the quantity from CBrokerUtils.HeldQuantity and the
                ' realized profit, where open ones show the aggregate quantity and the current
                ' profit.
                AddItem(lvwHistPositions, oPosition, oPosition.AccountName, oPosition.Symbol, CBrokerUtils.HeldQuantity(oPosition).ToString(), oPosition.EntryPrice.ToString(), oPosition.ExitPrice.ToString(), oPosition.RealizedPL.ToString("N2"))
            Next
        End If
    End Sub

#End Region

#Region " User actions "

    Private Sub cboAccount_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboAccount.SelectedIndexChanged
        ' The account is shown on every change, restores included. Only a change the user makes is
        ' reported to the client.
        ShowAccount()
        If cboAccount.SelectedItem IsNot Nothing AndAlso Not mbRefreshingAccounts Then RaiseEvent OnAccountChanged(CStr(cboAccount.SelectedItem))
    End Sub

    ''' <summary>
    ''' A new account of the client: its name and starting cash (the client refuses an empty name).
    ''' </summary>
    Private Sub cmdNewAccount_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNewAccount.Click
        Dim frmNew As New Form
        Dim txtName As TextBox = AddField(frmNew, 0, TL("Account name:"), New TextBox With {.Name = "txtName"})
        Dim txtCash As TextBox = AddField(frmNew, 1, TL("Starting cash:"), New TextBox With {.Name = "txtCash"})

        MakeDialog(frmNew, TL("New Account"), 2)
        ' A cancelled dialog raises nothing. The name is trimmed and the cash goes through
        ' NumberOf with 0.
        If frmNew.ShowDialog(Me) = DialogResult.OK Then RaiseEvent OnNewAccount(txtName.Text.Trim(), NumberOf(txtCash, 0))
    End Sub

    Private Sub lvwTransactions_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lvwTransactions.DoubleClick
        ' The mbAllowTrading test keeps viewing-only mode from editing by double click, since
        ' disabling the buttons does not cover it.
        If mbAllowTrading AndAlso lvwTransactions.SelectedIndices.Count > 0 AndAlso SelectedAccount() IsNot Nothing Then
            RaiseEvent OnTransactionEdit(SelectedAccount().AccountName, lvwTransactions.SelectedIndices(0))
        End If
    End Sub

    Private Sub cmdPlaceOrder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPlaceOrder.Click
        ' Without a selected account the client gets an empty string, not Nothing. The same holds
        ' for Cancel All, Open, Add Closed and Close Account.
        RaiseEvent OnPlaceOrder(SelectedAccountName())
    End Sub

    ''' <summary>
    ''' This also handles a double click on an open order, which is why the trading flag is checked
    ''' here as well.
    ''' </summary>
    Private Sub cmdEditOrder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEditOrder.Click, lvwOpenOrders.DoubleClick
        Dim oOrder As IOrder = SelectedTag(Of IOrder)(lvwOpenOrders)
        If mbAllowTrading AndAlso oOrder IsNot Nothing Then RaiseEvent OnEditOrder(oOrder.OrderNumber)
    End Sub

    Private Sub cmdCancelOrder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancelOrder.Click
        Dim oOrder As IOrder = SelectedTag(Of IOrder)(lvwOpenOrders)
        If oOrder IsNot Nothing Then RaiseEvent OnCancelOrder(oOrder.OrderNumber)
    End Sub

    Private Sub cmdDeleteOrder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDeleteOrder.Click
        ' Delete works on the filled-orders list, while cancel and edit work on the open ones.
        Dim oOrder As IOrder = SelectedTag(Of IOrder)(lvwHistOrders)
        If oOrder IsNot Nothing Then RaiseEvent OnDeleteOrder(oOrder.OrderNumber)
    End Sub

    Private Sub cmdCancelAllOrders_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancelAllOrders.Click
        RaiseEvent OnCancelAllOrdersByAcct(SelectedAccountName())
    End Sub

    Private Sub cmdOpenPosition_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOpenPosition.Click
        RaiseEvent OnOpenPosition(SelectedAccountName(), False)
    End Sub

    Private Sub cmdAddHistPosition_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddHistPosition.Click
        RaiseEvent OnOpenPosition(SelectedAccountName(), True)
    End Sub

    Private Sub lvwOpenPositions_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lvwOpenPositions.DoubleClick
        Dim oPosition As IPosition = SelectedTag(Of IPosition)(lvwOpenPositions)
        If mbAllowTrading AndAlso oPosition IsNot Nothing Then RaiseEvent OnEditPosition(oPosition, False)
    End Sub

    Private Sub lvwHistPositions_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lvwHistPositions.DoubleClick
        Dim oPosition As IPosition = SelectedTag(Of IPosition)(lvwHistPositions)
        If mbAllowTrading AndAlso oPosition IsNot Nothing Then RaiseEvent OnEditPosition(oPosition, True)
    End Sub

    Private Sub cmdClosePosition_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClosePosition.Click
        Dim oPosition As IPosition = SelectedTag(Of IPosition)(lvwOpenPositions)
        If oPosition IsNot Nothing Then RaiseEvent OnClosePosition(oPosition.AccountName, oPosition.ManagerID, oPosition.Symbol, oPosition.Country, oPosition.Exchange, oPosition.SymbolType)
    End Sub

    ''' <summary>
    ''' Removes the selected open or closed position, after the client has the user confirm it.
    ''' </summary>
    Private Sub cmdRemovePosition_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRemovePosition.Click
        ' The open list is checked first. If rows are selected in both lists, the open position is
        ' the one removed.
        Dim oPosition As IPosition = SelectedTag(Of IPosition)(lvwOpenPositions)

        If oPosition IsNot Nothing Then
            RaiseEvent OnPositionRemoved(oPosition, False, True)
        Else
            oPosition = SelectedTag(Of IPosition)(lvwHistPositions)
            If oPosition IsNot Nothing Then RaiseEvent OnPositionRemoved(oPosition, True, True)
        End If
    End Sub

    Private Sub cmdCloseAccountPositions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCloseAccountPositions.Click
        RaiseEvent OnCloseAllPositionsByAcct(SelectedAccountName())
    End Sub

    Private Sub cmdCloseAllPositions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCloseAllPositions.Click
        RaiseEvent OnCloseAllPositions()
    End Sub

    Private Sub cmdChart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdChart.Click
        Dim oPosition As IPosition = SelectedTag(Of IPosition)(lvwOpenPositions)
        ' As with Remove, an open position takes precedence over a closed one when both lists have
        ' a selection.
        If oPosition Is Nothing Then oPosition = SelectedTag(Of IPosition)(lvwHistPositions)
        If oPosition IsNot Nothing Then RaiseEvent OnChartSymbol(oPosition.AccountName, oPosition.Symbol, oPosition.Country, oPosition.Exchange, oPosition.SymbolType)
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' As in the alerts list, only a user's close before Shutdown is turned into hiding.
        If Not mbShutdown AndAlso e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
        MyBase.OnFormClosing(e)
    End Sub

#End Region

    ''' <summary>
    ''' Client events may come on another thread; the lists are touched on the window's own.
    ''' </summary>
    Private Sub RunOnUI(ByVal dlgAction As MethodInvoker)
        ' Invoke needs a window handle. Before the handle exists, or when already on the window's
        ' thread, the action runs directly. Invoke blocks the caller until the action has
        ' finished.
        If IsHandleCreated AndAlso InvokeRequired Then
            Invoke(dlgAction)
        Else
            dlgAction()
        End If
    End Sub

    Private Function SelectedAccount() As IAccount
        ' The account is looked up by the name shown in the combo.
        If mcolAccounts Is Nothing OrElse cboAccount.SelectedItem Is Nothing Then Return Nothing
        Return mcolAccounts.Account(CStr(cboAccount.SelectedItem))
    End Function

    Private Function SelectedAccountName() As String
        If cboAccount.SelectedItem Is Nothing Then Return ""
        Return CStr(cboAccount.SelectedItem)
    End Function

    Private Sub ShowTab(ByVal oTab As TabPage)
        tabMain.SelectedTab = oTab
        ' Show is called only when the window is hidden, so an already visible window just
        ' switches tab.
        If Not Visible Then Show()
    End Sub

    Private Shared Function SelectedTag(Of T As Class)(ByVal oList As ListView) As T
        If oList.SelectedItems.Count = 0 Then Return Nothing
        ' TryCast gives Nothing when the Tag is of another type, which is why T is limited to
        ' classes.
        Return TryCast(oList.SelectedItems(0).Tag, T)
    End Function

    Private Shared Sub AddItem(ByVal oList As ListView, ByVal oTag As Object, ByVal ParamArray asValues() As String)
        ' The first value becomes the item's text, and the rest become its subitems in column
        ' order.
        Dim oItem As New ListViewItem(asValues)
        oItem.Tag = oTag
        oList.Items.Add(oItem)
    End Sub

    Private Shared Sub MakeList(ByVal oList As ListView, ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal ParamArray asColumns() As String)
        oList.View = View.Details
        oList.FullRowSelect = True
        oList.MultiSelect = False
        oList.HideSelection = False
        oList.SetBounds(nLeft, nTop, nWidth, nHeight)
        For Each sColumn As String In asColumns
            ' Integer division shares the width equally. For example, 730 over 9 columns gives 730
            ' \ 9 = 81, less 2 makes 79 per column, and 2 columns get 363 each.
            oList.Columns.Add(sColumn, nWidth \ asColumns.Length - 2)
        Next
    End Sub

    Private Shared Sub MakeButton(ByVal oParent As Control, ByVal oButton As Button, ByVal sText As String, ByVal nLeft As Integer, ByVal nTop As Integer)
        oButton.Text = sText
        ' Every button is 85 by 26. The callers space them 90 apart, leaving 5 pixels between
        ' neighbours.
        oButton.SetBounds(nLeft, nTop, 85, 26)
        oParent.Controls.Add(oButton)
    End Sub

End Class
