' Handles the events raised by the broker manager window for a paper-trading client. The events
' cover account transaction edits, order placement, editing, cancelling and deletion, and opening,
' editing, closing and removing positions. Most handlers show a modal dialog parented to that
' window and read its values back. They then change the shared account, order and position
' collections through other members of the class, such as PlaceOrder, CancelOrder, AddPosition and
' UpdateAccount. Exceptions that pass modOTError.FilterNativeException are logged with any native
' stack text; any others propagate to the event raiser.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Imports VTBase80
Imports VTBrokerageUI80
Imports VTBrokerageUtility80
Imports VTUtility80
Imports VTVendorUtils80


Partial Public Class CPaperClient
    Implements VTBase80.IBrokerClient
    Implements VTBase80.IOTDataNotifyTicks
    Implements VTBase80.INSAnalyzeNotify

    ''' <summary>
    ''' Broker window whose events drive every handler in this region; it is also the owner of each
    ''' dialog shown and the target of ShowError. The Handles clauses fire only while this field
    ''' holds an instance.
    ''' </summary>
    Private WithEvents moNSManager As VTBrokerageUI80.frmBrokerManager

    ''' <summary>
    ''' Accounts keyed by name; transaction edits, new positions and position edits look their
    ''' account up here.
    ''' </summary>
    Private mcolAccounts As VTBase80.IAccountCollection

    ''' <summary>
    ''' Open orders keyed by order number, used by edit and cancel and by cancel-all through
    ''' OrdersByAccount.
    ''' </summary>
    Private mcolOpenOrders As VTBase80.IOrderCollection
    ''' <summary>
    ''' Filled or finished orders; only these can be deleted, and closing a position adds its filled
    ''' close order here.
    ''' </summary>
    Private mcolHistOrders As VTBase80.IOrderCollection
    ''' <summary>
    ''' Open position managers, found either by manager ID or by account, symbol, country, exchange
    ''' and symbol type.
    ''' </summary>
    Private mcolOpenPositions As VTBase80.IPositionCollection
    Private mcolHistPositions As VTBase80.IPositionHistCollection

    ''' <summary>
    ''' Order store; deleting a historical order removes it from here as well as from
    ''' mcolHistOrders.
    ''' </summary>
    Private moOrderData As VTBrokerageUtility80.COrderDatabase
    ''' <summary>
    ''' Gives symbol lookup, the current periodicity and compression stamped on new orders and
    ''' positions, the simulation-mode flag and SetFLPositionValue.
    ''' </summary>
    Private moOTUtility As VTBase80.IOTUtility
    ''' <summary>
    ''' Source of price series (GetDP), last-bar info and tick notification used to price opened and
    ''' closed positions.
    ''' </summary>
    Private moDataManager As VTBase80.IDataManager
    ''' <summary>
    ''' Can be Nothing; closing a position only unapplies a trade plan when it is set.
    ''' </summary>
    Private moTradePlanManager As VTBase80.ITradePlanManager
    ''' <summary>
    ''' Tells listeners about order changes; used here when a historical order is deleted.
    ''' </summary>
    Private moNotifyManager As VTBrokerageUtility80.CNotificationManager

#Region "NS Manager Event Handlers"

    ''' <summary>
    ''' Edits one account transaction and keeps CurrentCash consistent by applying the new amount,
    ''' then reversing the old one. Example: cash 1000, old additive 100, new additive 150 gives
    ''' 1000 + 150 - 100 = 1050. Transaction 0 is the opening balance.
    ''' </summary>
    Private Sub moNSManager_OnTransactionEdit(ByVal sAccountName As String, ByVal nTransactionNumber As Integer) Handles moNSManager.OnTransactionEdit
        Dim sNativeInfo As String = String.Empty
        Dim bOpenTrans As Boolean
        Dim dDefaultDate As Date
        Dim oDlgTrans As VTBrokerageUI80.frmCash
        Dim oAccount As VTBase80.IAccount
        Dim tTrans As VTBase80.IAccount.TypeAccountTransaction

        Try

            ' The dialog is created even when the account name is unknown, in which case nothing
            ' is shown.
            oDlgTrans = New VTBrokerageUI80.frmCash
            If mcolAccounts.ContainsAccount(sAccountName) Then
                oAccount = mcolAccounts.Account(sAccountName)
                ' Number 0 marks the opening transaction, which sets the dialog's
                ' opening-transaction flag.
                bOpenTrans = (nTransactionNumber = 0)
                If bOpenTrans Then
                    ' With more than one transaction, the opening entry defaults to the date of
                    ' the first later transaction; with only the opening one it defaults to now.
                    If oAccount.NumTransactions > 1 Then
                        dDefaultDate = oAccount.Transactions(1).dTransDate
                    Else
                        dDefaultDate = Now()
                    End If
                Else
                    ' Other transactions default to the opening transaction's date.
                    dDefaultDate = oAccount.Transactions(0).dTransDate
                End If

                ' The dialog receives the stored transaction and the current cash balance.
                oDlgTrans.Initialize(oAccount.Transactions(nTransactionNumber), oAccount.CurrentCash, True, bOpenTrans, dDefaultDate)
                If oDlgTrans.ShowDialog(moNSManager) = System.Windows.Forms.DialogResult.OK Then
                    oDlgTrans.GetValues(tTrans)

                    ' Editing the opening transaction also resets OpeningBalance to the new
                    ' amount.
                    If nTransactionNumber = 0 Then
                        oAccount.OpeningBalance = tTrans.dAmount
                    End If

                    ' Applies the edited transaction: additive types add to cash, trade interest
                    ' and asset types subtract, and other types leave cash unchanged.
                    Select Case tTrans.nTransType
                        Case VTBase80.IAccount.enuTransactionType.ttAdditiveTransaction
                            oAccount.CurrentCash = oAccount.CurrentCash + tTrans.dAmount
                        Case VTBase80.IAccount.enuTransactionType.ttTradeInterest, VTBase80.IAccount.enuTransactionType.ttAssetTransaction
                            oAccount.CurrentCash = oAccount.CurrentCash - tTrans.dAmount
                    End Select

                    ' Reverses the old transaction still stored at this index, with the opposite
                    ' signs. This must run before EditTransaction overwrites it, or the old amount
                    ' would be lost and cash would double-count.
                    With oAccount.Transactions(nTransactionNumber)
                        Select Case .nTransType
                            Case VTBase80.IAccount.enuTransactionType.ttAdditiveTransaction
                                oAccount.CurrentCash = oAccount.CurrentCash - .dAmount
                            Case VTBase80.IAccount.enuTransactionType.ttTradeInterest, VTBase80.IAccount.enuTransactionType.ttAssetTransaction
                                oAccount.CurrentCash = oAccount.CurrentCash + .dAmount
                        End Select
                    End With

                    '--- save any changes...
                    oAccount.EditTransaction(nTransactionNumber, tTrans.dTransDate, tTrans.nTransType, tTrans.dAmount, tTrans.sMemo)
                    ' Pushes the changed cash, opening balance and transaction list out through
                    ' UpdateAccount.
                    UpdateAccount(oAccount, False)
                End If
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    ''' <summary>
    ''' Cancels every open order of one account, using the list returned by OrdersByAccount.
    ''' CancelOrder's failure text is not shown.
    ''' </summary>
    Private Sub moNSManager_OnCancelAllOrdersByAcct(ByVal sAccountName As String) Handles moNSManager.OnCancelAllOrdersByAcct
        Dim sNativeInfo As String = String.Empty
        Dim oOrder As VTBase80.IOrder
        Dim colOrders As List(Of VTBase80.IOrder)
        Dim sMessage As String

        Try

            colOrders = mcolOpenOrders.OrdersByAccount(sAccountName)
            '--- cancel each order...
            For Each oOrder In colOrders
                ' Each order is marked cancelled before CancelOrder runs, the same order of steps
                ' the single-order cancel uses.
                oOrder.OrderEvent = IOrder.enuOrderEvent.oeOrderCancelled
                CancelOrder(oOrder.OrderNumber, sMessage)
            Next

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a new order from the order dialog, resolves its symbol, and hands the details to
    ''' PlaceOrder. Any lookup or lot-size failure is reported through the broker window, and no
    ''' order is placed.
    ''' </summary>
    Private Sub moNSManager_OnPlaceOrder(ByVal sAccountName As String) Handles moNSManager.OnPlaceOrder
        Dim sNativeInfo As String = String.Empty
        Dim uPlaceOrder As VTBase80.IBrokerClient.TypePlaceOrderDetails
        Dim oOrder As VTBase80.IOrder
        Dim oDlgOrder As VTBrokerageUI80.frmOrderSetup
        Dim oSymbolInfo As VTBase80.INSSymbol
        Dim oOptionableBase As VTBase80.IOptionable
        Dim oOptionContract As VTBase80.IOptionContract
        Dim sMessage As String
        Dim nCC As Short
        Dim nPC As VTBase80.enuPeriodicity

        Try

            oDlgOrder = New VTBrokerageUI80.frmOrderSetup
            oOrder = New VTBrokerageUtility80.COrder
            oOrder.AccountName = sAccountName

            ' A fresh COrder carries only the account name into the dialog; the flags select the
            ' new-order mode.
            oDlgOrder.Initialize(oOrder, OrderSupport, False, False, True)
            If oDlgOrder.ShowDialog(moNSManager) = System.Windows.Forms.DialogResult.OK Then
                oDlgOrder.GetValues(oOrder)

                ' Unknown symbols are reported to the user and no order is placed. The symbol is
                ' looked up in the country entered (any when none is).
                Call moOTUtility.GetSymbolInfo(oOrder.Symbol, oOrder.Country, oSymbolInfo)
                If Not oSymbolInfo Is Nothing Then
                    Dim oSymbolInfoOption As VTBase80.INSSymbol = Nothing
                    Dim bIsCall As Boolean
                    Dim sUnderlyingSymbol As String
                    Dim dStrike As Single
                    Dim dtExpiration As Date
                    Dim sSymbolOSI As String

                    ' Every order placed here takes the current periodicity and compression from
                    ' moOTUtility rather than from the dialog.
                    Call moOTUtility.GetCurrentPC(nPC, nCC)
                    oOrder.Country = oSymbolInfo.Country
                    oOrder.Exchange = oSymbolInfo.Exchange
                    oOrder.SymbolType = oSymbolInfo.SymbolType
                    oOrder.Periodicity = nPC
                    oOrder.Compression = nCC
                    ' The token is cleared on the order itself; it is not copied into uPlaceOrder.
                    oOrder.Token = ""

                    ' If option, we have to convert the symbol back to underlyer
                    If oSymbolInfo.SymbolType = enuSymbolType.Options Then
                        ' Options need four steps to succeed in turn: parse the option symbol,
                        ' find the underlyer in the client's own Country(), load its optionable
                        ' data, and find the contract by its OSI symbol. If any step fails,
                        ' OptionContract stays Nothing and the check below rejects the order.
                        If modOptionsUtils.ParseOptionSymbol(oSymbolInfo.Symbol, bIsCall, sUnderlyingSymbol, dtExpiration, dStrike) Then
                            Call moOTUtility.GetSymbolInfo(sUnderlyingSymbol, Me.Country(), oSymbolInfoOption)
                            If Not oSymbolInfoOption Is Nothing Then
                                oOptionableBase = goGlobals.goOptionsDataManager.LoadOptionable(oSymbolInfoOption.Symbol, oSymbolInfoOption.Country, oSymbolInfoOption.Exchange, oSymbolInfoOption.SymbolType)

                                If Not oOptionableBase Is Nothing Then
                                    sSymbolOSI = modOptionsUtils.BuildOptionSymbolOSI(bIsCall, sUnderlyingSymbol, dtExpiration, dStrike)
                                    oOptionContract = oOptionableBase.GetOptionContract(sSymbolOSI)

                                    If Not oOptionContract Is Nothing Then
                                        uPlaceOrder.OptionContract = oOptionContract.Contract
                                    End If
                                End If
                            End If
                        End If

                        ' Lets check the symbol
                        If uPlaceOrder.OptionContract Is Nothing Then
                            If Not moNSManager Is Nothing Then
                                moNSManager.ShowError(VCheck.modLocalize.TL("Information for option symbol '%1' could not be found, ensure option is in chain.", oOrder.Symbol))
                            End If
                            Exit Sub
                        Else
                            ' Option quantities must be whole lots of the contract Unit. Example:
                            ' Unit 100, quantity 250 gives 250 Mod 100 = 50, so it is rejected,
                            ' while 300 passes.
                            If oOrder.Quantity Mod uPlaceOrder.OptionContract.Unit <> 0 Then
                                If Not moNSManager Is Nothing Then
                                    moNSManager.ShowError(VCheck.modLocalize.TL("You must trade in lot sizes of (%1) to trade options.", uPlaceOrder.OptionContract.Unit))
                                End If
                                Exit Sub
                            End If
                        End If

                        ' For options the order is placed on the underlyer's symbol, and the
                        ' contract travels separately in OptionContract.
                        uPlaceOrder.sSymbol = oSymbolInfoOption.Symbol
                    Else
                        uPlaceOrder.sSymbol = oOrder.Symbol
                    End If

                    ' We did all the check, lets place the order
                    uPlaceOrder.sAccountName = oOrder.AccountName
                    ' The remaining order details come straight from the dialog's values, except
                    ' periodicity and compression, which were stamped above.
                    uPlaceOrder.nPeriodicity = oOrder.Periodicity
                    uPlaceOrder.nCompression = oOrder.Compression
                    uPlaceOrder.nOrderAction = oOrder.OrderAction
                    uPlaceOrder.nOrderType = oOrder.OrderType
                    uPlaceOrder.nOrderTIF = oOrder.TimeInForce
                    uPlaceOrder.sOrderRoute = oOrder.Route
                    uPlaceOrder.dStopPrice = oOrder.StopPrice
                    uPlaceOrder.dLimitPrice = oOrder.LimitPrice
                    uPlaceOrder.fQuantity = oOrder.Quantity

                    ' On failure PlaceOrder returns its reason in sMessage, which is shown to the
                    ' user.
                    If Not Me.PlaceOrder(uPlaceOrder, sMessage) Then
                        If Not moNSManager Is Nothing Then
                            moNSManager.ShowError(VCheck.modLocalize.TL("Order could not be place for the following reason: '%1'", sMessage))
                        End If
                    End If
                Else
                    ' Reached when GetSymbolInfo returns no symbol for the entered text and
                    ' country.
                    If Not moNSManager Is Nothing Then
                        moNSManager.ShowError(VCheck.modLocalize.TL("The entered symbol '%1' could not be found.", oOrder.Symbol))
                    End If
                End If
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    ''' <summary>
    ''' Lets the user change an open order. When SetOrder returns True, the order is edited,
    ''' processed at the current time, and the P/L of all positions on its underlyer is
    ''' recalculated.
    ''' </summary>
    Private Sub moNSManager_OnEditOrder(ByVal sOrderNumber As String) Handles moNSManager.OnEditOrder
        Dim sNativeInfo As String = String.Empty
        Dim oOrder As VTBase80.IOrder
        Dim oDlgOrder As VTBrokerageUI80.frmOrderSetup
        Dim nErrorNumber As Integer
        Dim bErrorProcessing As Boolean
        Dim oDPBase As VTBase80.CNSDPBase

        Try
            oDlgOrder = New VTBrokerageUI80.frmOrderSetup

            ' Only orders still in the open collection can be edited; other numbers are ignored.
            If mcolOpenOrders.ContainsOrder(sOrderNumber) Then
                oOrder = mcolOpenOrders.Order(sOrderNumber)

                ' The flags put the dialog into edit mode for an existing order.
                oDlgOrder.Initialize(oOrder, OrderSupport, True, False, False)
                If oDlgOrder.ShowDialog(moNSManager) = System.Windows.Forms.DialogResult.OK Then
                    oDlgOrder.GetValues(oOrder)

                    '--- have the user modify the order...
                    bErrorProcessing = SetOrder(oOrder, oDPBase, nErrorNumber, False)

                    If bErrorProcessing Then
                        ' EditOrder runs before ProcessOrder, so processing sees the stored edit.
                        ' oDPBase and nErrorNumber are passed on as they came back from SetOrder.
                        Call EditOrder(oOrder)
                        Call ProcessOrder(oOrder, oDPBase, nErrorNumber, Now)
                        ' P/L is refreshed by underlyer, so every position on the same underlying
                        ' symbol is revalued.
                        Call UpdatePositionsPL(oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType)
                    End If
                End If
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    ''' <summary>
    ''' Cancels a single open order; unknown or already finished order numbers are ignored, and
    ''' CancelOrder's message is not shown.
    ''' </summary>
    Private Sub moNSManager_OnCancelOrder(ByVal sOrderNumber As String) Handles moNSManager.OnCancelOrder
        Dim sNativeInfo As String = String.Empty
        Dim oOrder As VTBase80.IOrder
        Dim sMessage As String

        Try

            If mcolOpenOrders.ContainsOrder(sOrderNumber) Then
                oOrder = mcolOpenOrders.Order(sOrderNumber)
                oOrder.OrderEvent = IOrder.enuOrderEvent.oeOrderCancelled
                Call CancelOrder(sOrderNumber, sMessage)
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes a historical order from the order store and the historical collection, then tells
    ''' listeners it was removed. Open orders are not handled here.
    ''' </summary>
    Private Sub moNSManager_OnDeleteOrder(ByVal sOrderNumber As String) Handles moNSManager.OnDeleteOrder
        Dim sNativeInfo As String = String.Empty
        Dim oOrder As VTBase80.IOrder

        Try

            oOrder = mcolHistOrders.Order(sOrderNumber)
            ' A number not in the historical collection gives Nothing here, and then nothing is
            ' removed or notified.
            If Not oOrder Is Nothing Then
                Call moOrderData.Remove(oOrder, True)
                Call mcolHistOrders.RemoveOrder(oOrder.OrderNumber)

                '--- notify listeners...
                Call moNotifyManager.NotifyOrderEvent(Broker(), VTBrokerageUtility80.CNotificationManager.enuOrderEvent.oeOrderRemoved, oOrder)
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    ''' <summary>
    ''' The broker window's New account: a paper account with the client's own commissions and
    ''' margin (as its self-test opens one).
    ''' </summary>
    Private Sub moNSManager_OnNewAccount(ByVal sAccountName As String, ByVal dCash As Double) Handles moNSManager.OnNewAccount
        Dim sError As String = String.Empty
        ' The account name is passed for both name parameters. On failure AddAccount's error text
        ' goes to the broker window.
        If Not AddAccount(sAccountName, sAccountName, dCash, InitializeCommissions(), 0.5, False, sError) Then moNSManager.ShowError(sError)
    End Sub

    ''' <summary>
    ''' Opens a position from the new-position dialog in an existing account. For a live
    ''' (non-historical) entry it values the position at the last loaded bar. Unknown accounts exit
    ''' without a message.
    ''' </summary>
    Private Sub moNSManager_OnOpenPosition(ByVal sAccountName As String, ByVal bHistorical As Boolean) Handles moNSManager.OnOpenPosition
        Dim sNativeInfo As String = String.Empty
        Dim oDlgNewPosition As VTBrokerageUI80.frmNewPosition
        Dim oNewPosition As VTBase80.IPosition
        Dim nBar As Integer
        Dim dNow As Date
        Dim dPrice As Double
        Dim nCC As Short
        Dim nPC As VTBase80.enuPeriodicity
        Dim oDP As VTBase80.CNSDPBase

        Try
            oDlgNewPosition = New VTBrokerageUI80.frmNewPosition
            oNewPosition = New VTBrokerageUtility80.CPosition
            If mcolAccounts.ContainsAccount(sAccountName) Then
                oNewPosition.AccountName = sAccountName
            Else
                Exit Sub
            End If

            oDlgNewPosition.PaperClient = True
            oDlgNewPosition.Initialize(oNewPosition, moOTUtility, moDataManager, bHistorical, False)
            If oDlgNewPosition.ShowDialog(moNSManager) = System.Windows.Forms.DialogResult.OK Then
                oDlgNewPosition.GetValues(oNewPosition)
                ' Historical entries skip pricing and keep the dialog's periodicity, compression
                ' and prices.
                If Not bHistorical Then
                    moOTUtility.GetCurrentPC(nPC, nCC)
                    oNewPosition.Periodicity = nPC
                    oNewPosition.Compression = nCC
                    oDP = moDataManager.GetDP(oNewPosition.Symbol, oNewPosition.Country, oNewPosition.Exchange, oNewPosition.SymbolType, oNewPosition.Periodicity, oNewPosition.Compression)
                    If Not oDP Is Nothing Then
                        ' With no series or an empty one, the position is added without a last
                        ' price, P/L or exit date.
                        If oDP.NumRec > 0 Then
                            Call moDataManager.GetLastBarInfo(oDP, True, nBar, dNow, dPrice)
                            oNewPosition.LastPrice = dPrice
                            ' Unrealised P/L is the price move times the signed aggregate quantity
                            ' times Factor. Example: entry 50, last 52, quantity 100, factor 1
                            ' gives (52 - 50) * 100 * 1 = 200.
                            oNewPosition.CurrentPL = (dPrice - oNewPosition.EntryPrice) * oNewPosition.AggregateQuantity * Factor(oNewPosition)
                            oNewPosition.ExitDate = dNow
                            ' An entry dated after the last loaded bar is refused, because its P/L
                            ' could not be priced from the data.
                            If oNewPosition.EntryDate > dNow Then
                                Call MsgBox(VCheck.modLocalize.TL("The entry date you entered is past the end of the loaded data!"), vbOKOnly, VCheck.modLocalize.TL("Open Position Failure"))
                                oDlgNewPosition = Nothing
                                Exit Sub
                            End If
                        End If
                    End If
                End If

                With oNewPosition
                    ' At most one open position per account, symbol, country, exchange and symbol
                    ' type. The check runs against open positions for historical entries too.
                    If Not mcolOpenPositions.ContainsPosition(.AccountName, .Symbol, .Country, .Exchange, .SymbolType) Then
                        Call AddPosition(oNewPosition, True, bHistorical)
                    Else
                        Call MsgBox(VCheck.modLocalize.TL("An open position for '%1' already exists, please close existing open position first.", .Symbol), vbOKOnly, VCheck.modLocalize.TL("Open Position Failure"))
                    End If
                End With
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    ''' <summary>
    ''' Applies the position dialog's changes to a stored position and moves the account cash by the
    ''' resulting difference. Historical positions recompute realized P/L from their transactions;
    ''' open positions have their value removed from the account, are updated, and then have it
    ''' added back.
    ''' </summary>
    Private Sub moNSManager_OnEditPosition(ByVal oPosition As VTBase80.IPosition, ByVal bHistorical As Boolean) Handles moNSManager.OnEditPosition
        Dim sNativeInfo As String = String.Empty
        Dim oDlgNewPosition As VTBrokerageUI80.frmNewPosition
        Dim oPositionOld As VTBase80.IPosition
        Dim oAccount As VTBase80.IAccount
        Dim oMgr As VTBase80.IPositionManager
        Dim i As Integer

        Try
            oDlgNewPosition = New VTBrokerageUI80.frmNewPosition

            If bHistorical Then
                oMgr = mcolHistPositions.Position(oPosition.ManagerID)
            Else
                oMgr = mcolOpenPositions.Position(oPosition.ManagerID)
            End If

            ' A manager ID or symbol that is no longer stored ends the edit silently.
            If oMgr Is Nothing Then
                Exit Sub
            End If

            oPositionOld = oMgr.Position(oPosition.Symbol, oPosition.SymbolType)
            If oPositionOld Is Nothing Then
                Exit Sub
            End If

            ' oPosition is filled from the stored position first, so any field the dialog does not
            ' set keeps its stored value when the result is copied back.
            Call oPosition.CopyProperties(oPositionOld)

            ' The account must be looked up from the stored position before any cash adjustment
            ' below.
            oAccount = mcolAccounts.Account(oPositionOld.AccountName)

            oDlgNewPosition.Initialize(oPositionOld, moOTUtility, moDataManager, bHistorical, True)
            If oDlgNewPosition.ShowDialog(moNSManager) = System.Windows.Forms.DialogResult.OK Then
                oDlgNewPosition.GetValues(oPosition)
                If bHistorical Then
                    oPosition.CurrentPL = 0
                    ' The old realized P/L is taken out of cash before the stored position is
                    ' overwritten, then the new total is added back. Example: cash 10,000, old
                    ' realized 300 and new transaction sum 250 gives 9,700, then 9,950.
                    oAccount.CurrentCash = oAccount.CurrentCash - oPositionOld.RealizedPL
                    Call oPositionOld.CopyProperties(oPosition)

                    oPositionOld.RealizedPL = 0
                    ' Realized P/L is rebuilt as the plain sum of every transaction amount,
                    ' replacing whatever the dialog held.
                    For i = 0 To oPositionOld.Transactions.Length - 1
                        oPositionOld.RealizedPL = oPositionOld.RealizedPL + oPositionOld.Transactions(i).dAmount
                    Next

                    Call UpdateHistoricalPosition(oPositionOld)
                    oAccount.CurrentCash = oAccount.CurrentCash + oPositionOld.RealizedPL
                    Call UpdateAccount(oAccount, True)
                Else
                    ' The old position's value must leave the account before CopyProperties
                    ' replaces it; afterwards the new value is added back, so cash changes only by
                    ' the difference.
                    Call RemovePositionValueFromAccount(oPositionOld, oAccount)

                    Call oPositionOld.CopyProperties(oPosition)
                    ' P/L is recalculated for every position on the underlyer before the position
                    ' is stored and its value is pushed through SetFLPositionValue.
                    Call UpdatePositionsPL(oPositionOld.UnderlyerSymbol, oPositionOld.UnderlyerCountry, oPositionOld.UnderlyerExchange, oPositionOld.UnderlyerSymbolType)

                    Call UpdateOpenPosition(oPositionOld)
                    Call moOTUtility.SetFLPositionValue(oPositionOld)

                    Call AddPositionValueToAccount(oPositionOld, oAccount)

                    Call UpdateAccount(oAccount, True)
                End If
            End If

            oDlgNewPosition = Nothing

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    ''' <summary>
    ''' Closes a position through the close dialog with a close order that is created already filled
    ''' and processed at once, not sent through PlaceOrder. Trade plan and pending-order cleanup
    ''' must succeed first; if either fails, the message is shown and nothing is closed.
    ''' </summary>
    Private Sub moNSManager_OnClosePosition(ByVal sAccountName As String, ByVal sManagerID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType) Handles moNSManager.OnClosePosition
        Dim sNativeInfo As String = String.Empty
        Dim dNow As Date
        Dim dBarDate As Date
        Dim dPrice As Double
        Dim oDlgClosePosition As VTBrokerageUI80.frmClosePosition
        Dim nBar As Integer

        Dim oOrder As VTBase80.IOrder
        Dim oNewPosition As VTBase80.IPosition
        Dim oPositionManager As VTBase80.IPositionManager
        Dim oDP As VTBase80.CNSDPBase
        Dim uPlaceOrder As VTBase80.IBrokerClient.TypePlaceOrderDetails
        Dim sMessage As String

        Try

            oDlgClosePosition = Nothing
            If mcolOpenPositions.ContainsPosition(sManagerID) Then
                oPositionManager = mcolOpenPositions.Position(sManagerID)
                oNewPosition = oPositionManager.Position(sSymbol, nSymbolType)

                If Not oNewPosition Is Nothing Then
                    ' In simulation mode the default close time is the session close of the last
                    ' loaded bar's session. Outside it, or when no series is loaded, the default
                    ' is the current time.
                    If moOTUtility.SimMode() Then
                        oDP = moDataManager.GetDP(oPositionManager.Symbol, oPositionManager.Country, oPositionManager.Exchange, oPositionManager.SymbolType, oNewPosition.Periodicity, oNewPosition.Compression)
                        If oDP Is Nothing Then
                            dNow = Now()
                        Else
                            Call moDataManager.GetLastBarInfo(oDP, True, nBar, dBarDate, dPrice)
                            With oDP.TradePeriod(oNewPosition.Periodicity, oNewPosition.Compression)
                                dNow = .SessionClose(dBarDate, .SessionNumber(dBarDate))
                            End With
                        End If
                    Else
                        dNow = Now()
                    End If

                    oDlgClosePosition = New VTBrokerageUI80.frmClosePosition
                    oDlgClosePosition.Initialize(oNewPosition, dNow)

                    If oDlgClosePosition.ShowDialog(moNSManager) = System.Windows.Forms.DialogResult.OK Then
                        If Not moTradePlanManager Is Nothing Then
                            With oPositionManager
                                If Not moTradePlanManager.UnapplyTradePlan(.Symbol, .Country, .Exchange, .SymbolType, sMessage) Then
                                    If Not moNSManager Is Nothing Then
                                        Call moNSManager.ShowError(sMessage)
                                    End If
                                    Exit Sub
                                End If
                            End With
                        End If

                        ' Open orders on the same symbol are cancelled before the close, so none
                        ' can fill against the position afterwards.
                        If (Not CancelOrders(sAccountName, oNewPosition.Symbol, oNewPosition.Country, oNewPosition.Exchange, oNewPosition.SymbolType, sMessage)) Then
                            If Not moNSManager Is Nothing Then
                                Call moNSManager.ShowError(sMessage)
                            End If
                            Exit Sub
                        End If

                        ' A position with nothing left to close is simply removed, and no order is
                        ' created.
                        If oNewPosition.CloseableQuantity = 0 Then
                            Call RemoveOpenPositionEx(oNewPosition, True)
                            Exit Sub
                        End If

                        ' define the order flow
                        uPlaceOrder.sAccountName = sAccountName
                        uPlaceOrder.sSymbol = oNewPosition.UnderlyerSymbol
                        uPlaceOrder.OptionContract = oNewPosition.OptionContract
                        uPlaceOrder.nPeriodicity = oNewPosition.Periodicity
                        uPlaceOrder.nCompression = oNewPosition.Compression

                        ' Positive closeable quantity is a long position, closed by selling;
                        ' negative is a short, bought to cover. Example: -200 gives BuyToCover
                        ' with quantity 200.
                        If oNewPosition.CloseableQuantity > 0 Then
                            uPlaceOrder.nOrderAction = IOrder.enuOrderAction.oaSell
                        Else
                            uPlaceOrder.nOrderAction = IOrder.enuOrderAction.oaBuyToCover
                        End If

                        uPlaceOrder.nOrderType = IOrder.enuOrderType.otClosePosition
                        uPlaceOrder.nOrderTIF = IOrder.enuTimeInForce.itfGoodTillCancel
                        uPlaceOrder.sOrderRoute = COrderUtils.DefaultRoute
                        ' The order details are fixed from the position before GetValues; the
                        ' dialog's exit price and date reach the order only through the fields set
                        ' after CreateOrder.
                        uPlaceOrder.fQuantity = Math.Abs(oNewPosition.CloseableQuantity)

                        ' OK, retrieve the updates from the dialog
                        Call oDlgClosePosition.GetValues(oNewPosition)

                        ' Check the pricing data and retrieve the close price
                        Call moDataManager.NotifyTicks(oPositionManager.Symbol, oPositionManager.Country, oPositionManager.Exchange, oPositionManager.SymbolType, Me)

                        oDP = moDataManager.GetDP(oPositionManager.Symbol, oPositionManager.Country, oPositionManager.Exchange, oPositionManager.SymbolType, oNewPosition.Periodicity, oNewPosition.Compression)
                        ' Without loaded bars the close cannot be priced, so it stops here after
                        ' the plan and orders were already cleared.
                        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then
                            sMessage = VCheck.modLocalize.TL("No data could be loaded for symbol '%1'.", oNewPosition.Symbol)
                            moNSManager.ShowError(sMessage)
                            Exit Sub
                        End If

                        Call moDataManager.GetLastBarInfo(oDP, True, nBar, dBarDate, dPrice)
                        With oDP.TradePeriod(oNewPosition.Periodicity, oNewPosition.Compression)
                            ' An exit time outside the trading session is moved to the next trade
                            ' date; one inside it is converted to its bar's trade date.
                            If Not .InSession(oNewPosition.ExitDate) Then
                                oNewPosition.BarExitDate = .NextTradeDate(oNewPosition.ExitDate)
                            Else
                                oNewPosition.BarExitDate = .MakeTradeDate(oNewPosition.ExitDate)
                            End If
                        End With

                        ' create the order
                        oOrder = Me.CreateOrder(uPlaceOrder, oDP, nBar, dBarDate, dNow)
                        ' The order is marked filled at the dialog's exit price and date, then
                        ' ProcessExit settles the position against the series' profit data before
                        ' the order is filed as historical.
                        oOrder.OrderEvent = IOrder.enuOrderEvent.oeOrderFilled
                        oOrder.LastPrice = oNewPosition.ExitPrice
                        oOrder.ExecutionPrice = oNewPosition.ExitPrice
                        oOrder.ExecutionDate = oNewPosition.ExitDate

                        Call Me.ProcessExit(oOrder, oDP.ProfitData, oDP, nBar, oNewPosition.ExitPrice)
                        Call Me.AddHistOrder(oOrder)
                    End If
                End If
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    ''' <summary>
    ''' Closes every open position, one call per position, keyed by its underlyer. Failure messages
    ''' from CloseEntirePosition are discarded.
    ''' </summary>
    Private Sub moNSManager_OnCloseAllPositions() Handles moNSManager.OnCloseAllPositions
        Dim sNativeInfo As String = String.Empty
        Dim oPosition As VTBase80.IPosition
        Dim sMessage As String

        Try

            For Each oPosition In mcolOpenPositions.Positions
                With oPosition
                    CloseEntirePosition(.AccountName, .UnderlyerSymbol, .UnderlyerCountry, .UnderlyerExchange, .UnderlyerSymbolType, False, sMessage)
                End With
            Next

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    ''' <summary>
    ''' Delegates to CloseAllPositionsInAccount; its message is not shown.
    ''' </summary>
    Private Sub moNSManager_OnCloseAllPositionsByAcct(ByVal sAccountName As String) Handles moNSManager.OnCloseAllPositionsByAcct
        Dim sNativeInfo As String = String.Empty
        Dim sMessage As String

        Try

            Call CloseAllPositionsInAccount(sAccountName, sMessage)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Positions added as historical from the window are stored through the same AddPosition path
    ''' with the historical flag set.
    ''' </summary>
    Private Sub moNSManager_OnHistoricalPositionAdded(ByVal oPosition As VTBase80.IPosition) Handles moNSManager.OnHistoricalPositionAdded
        Dim sNativeInfo As String = String.Empty

        Try

            Call AddPosition(oPosition, True, True)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    ''' <summary>
    ''' With bConfirm set, anything but Yes leaves the position in place; otherwise it is removed
    ''' from the historical or open store.
    ''' </summary>
    Private Sub moNSManager_OnPositionRemoved(ByVal oPosition As VTBase80.IPosition, ByVal bHistorical As Boolean, ByVal bConfirm As Boolean) Handles moNSManager.OnPositionRemoved
        Dim sNativeInfo As String = String.Empty

        Try

            If bConfirm Then
                If MsgBox(VCheck.modLocalize.TL("Are you sure you want to remove the selected position?"), MsgBoxStyle.YesNo, VCheck.modLocalize.TL("Confirm Position Removal")) <> MsgBoxResult.Yes Then
                    Exit Sub
                End If
            End If

            If bHistorical Then
                Call RemoveHistPosition(oPosition, True)
            Else
                Call RemoveOpenPosition(oPosition, True)
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    ''' <summary>
    ''' Replaces a stored position by removing it and adding it again. The re-added position takes
    ''' the current periodicity and compression from moOTUtility, not its previous ones.
    ''' </summary>
    Private Sub moNSManager_OnPositionUpdated(ByVal oPosition As VTBase80.IPosition, ByVal bHistorical As Boolean) Handles moNSManager.OnPositionUpdated
        Dim sNativeInfo As String = String.Empty
        Dim nCC As Short
        Dim nPC As VTBase80.enuPeriodicity

        Try

            If bHistorical Then
                Call RemoveHistPosition(oPosition, True)
            Else
                Call RemoveOpenPosition(oPosition, True)
            End If

            Call moOTUtility.GetCurrentPC(nPC, nCC)
            oPosition.Periodicity = nPC
            oPosition.Compression = nCC
            Call AddPosition(oPosition, True, bHistorical)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

#End Region

End Class
