''' <summary>
''' View > Trade Throttle: the plans applied to the client's positions, account by account, with
''' each position's quantity; Close Plan closes the selected plan's position (and takes the plan
''' off), Close All all of them.
''' </summary>
Friend Class frmTradeThrottle
    Inherits Form

    ''' <summary>
    ''' The concrete manager is held because the window reads Plans and PositionQuantity and calls
    ''' ClosePlan, which this class reaches only through it.
    ''' </summary>
    Private ReadOnly moManager As CTradePlanManager
    Private lvwPlans As New ListView
    Private lblError As New Label
    Private WithEvents cmdClosePlan As New Button
    Private WithEvents cmdCloseAll As New Button

    Friend Sub New(ByVal oManager As CTradePlanManager)
        moManager = oManager
        Text = TL("Trade Throttle")
        ClientSize = New Drawing.Size(470, 250)
        Place(Me, lvwPlans, "", 10, 10, 450, 170)
        lvwPlans.View = View.Details
        lvwPlans.FullRowSelect = True
        ' Five columns of 88 pixels each; their order must match the order of the sub-item texts
        ' that ShowPlans builds for each row.
        For Each sColumn As String In {TL("Account"), TL("Symbol"), TL("Side"), TL("Quantity"), TL("Step")}
            lvwPlans.Columns.Add(sColumn, 88)
        Next
        Place(Me, cmdClosePlan, TL("Close Plan"), 10, 188, 95)
        Place(Me, cmdCloseAll, TL("Close All"), 110, 188, 95)
        Place(Me, lblError, "", 10, 220, 450, 24).ForeColor = Drawing.Color.DarkRed
        ShowPlans()
    End Sub

    ''' <summary>
    ''' Rebuilds every row from the manager's current plans; it is Friend so other code can refresh
    ''' the window, since the close buttons do not call it themselves.
    ''' </summary>
    Friend Sub ShowPlans()
        lvwPlans.Items.Clear()
        For Each oApplied As CAppliedPlan In moManager.Plans
            ' The row's Tag keeps the applied plan so Close Plan gets the object back; the step is
            ' shown counting from one, so a CurrentStep of 0 shows as "1".
            lvwPlans.Items.Add(New ListViewItem({oApplied.AccountName, oApplied.Symbol, If(oApplied.Plan.LongSide, TL("Long"), TL("Short")), CStr(moManager.PositionQuantity(oApplied)), CStr(oApplied.Plan.CurrentStep + 1)}) With {.Tag = oApplied})
        Next
    End Sub

    Private Sub cmdClosePlan_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClosePlan.Click
        Dim sError As String = ""
        If lvwPlans.SelectedItems.Count = 0 Then Exit Sub
        ' Only the first selected row is closed; on failure the manager's reason goes to the
        ' label, and on success the label is left as it was.
        If Not moManager.ClosePlan(CType(lvwPlans.SelectedItems(0).Tag, CAppliedPlan), sError) Then lblError.Text = sError
    End Sub

    Private Sub cmdCloseAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCloseAll.Click
        Dim sError As String = ""
        ' Close All goes through the ITradePlanManager interface rather than the concrete manager,
        ' and shows its reason only when it returns False.
        If Not CType(moManager, ITradePlanManager).CloseAllTradePlans(sError) Then lblError.Text = sError
    End Sub

End Class
