''' <summary>
''' The list's Trade Basket: the basket's symbols (all checked), an account of the client, buy or
''' sell short, a quantity of each and, if chosen, a template whose plan each order gets; Place
''' Orders places the checked symbols' orders through the client.
''' </summary>
Friend Class frmBasket
    Inherits Form

    Private ReadOnly moManager As CTradePlanManager
    Private ReadOnly masCountry() As String
    Private ReadOnly manSymbolType() As enuSymbolType
    Private lstSymbols As New CheckedListBox
    Private cboAccount As New ComboBox
    Private cboAction As New ComboBox
    Private txtQuantity As New TextBox
    Private cboTemplate As New ComboBox
    Private lblStatus As New Label
    Private WithEvents cmdPlace As New Button

    Friend Sub New(ByVal oManager As CTradePlanManager, ByVal sGroup As String, ByVal asSymbol() As String, ByVal asCountry() As String, ByVal anSymbolType() As enuSymbolType, ByVal asName() As String, ByVal colAccounts As IEnumerable(Of String))
        moManager = oManager
        masCountry = asCountry
        manSymbolType = anSymbolType
        Text = TL("Trade Basket: %1", sGroup)
        ClientSize = New Drawing.Size(420, 260)
        Place(Me, lstSymbols, "", 10, 10, 180, 240)
        For nSymbol As Integer = 0 To asSymbol.Length - 1
            lstSymbols.Items.Add(asSymbol(nSymbol), True)
        Next
        PlaceFields(Me, {TL("Account"), TL("Action"), TL("Quantity"), TL("Template")}, {cboAccount, cboAction, txtQuantity, cboTemplate}, 200, 10, 70, 135, cboAccount, colAccounts)
        cboAction.Items.AddRange({IOrder.enuOrderAction.enuBuy, IOrder.enuOrderAction.enuSellShort})
        cboAction.SelectedIndex = 0
        ShowOrderNames(cboAction)
        cboTemplate.Items.Add("")
        cboTemplate.Items.AddRange(CType(oManager, ITradePlanManager).TemplateNames.ToArray)
        For Each oCombo As ComboBox In {cboAccount, cboAction, cboTemplate}
            oCombo.DropDownStyle = ComboBoxStyle.DropDownList
        Next
        txtQuantity.Text = "100"
        Place(Me, cmdPlace, TL("Place Orders"), 275, 140, 135)
        Place(Me, lblStatus, "", 200, 175, 210, 75)
    End Sub

    ''' <summary>
    ''' Each checked symbol's order: a market order, or with a template the plan's (whose first
    ''' step places it).
    ''' </summary>
    Private Sub cmdPlace_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPlace.Click
        Dim colErrors As New List(Of String)
        Dim nAction As IOrder.enuOrderAction = CType(cboAction.SelectedItem, IOrder.enuOrderAction)
        Dim fQuantity As Single = CSng(Val(txtQuantity.Text))
        For Each nIndex As Integer In lstSymbols.CheckedIndices
            Dim sSymbol As String = CStr(lstSymbols.Items(nIndex))
            Dim sError As String = ""
            Dim bPlaced As Boolean
            If cboTemplate.Text.Length > 0 Then
                bPlaced = CType(moManager, ITradePlanManager).CreateTradePlanAutoEx("", cboTemplate.Text, sSymbol, masCountry(nIndex), cboAccount.Text, nAction, fQuantity, sError)
            Else
                bPlaced = moManager.PlaceOrder(cboAccount.Text, sSymbol, manSymbolType(nIndex), nAction, IOrder.enuOrderType.enuMarket, IOrder.enuTimeInForce.enuNone, "", fQuantity, 0, 0, sError)
            End If
            If Not bPlaced Then colErrors.Add(sSymbol & ": " & sError)
        Next
        lblStatus.Text = If(colErrors.Count = 0, TL("The orders are placed."), String.Join(vbCrLf, colErrors))
    End Sub

End Class
