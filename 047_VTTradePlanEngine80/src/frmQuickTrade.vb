''' <summary>
''' View > Quick Trade: the charted symbol and its last price, an account of the client, a
''' quantity and a template; Buy and Sell place the order with the template's plan applied.
''' </summary>
Friend Class frmQuickTrade
    Inherits Form

    Private ReadOnly moManager As ITradePlanManager
    ''' <summary>
    ''' Stays Nothing until ShowSymbol gives a data provider, and Trade refuses to place an order
    ''' while it is Nothing.
    ''' </summary>
    Private moDP As CNSDPBase
    Private lblSymbol As New Label
    Private lblPrice As New Label
    Private cboAccount As New ComboBox
    Private txtQuantity As New TextBox
    Private cboTemplate As New ComboBox
    Private lblStatus As New Label
    Private WithEvents cmdBuy As New Button
    Private WithEvents cmdSell As New Button

    Friend Sub New(ByVal oManager As ITradePlanManager, ByVal colAccounts As IEnumerable(Of String))
        moManager = oManager
        Text = TL("Quick Trade")
        ClientSize = New Drawing.Size(300, 215)
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        Place(Me, lblSymbol, "", 10, 10, 140)
        Place(Me, lblPrice, "", 160, 10, 130)
        PlaceFields(Me, {TL("Account"), TL("Quantity"), TL("Template")}, {cboAccount, txtQuantity, cboTemplate}, 10, 40, 80, 195, cboAccount, colAccounts)
        cboTemplate.Items.AddRange(moManager.TemplateNames.ToArray)
        ' The first template is preselected when any exist; with none, cboTemplate.Text is empty
        ' and that empty name goes to CreateTradePlanAutoEx.
        If cboTemplate.Items.Count > 0 Then cboTemplate.SelectedIndex = 0
        cboAccount.DropDownStyle = ComboBoxStyle.DropDownList
        cboTemplate.DropDownStyle = ComboBoxStyle.DropDownList
        txtQuantity.Text = "100"
        Place(Me, cmdBuy, TL("Buy"), 95, 140, 95)
        Place(Me, cmdSell, TL("Sell"), 195, 140, 95)
        Place(Me, lblStatus, "", 10, 175, 280, 36)
    End Sub

    ''' <summary>The symbol of oDP (the active chart's) and its last price.</summary>
    Friend Sub ShowSymbol(ByVal oDP As CNSDPBase, ByVal dLastPrice As Double)
        moDP = oDP
        lblSymbol.Text = If(oDP Is Nothing, TL("No symbol"), oDP.Symbol)
        ' A price of zero or less shows nothing; otherwise two decimals, so 1234.5 shows as
        ' 1234.50.
        lblPrice.Text = If(dLastPrice > 0, Format(dLastPrice, "0.00"), "")
    End Sub

    Private Sub cmdBuy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBuy.Click
        Trade(IOrder.enuOrderAction.enuBuy)
    End Sub

    Private Sub cmdSell_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSell.Click
        ' Sell means selling short, the same action the basket offers next to Buy.
        Trade(IOrder.enuOrderAction.enuSellShort)
    End Sub

    Private Sub Trade(ByVal nAction As IOrder.enuOrderAction)
        Dim sError As String = ""
        If moDP Is Nothing Then
            lblStatus.Text = TL("Chart a symbol to trade it.")
        ElseIf moManager.CreateTradePlanAutoEx("", cboTemplate.Text, moDP.Symbol, moDP.Country, cboAccount.Text, nAction, CSng(Val(txtQuantity.Text)), sError) Then
            ' The message repeats the quantity as typed, not the number Val parsed from it.
            lblStatus.Text = TL("%1 %2 %3 placed with the plan '%4'.", COrderUtils.OrderActionToString(nAction), txtQuantity.Text, moDP.Symbol, cboTemplate.Text)
        Else
            lblStatus.Text = sError
        End If
    End Sub

End Class
