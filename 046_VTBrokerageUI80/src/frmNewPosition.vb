''' <summary>
''' Entering or editing a position by hand: instrument (a new one's country, exchange and type
''' proposed as the profile holds its symbol), side and quantity, entry (and for a historical
''' position exit) date and price, and a memo.
''' </summary>
Public Class frmNewPosition
    Inherits Form

    Private txtAccount As New TextBox
    Private WithEvents txtSymbol As New TextBox
    Private txtCountry As New TextBox
    Private txtExchange As New TextBox
    Private cboSymbolType As ComboBox = EnumCombo([Enum].GetValues(GetType(enuSymbolType)))
    Private txtQuantity As New TextBox
    Private dtpEntryDate As New DateTimePicker
    Private txtEntryPrice As New TextBox
    Private dtpExitDate As New DateTimePicker
    Private txtExitPrice As New TextBox
    Private txtMemo As New TextBox

    Private mbPaperClient As Boolean
    Private mbHistorical As Boolean
    Private moOTUtility As IOTUtility

    Public Sub New()
        AddField(Me, 0, TL("Account:"), txtAccount)
        AddField(Me, 1, TL("Symbol:"), txtSymbol)
        AddField(Me, 2, TL("Country:"), txtCountry)
        AddField(Me, 3, TL("Exchange:"), txtExchange)
        AddField(Me, 4, TL("Symbol type:"), cboSymbolType)
        AddField(Me, 5, TL("Quantity (short < 0):"), txtQuantity)
        AddField(Me, 6, TL("Entry date:"), dtpEntryDate)
        AddField(Me, 7, TL("Entry price:"), txtEntryPrice)
        AddField(Me, 8, TL("Exit date:"), dtpExitDate)
        AddField(Me, 9, TL("Exit price:"), txtExitPrice)
        AddField(Me, 10, TL("Memo:"), txtMemo)
        MakeDialog(Me, TL("Position"), 11)
    End Sub

    ''' <summary>
    ''' True for the paper client, whose positions the user may enter freely.
    ''' </summary>
    Public Property PaperClient() As Boolean
        Get
            Return mbPaperClient
        End Get
        Set(ByVal bValue As Boolean)
            mbPaperClient = bValue
        End Set
    End Property

    ''' <summary>
    ''' Shows the position; the exit fields only for a historical one. An edited position keeps
    ''' its account and instrument.
    ''' </summary>
    Public Sub Initialize(ByVal oPosition As IPosition, ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager, ByVal bHistorical As Boolean, ByVal bEdit As Boolean)
        mbHistorical = bHistorical
        Text = If(bEdit, TL("Edit Position"), TL("New Position"))
        txtAccount.Text = oPosition.AccountName
        txtSymbol.Text = oPosition.Symbol
        txtCountry.Text = oPosition.Country
        txtExchange.Text = oPosition.Exchange
        cboSymbolType.SelectedItem = oPosition.SymbolType
        If cboSymbolType.SelectedIndex < 0 OrElse oPosition.SymbolType = enuSymbolType.Unknown Then cboSymbolType.SelectedItem = enuSymbolType.enuSymbolTypeStock
        txtQuantity.Text = oPosition.AggregateQuantity.ToString()
        dtpEntryDate.Value = If(oPosition.EntryDate <= CDBUtils.CleanDate(Date.MinValue), Today, oPosition.EntryDate)
        txtEntryPrice.Text = oPosition.EntryPrice.ToString()
        dtpExitDate.Value = If(oPosition.ExitDate <= CDBUtils.CleanDate(Date.MinValue), Today, oPosition.ExitDate)
        txtExitPrice.Text = oPosition.ExitPrice.ToString()
        txtMemo.Text = oPosition.Memo
        txtAccount.Enabled = Not bEdit
        txtSymbol.Enabled = Not bEdit AndAlso mbPaperClient
        txtCountry.Enabled = txtSymbol.Enabled
        txtExchange.Enabled = txtSymbol.Enabled
        cboSymbolType.Enabled = txtSymbol.Enabled
        dtpExitDate.Enabled = bHistorical
        txtExitPrice.Enabled = bHistorical
        If Not bEdit Then moOTUtility = oOTUtility
    End Sub

    ''' <summary>
    ''' A new position's symbol typed: the country, exchange and type the profile holds for it,
    ''' which orders take, so that they find the position.
    ''' </summary>
    Private Sub txtSymbol_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtSymbol.TextChanged
        Dim oSymbol As INSSymbol = Nothing
        If moOTUtility Is Nothing OrElse Not moOTUtility.GetSymbolInfo(txtSymbol.Text.Trim().ToUpperInvariant(), "", oSymbol) Then Exit Sub
        txtCountry.Text = oSymbol.Country
        txtExchange.Text = oSymbol.Exchange
        cboSymbolType.SelectedItem = oSymbol.SymbolType
    End Sub

    Public Sub GetValues(ByVal oPosition As IPosition)
        Dim fQuantity As Single = CSng(NumberOf(txtQuantity, 0))

        oPosition.AccountName = txtAccount.Text
        oPosition.Symbol = txtSymbol.Text.Trim().ToUpperInvariant()
        oPosition.Country = txtCountry.Text
        oPosition.Exchange = txtExchange.Text
        oPosition.SymbolType = CType(cboSymbolType.SelectedItem, enuSymbolType)
        If String.IsNullOrEmpty(oPosition.UnderlyerSymbol) Then
            oPosition.UnderlyerSymbol = oPosition.Symbol
            oPosition.UnderlyerCountry = oPosition.Country
            oPosition.UnderlyerExchange = oPosition.Exchange
            oPosition.UnderlyerSymbolType = oPosition.SymbolType
        End If
        oPosition.AggregateQuantity = fQuantity
        oPosition.CloseableQuantity = If(mbHistorical, 0, fQuantity)
        oPosition.EntryDate = dtpEntryDate.Value
        oPosition.EntryPrice = NumberOf(txtEntryPrice, 0)
        oPosition.LastPrice = oPosition.EntryPrice
        If mbHistorical Then
            oPosition.ExitDate = dtpExitDate.Value
            oPosition.ExitPrice = NumberOf(txtExitPrice, 0)
            oPosition.LastPrice = oPosition.ExitPrice
        End If
        oPosition.Memo = txtMemo.Text
    End Sub

End Class
