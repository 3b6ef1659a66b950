''' <summary>
''' The trade plan template editor: the template's name and its plan's conditions, step by step
''' (each an order condition or a stop chosen from the loaded stops, with one order, and the step
''' it leads to; 0 ends the plan). The plan is the long one; the short one is it turned short. OK
''' keeps the edit when the template is valid, and otherwise says why.
''' </summary>
Friend Class frmTemplateEditor
    Inherits Form

    Private Const KIND_ORDERS As String = "Orders"
    ''' <summary>
    ''' The order types offered, in this order, in the Order type list.
    ''' </summary>
    Private Shared ReadOnly matOrderTypes() As IOrder.enuOrderType = {IOrder.enuOrderType.MARKET_ON_OPEN, IOrder.enuOrderType.MARKET_ON_CLOSE, IOrder.enuOrderType.enuMarket, IOrder.enuOrderType.STOP_ON_MARKET, IOrder.enuOrderType.enuLimit}

    Private ReadOnly moManager As CTradePlanManager
    Private ReadOnly moTemplate As ITradePlanTemplate
    ''' <summary>
    ''' A working clone of the template's long plan: Add and Remove edit only this copy, and the
    ''' template sees it only after a valid OK.
    ''' </summary>
    Private ReadOnly moPlan As CTradePlan

    Private txtName As New TextBox
    Private lstConditions As New ListBox
    Private txtStep As New TextBox
    Private cboKind As New ComboBox
    Private txtParams As New TextBox
    Private cboAction As New ComboBox
    Private cboOrderType As New ComboBox
    Private txtQuantity As New TextBox
    Private txtPrice As New TextBox
    Private txtNext As New TextBox
    Private cboEntry As New ComboBox
    Private lblError As New Label
    Private WithEvents cmdAdd As New Button
    Private WithEvents cmdRemove As New Button
    Private WithEvents cmdOK As New Button
    Private WithEvents cmdCancel As New Button

    ''' <summary>The editor on oTemplate (changed by OK); with bEntryType the block's entry sides too.</summary>
    Friend Sub New(ByVal oManager As CTradePlanManager, ByVal oTemplate As ITradePlanTemplate, ByVal bEntryType As Boolean, ByVal nEntryType As ITradePlan.enuEntryType)
        moManager = oManager
        moTemplate = oTemplate
        ' The clone is built against the manager's loaded stops, with no utility object passed.
        moPlan = CType(oTemplate.LongPlan, CTradePlan).Clone(oManager.Stops, Nothing)
        Text = TL("Trade Plan Template")
        ClientSize = New Drawing.Size(560, 420)
        FormBorderStyle = FormBorderStyle.FixedDialog
        Place(Me, New Label, TL("Name:"), 10, 12, 60)
        Place(Me, txtName, oTemplate.TemplateName, 75, 10, 250)
        Place(Me, lstConditions, "", 10, 42, 540, 150)
        Dim asLabels() As String = {TL("Step"), TL("Condition"), TL("Stop parameters"), TL("Action"), TL("Order type"), TL("Quantity %"), TL("Price"), TL("Next step")}
        Dim aoFields() As Control = {txtStep, cboKind, txtParams, cboAction, cboOrderType, txtQuantity, txtPrice, txtNext}
        For nField As Integer = 0 To aoFields.Length - 1
            ' Four fields per row, 135 pixels apart, with each label 20 pixels above its field:
            ' field 5 (Quantity %) sits in column 1 of row 1, label at 145,250 and field at
            ' 145,270.
            Place(Me, New Label, asLabels(nField), 10 + (nField Mod 4) * 135, 200 + (nField \ 4) * 50, 130)
            Place(Me, aoFields(nField), "", 10 + (nField Mod 4) * 135, 220 + (nField \ 4) * 50, 125)
        Next
        ' KIND_ORDERS is always the first choice and every other entry is a key of the manager's
        ' Stops, which is how cmdAdd tells an order condition from a stop.
        cboKind.Items.Add(KIND_ORDERS)
        For Each sStop As String In oManager.Stops.Keys
            cboKind.Items.Add(sStop)
        Next
        cboAction.Items.AddRange({IOrder.enuOrderAction.enuBuy, IOrder.enuOrderAction.enuSell})
        For Each nType As IOrder.enuOrderType In matOrderTypes
            cboOrderType.Items.Add(nType)
        Next
        For Each oCombo As ComboBox In {cboKind, cboAction, cboOrderType, cboEntry}
            oCombo.DropDownStyle = ComboBoxStyle.DropDownList
        Next
        ShowOrderNames(cboAction)
        ShowOrderNames(cboOrderType)
        cboKind.SelectedIndex = 0
        cboAction.SelectedIndex = 0
        cboOrderType.SelectedIndex = 0
        txtStep.Text = "1"
        txtQuantity.Text = "100"
        txtPrice.Text = "0"
        txtNext.Text = "0"
        Place(Me, cmdAdd, TL("Add"), 10, 320, 85)
        Place(Me, cmdRemove, TL("Remove"), 100, 320, 85)
        ' Without bEntryType, cboEntry gets no items and is not placed, so EntryType then converts
        ' a Nothing selection to the enum's zero value.
        If bEntryType Then
            cboEntry.Items.AddRange({ITradePlan.enuEntryType.clEnterLong, ITradePlan.enuEntryType.clEnterShort, ITradePlan.enuEntryType.clEnterBoth, ITradePlan.enuEntryType.OnStandingQueue})
            cboEntry.SelectedItem = nEntryType
            Place(Me, New Label, TL("Enter trades:"), 280, 324, 90)
            Place(Me, cboEntry, "", 375, 320, 175)
        End If
        Place(Me, lblError, "", 10, 355, 540, 30).ForeColor = Drawing.Color.DarkRed
        Place(Me, cmdOK, TL("OK"), 370, 388, 85)
        Place(Me, cmdCancel, TL("Cancel"), 465, 388, 85)
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        ShowConditions()
    End Sub

    Friend ReadOnly Property EntryType() As ITradePlan.enuEntryType
        Get
            Return CType(cboEntry.SelectedItem, ITradePlan.enuEntryType)
        End Get
    End Property

    ''' <summary>The plan's conditions, one line each, in step order.</summary>
    Private Sub ShowConditions()
        lstConditions.Items.Clear()
        For nStep As Integer = 0 To moPlan.Steps.Count - 1
            For Each oCondition As ITradeCondition In moPlan.Steps(nStep).Conditions
                ' NextStep is stored 0-based and shown 1-based; a stored 0 shows as 0, the end of
                ' the plan.
                lstConditions.Items.Add(TL("Step %1: %2: %3, next step %4", nStep + 1, oCondition.ConditionSummary, oCondition.OrdersSummary(False, 0, Nothing, 0, True), If(oCondition.NextStep > 0, oCondition.NextStep + 1, 0)))
            Next
        Next
    End Sub

    ''' <summary>
    ''' A condition as the fields give it goes into its step (the steps before it are made when
    ''' missing): its stop (with the parameters given, comma separated) or its orders, and an order.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAdd.Click
        ' A step of 0, negative or non-numeric text becomes step 1 (index 0); "3" gives index 2.
        Dim nStep As Integer = Math.Max(1, CInt(Val(txtStep.Text))) - 1
        Dim nNext As Integer = CInt(Val(txtNext.Text))
        ' A next step of 3 is stored as index 2; 0 and 1 both store 0, which ShowConditions shows
        ' as the end of the plan.
        Dim oCondition As New CTradeCondition With {.NextStep = If(nNext > 1, nNext - 1, 0)}
        If cboKind.Text <> KIND_ORDERS Then
            oCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual
            oCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop
            ' A fresh instance of the chosen stop's type, so each condition gets its own stop and
            ' the loaded one is left unchanged; the type needs a parameterless constructor.
            Dim oStop As CStopBase = CType(Activator.CreateInstance(moManager.Stops(cboKind.Text).GetType), CStopBase)
            Dim asParams() As String = txtParams.Text.Split(","c)
            ' Values beyond the stop's NumParameters are dropped and blank ones are skipped, so
            ' "2,,5" sets parameters 0 and 2 and leaves parameter 1 at its default.
            For nParam As Integer = 0 To Math.Min(asParams.Length, oStop.NumParameters) - 1
                If asParams(nParam).Trim.Length > 0 Then oStop.ParameterValue(nParam) = CSng(Val(asParams(nParam)))
            Next
            oCondition.Stop = oStop
        End If
        Dim oOrder As New CTradePlanOrder With {.OrderAction = CType(cboAction.SelectedItem, IOrder.enuOrderAction), .OrderType = CType(cboOrderType.SelectedItem, IOrder.enuOrderType), .QuantityPercent = CSng(Val(txtQuantity.Text))}
        ' The Price field is a limit offset for limit order types and a stop offset for every
        ' other type.
        If COrderUtils.IsLimitOrder(oOrder.OrderType) Then oOrder.LimitOffset = Val(txtPrice.Text) Else oOrder.StopOffset = Val(txtPrice.Text)
        oCondition.Orders.Add(oOrder)
        ' Missing steps are padded with empty ones: with one step and a condition for step 3, two
        ' steps are added and step 2 stays empty, which step validation rejects when OK is
        ' pressed.
        Do While moPlan.Steps.Count <= nStep
            moPlan.Steps.Add(New CTradeStep)
        Loop
        moPlan.Steps(nStep).Conditions.Add(oCondition)
        ShowConditions()
    End Sub

    ''' <summary>The selected condition goes; a last step left without any goes with it.</summary>
    Private Sub cmdRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRemove.Click
        ' The list index counts conditions across all steps in ShowConditions' order, so it has to
        ' be mapped back to a step and a position within it.
        Dim nIndex As Integer = lstConditions.SelectedIndex
        If nIndex < 0 Then Exit Sub
        For Each oStep As ITradeStep In moPlan.Steps
            ' With steps of 2 and 3 conditions and index 3, the first step is skipped (3 - 2 = 1)
            ' and the second step loses its condition at position 1.
            If nIndex < oStep.Conditions.Count Then
                oStep.Conditions.RemoveAt(nIndex)
                Exit For
            End If
            nIndex -= oStep.Conditions.Count
        Next
        ' Only empty steps at the end are dropped; a step emptied in the middle stays and fails
        ' validation at OK.
        Do While moPlan.Steps.Count > 0 AndAlso moPlan.Steps(moPlan.Steps.Count - 1).Conditions.Count = 0
            moPlan.Steps.RemoveAt(moPlan.Steps.Count - 1)
        Loop
        ShowConditions()
    End Sub

    ''' <summary>The template takes the name and the plan (and the plan turned short) when they are valid.</summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' Edits go onto a clone first, so when validation fails the template keeps its earlier
        ' name and plans.
        Dim oEdited As ITradePlanTemplate = CType(moManager, ITradePlanManager).CloneTemplate(moTemplate)
        Dim nError As ITradePlan.enuValidationError
        Dim sError As String = ""
        oEdited.TemplateName = txtName.Text.Trim
        ' With CopyLong True, ValidateForStrategies checks only the long plan, and the short plan
        ' is always derived from it here.
        oEdited.CopyLong = True
        oEdited.LongPlan = moPlan
        ' The short plan is the manager's clone of the edited plan, then turned to sell short.
        oEdited.ShortPlan = CType(moManager, ITradePlanManager).CloneTradePlan(moPlan)
        oEdited.ShortPlan.SetPlanDirection(IOrder.enuOrderAction.enuSellShort)
        If Not oEdited.ValidateForStrategies(nError, sError) Then
            lblError.Text = sError
            Exit Sub
        End If
        moTemplate.TemplateName = oEdited.TemplateName
        moTemplate.CopyLong = True
        ' The template takes the edited plan objects themselves, moPlan included, not further
        ' copies.
        moTemplate.LongPlan = oEdited.LongPlan
        moTemplate.ShortPlan = oEdited.ShortPlan
        ' Setting DialogResult closes the dialog when it is shown modally, and the caller sees OK.
        DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

End Class
