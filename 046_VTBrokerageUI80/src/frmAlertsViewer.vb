''' <summary>
''' The list of alerts: symbol, limit, direction, period and status. The buttons ask the alert
''' manager to add, edit or delete an alert, and a double click asks it to chart the symbol.
''' </summary>
Public Class frmAlertsViewer
    Inherits Form

    ''' <summary>
    ''' The viewer never changes an alert itself. Add, edit, delete and chart requests go out as
    ''' these events, and the list changes only when the handler calls AddAlert, UpdateAlert or
    ''' RemoveAlert.
    ''' </summary>
    Public Event OnAddAlert()
    Public Event OnEditAlert(ByVal nAlertID As Integer)
    Public Event OnDeleteAlert(ByVal nAlertID As Integer)
    Public Event OnReplaceChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Private WithEvents lvwAlerts As New ListView
    Private WithEvents cmdAdd As New Button
    Private WithEvents cmdEdit As New Button
    Private WithEvents cmdDelete As New Button
    ''' <summary>
    ''' This flag is set only by Shutdown. While it is False, OnFormClosing turns a user's close
    ''' into Hide, so the list and its items survive between showings.
    ''' </summary>
    Private mbShutdown As Boolean

    Public Sub New()
        lvwAlerts.View = View.Details
        lvwAlerts.FullRowSelect = True
        lvwAlerts.MultiSelect = False
        lvwAlerts.SetBounds(10, 10, 500, 250)
        For Each sColumn As String In New String() {TL("Symbol"), TL("Limit"), TL("Direction"), TL("Period"), TL("Status")}
            lvwAlerts.Columns.Add(sColumn, 95)
        Next
        cmdAdd.Text = TL("Add")
        cmdAdd.SetBounds(250, 270, 80, 26)
        cmdEdit.Text = TL("Edit")
        cmdEdit.SetBounds(340, 270, 80, 26)
        cmdDelete.Text = TL("Delete")
        cmdDelete.SetBounds(430, 270, 80, 26)
        Controls.AddRange(New Control() {lvwAlerts, cmdAdd, cmdEdit, cmdDelete})
        ClientSize = New Size(520, 306)
        Text = TL("Alerts")
    End Sub

    Public Sub AddAlert(ByVal oAlert As IAlert)
        Dim oItem As New ListViewItem

        ' The Tag holds the alert that ShowAlert reads back when it fills the columns. The Name
        ' holds the ID as text, and that is the key Items.Find and RemoveByKey look up.
        oItem.Tag = oAlert
        oItem.Name = oAlert.AlertID.ToString()
        lvwAlerts.Items.Add(oItem)
        ShowAlert(oItem)
    End Sub

    Public Sub UpdateAlert(ByVal oAlert As IAlert)
        ' Find with False searches only the list's own items. An alert not listed yet is added, so
        ' UpdateAlert also serves for alerts this window has not seen.
        Dim aoItems() As ListViewItem = lvwAlerts.Items.Find(oAlert.AlertID.ToString(), False)

        If aoItems.Length = 0 Then
            AddAlert(oAlert)
        Else
            aoItems(0).Tag = oAlert
            ShowAlert(aoItems(0))
        End If
    End Sub

    Public Sub RemoveAlert(ByVal nAlertID As Integer)
        ' RemoveByKey drops the first item whose Name equals the ID. An ID that is not listed
        ' removes nothing and raises no error.
        lvwAlerts.Items.RemoveByKey(nAlertID.ToString())
    End Sub

    ''' <summary>
    ''' Closes the window for good; until then closing only hides it.
    ''' </summary>
    Public Sub Shutdown()
        mbShutdown = True
        Close()
    End Sub

    Private Sub ShowAlert(ByVal oItem As ListViewItem)
        Dim oAlert As IAlert = CType(oItem.Tag, IAlert)

        ' Clearing first lets a re-shown item get its columns rebuilt instead of a second set
        ' appended. Setting Text afterwards restores the first column.
        oItem.SubItems.Clear()
        oItem.Text = oAlert.Symbol
        oItem.SubItems.Add(oAlert.Limit.ToString())
        oItem.SubItems.Add(If(oAlert.DirectionBelow, TL("Below"), TL("Above")))
        ' The compression comes first, then the periodicity's enum name with its enuPeriod prefix
        ' removed.
        oItem.SubItems.Add(oAlert.Compression & " " & oAlert.Periodicity.ToString().Replace("enuPeriod", ""))
        ' The status enum's name is shown with its Alert_ prefix removed.
        oItem.SubItems.Add(oAlert.Status.ToString().Replace("Alert_", ""))
    End Sub

    Private Function SelectedAlert() As IAlert
        If lvwAlerts.SelectedItems.Count = 0 Then Return Nothing
        Return CType(lvwAlerts.SelectedItems(0).Tag, IAlert)
    End Function

    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAdd.Click
        RaiseEvent OnAddAlert()
    End Sub

    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEdit.Click
        If SelectedAlert() IsNot Nothing Then RaiseEvent OnEditAlert(SelectedAlert().AlertID)
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        If SelectedAlert() IsNot Nothing Then RaiseEvent OnDeleteAlert(SelectedAlert().AlertID)
    End Sub

    Private Sub lvwAlerts_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lvwAlerts.DoubleClick
        Dim oAlert As IAlert = SelectedAlert()
        If oAlert IsNot Nothing Then RaiseEvent OnReplaceChart(oAlert.Symbol, oAlert.Country, oAlert.Exchange, oAlert.SymbolType, oAlert.Periodicity, oAlert.Compression)
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' Only a user's close is turned into hiding. Closes for other reasons, and any close after
        ' Shutdown, go through. The base call still runs, so Closing handlers see Cancel already
        ' set.
        If Not mbShutdown AndAlso e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
        MyBase.OnFormClosing(e)
    End Sub

End Class
