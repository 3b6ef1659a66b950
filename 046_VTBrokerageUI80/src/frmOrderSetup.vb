''' <summary>
''' A new or edited order: instrument, action, type, quantity, prices, time in force and route.
''' The types, actions, times in force and routes offered are those the broker supports for the
''' symbol type (its order support); an edited order keeps its instrument and action.
''' </summary>
Public Class frmOrderSetup
    Inherits Form

    Private WithEvents txtSymbol As New TextBox
    Private txtCountry As New TextBox
    Private txtExchange As New TextBox
    ''' <summary>
    ''' This combo raises events because changing the symbol type refills the order types the broker
    ''' supports for it.
    ''' </summary>
    Private WithEvents cboSymbolType As ComboBox = EnumCombo([Enum].GetValues(GetType(enuSymbolType)))
    ''' <summary>
    ''' This combo raises events only so that Enum_Format can name its actions.
    ''' </summary>
    Private WithEvents cboAction As New ComboBox
    Private WithEvents cboOrderType As New ComboBox
    Private txtQuantity As New TextBox
    Private txtLimitPrice As New TextBox
    Private txtStopPrice As New TextBox
    Private txtTrailOffset As New TextBox
    Private WithEvents cboTIF As New ComboBox
    Private cboRoute As New ComboBox

    ''' <summary>
    ''' This holds the broker's order support. Without it, the order-type, action, time-in-force and
    ''' route lists stay empty, and GetValues then leaves those fields of the order unchanged.
    ''' </summary>
    Private moOrderSupport As IOrderSupport

    Public Sub New()
        cboAction.DropDownStyle = ComboBoxStyle.DropDownList
        cboOrderType.DropDownStyle = ComboBoxStyle.DropDownList
        cboTIF.DropDownStyle = ComboBoxStyle.DropDownList
        cboRoute.DropDownStyle = ComboBoxStyle.DropDownList
        AddField(Me, 0, TL("Symbol:"), txtSymbol)
        AddField(Me, 1, TL("Country:"), txtCountry)
        AddField(Me, 2, TL("Exchange:"), txtExchange)
        AddField(Me, 3, TL("Symbol type:"), cboSymbolType)
        AddField(Me, 4, TL("Action:"), cboAction)
        AddField(Me, 5, TL("Order type:"), cboOrderType)
        AddField(Me, 6, TL("Quantity:"), txtQuantity)
        AddField(Me, 7, TL("Limit price:"), txtLimitPrice)
        AddField(Me, 8, TL("Stop price:"), txtStopPrice)
        AddField(Me, 9, TL("Trail offset:"), txtTrailOffset)
        AddField(Me, 10, TL("Time in force:"), cboTIF)
        AddField(Me, 11, TL("Route:"), cboRoute)
        MakeDialog(Me, TL("Order"), 12)
    End Sub

    ''' <summary>
    ''' Shows the order. bEdit keeps its instrument and action; bClosing (closing a position)
    ''' also keeps its quantity; bNew proposes the default quantity for an empty order.
    ''' </summary>
    Public Sub Initialize(ByVal oOrder As IOrder, ByVal oOrderSupport As IOrderSupport, ByVal bEdit As Boolean, ByVal bClosing As Boolean, ByVal bNew As Boolean)
        ' This must be set before FillOrderTypes and FillSupport run, because both read it.
        moOrderSupport = oOrderSupport
        Text = If(bEdit, TL("Edit Order"), TL("New Order"))

        txtSymbol.Text = oOrder.Symbol
        txtCountry.Text = oOrder.Country
        txtExchange.Text = oOrder.Exchange
        cboSymbolType.SelectedItem = oOrder.SymbolType
        If cboSymbolType.SelectedIndex < 0 OrElse oOrder.SymbolType = enuSymbolType.Unknown Then cboSymbolType.SelectedItem = enuSymbolType.enuSymbolTypeStock
        FillOrderTypes()
        ' The order matters here: the types are filled first, then the order's type is selected,
        ' then FillSupport fills the actions, times in force and routes of that final type, so the
        ' order's own values can be found in them.
        SelectItem(cboOrderType, oOrder.OrderType)
        FillSupport()
        SelectItem(cboAction, oOrder.OrderAction)
        SelectItem(cboTIF, oOrder.TimeInForce)
        SelectItem(cboRoute, oOrder.Route)
        ' When the order's route is not offered, the broker's default route is selected if it is
        ' in the list; otherwise FillSupport's choice of the first route stays.
        If cboRoute.SelectedIndex < 0 AndAlso oOrderSupport IsNot Nothing Then SelectItem(cboRoute, oOrderSupport.DefaultRoute)

        ' The default quantity is proposed only for a new order with quantity 0; an edited order
        ' with quantity 0 keeps showing 0.
        txtQuantity.Text = If(bNew AndAlso oOrder.Quantity = 0, COrderUtils.DefaultQuantity, oOrder.Quantity).ToString()
        txtLimitPrice.Text = oOrder.LimitPrice.ToString()
        txtStopPrice.Text = oOrder.StopPrice.ToString()
        txtTrailOffset.Text = oOrder.TrailOffset.ToString()

        txtSymbol.Enabled = Not bEdit
        txtCountry.Enabled = Not bEdit
        txtExchange.Enabled = Not bEdit
        cboSymbolType.Enabled = Not bEdit
        cboAction.Enabled = Not bEdit
        ' When closing a position, the quantity is locked so the order closes exactly the amount
        ' given.
        txtQuantity.Enabled = Not bClosing
    End Sub

    Public Sub GetValues(ByVal oOrder As IOrder)
        oOrder.Symbol = txtSymbol.Text.Trim().ToUpperInvariant()
        oOrder.Country = txtCountry.Text
        oOrder.Exchange = txtExchange.Text
        oOrder.SymbolType = CType(cboSymbolType.SelectedItem, enuSymbolType)
        ' A list with no item leaves the order's existing value in place rather than writing a
        ' default.
        If cboAction.SelectedItem IsNot Nothing Then oOrder.OrderAction = CType(cboAction.SelectedItem, IOrder.enuOrderAction)
        If cboOrderType.SelectedItem IsNot Nothing Then oOrder.OrderType = CType(cboOrderType.SelectedItem, IOrder.enuOrderType)
        If cboTIF.SelectedItem IsNot Nothing Then oOrder.TimeInForce = CType(cboTIF.SelectedItem, IOrder.enuTimeInForce)
        If cboRoute.SelectedItem IsNot Nothing Then oOrder.Route = CStr(cboRoute.SelectedItem)
        oOrder.Quantity = CSng(NumberOf(txtQuantity, 0))
        ' The remaining quantity is recomputed from the filled amount; for example, a quantity of
        ' 100 with 30 filled leaves 70.
        oOrder.QuantityRemaining = oOrder.Quantity - oOrder.QuantityFilled
        oOrder.LimitPrice = NumberOf(txtLimitPrice, 0)
        oOrder.StopPrice = NumberOf(txtStopPrice, 0)
        oOrder.TrailOffset = NumberOf(txtTrailOffset, 0)
    End Sub

    Private Sub cboSymbolType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboSymbolType.SelectedIndexChanged
        FillOrderTypes()
    End Sub

    Private Sub cboOrderType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboOrderType.SelectedIndexChanged
        FillSupport()
    End Sub

    ''' <summary>
    ''' Order types, actions and times in force are shown by their names in the order helpers.
    ''' </summary>
    Private Sub Enum_Format(ByVal sender As Object, ByVal e As ListControlConvertEventArgs) Handles cboOrderType.Format, cboAction.Format, cboTIF.Format
        ' This runs when each item is displayed and replaces the raw enum name with the order
        ' helpers' text; routes are plain strings and are not handled here.
        If TypeOf e.ListItem Is IOrder.enuOrderType Then
            e.Value = COrderUtils.OrderTypeToString(CType(e.ListItem, IOrder.enuOrderType))
        ElseIf TypeOf e.ListItem Is IOrder.enuOrderAction Then
            e.Value = COrderUtils.OrderActionToString(CType(e.ListItem, IOrder.enuOrderAction))
        ElseIf TypeOf e.ListItem Is IOrder.enuTimeInForce Then
            e.Value = COrderUtils.OrderTIFToString(CType(e.ListItem, IOrder.enuTimeInForce))
        End If
    End Sub

    Private Sub FillOrderTypes()
        Dim anTypes() As IOrder.enuOrderType = Nothing
        ' The current type is kept before the list is cleared so it can be reselected if the new
        ' symbol type still supports it.
        Dim oSelected As Object = cboOrderType.SelectedItem

        cboOrderType.Items.Clear()
        ' With no support object or no symbol type, the list stays empty, which also leaves
        ' FillSupport with nothing to fill.
        If moOrderSupport Is Nothing OrElse cboSymbolType.SelectedItem Is Nothing Then Exit Sub
        ' GetOrderTypes returns a count and fills anTypes; only a count above zero adds items.
        If moOrderSupport.GetOrderTypes(CType(cboSymbolType.SelectedItem, enuSymbolType), anTypes) > 0 Then
            For Each nType As IOrder.enuOrderType In anTypes
                cboOrderType.Items.Add(nType)
            Next
        End If
        SelectItem(cboOrderType, oSelected)
        ' When the previous type is not offered, the first supported type is selected.
        If cboOrderType.SelectedIndex < 0 AndAlso cboOrderType.Items.Count > 0 Then cboOrderType.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The actions, times in force and routes of the chosen order type.
    ''' </summary>
    Private Sub FillSupport()
        Dim anActions() As IOrder.enuOrderAction = Nothing
        Dim asRoutes() As String = Nothing
        Dim anTIFs() As IOrder.enuTimeInForce = Nothing
        Dim bTimeTrigger As Boolean
        Dim oAction As Object = cboAction.SelectedItem
        Dim oTIF As Object = cboTIF.SelectedItem
        ' The current selections are kept so that each one survives the refill when the new order
        ' type still offers it.
        Dim oRoute As Object = cboRoute.SelectedItem

        cboAction.Items.Clear()
        cboTIF.Items.Clear()
        cboRoute.Items.Clear()
        If moOrderSupport Is Nothing OrElse cboOrderType.SelectedItem Is Nothing Then Exit Sub
        ' One call returns the actions, routes and times in force for this symbol type and order
        ' type through its arguments; bTimeTrigger is not used further.
        moOrderSupport.GetOrderTypeSupport(CType(cboSymbolType.SelectedItem, enuSymbolType), CType(cboOrderType.SelectedItem, IOrder.enuOrderType), anActions, asRoutes, anTIFs, bTimeTrigger)
        If anActions IsNot Nothing Then
            For Each nAction As IOrder.enuOrderAction In anActions
                cboAction.Items.Add(nAction)
            Next
        End If
        If anTIFs IsNot Nothing Then
            For Each nTIF As IOrder.enuTimeInForce In anTIFs
                cboTIF.Items.Add(nTIF)
            Next
        End If
        If asRoutes IsNot Nothing Then cboRoute.Items.AddRange(asRoutes)
        SelectItem(cboAction, oAction)
        SelectItem(cboTIF, oTIF)
        SelectItem(cboRoute, oRoute)
        For Each oCombo As ComboBox In New ComboBox() {cboAction, cboTIF, cboRoute}
            ' Any list whose earlier value was not kept falls back to its first item, so a
            ' non-empty list always has a selection.
            If oCombo.SelectedIndex < 0 AndAlso oCombo.Items.Count > 0 Then oCombo.SelectedIndex = 0
        Next
    End Sub

    Private Shared Sub SelectItem(ByVal oCombo As ComboBox, ByVal oValue As Object)
        ' Contains compares by value, so a boxed enum or route string matches an equal item; a
        ' value that is Nothing or not listed leaves the selection untouched.
        If oValue IsNot Nothing AndAlso oCombo.Items.Contains(oValue) Then oCombo.SelectedItem = oValue
    End Sub

End Class
