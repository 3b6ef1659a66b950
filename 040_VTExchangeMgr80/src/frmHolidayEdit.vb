''' <summary>
''' Edit > Holiday Edit: pick an exchange, see its holidays (date and description); Add puts the
''' date and description below the list in, Delete takes the selected ones out. OK keeps the changes
''' (the manager saves them).
''' </summary>
Friend Class frmHolidayEdit
    Inherits Form

    ''' <summary>
    ''' Its exchanges fill the combo, and holidays are read and changed on the exchange picked
    ''' there.
    ''' </summary>
    Private ReadOnly moMgr As CExchangeMgr

    Friend WithEvents cboExchange As New ComboBox
    Friend lvwHolidays As New ListView
    Friend dtpDate As New DateTimePicker
    Friend txtDescription As New TextBox
    Friend WithEvents cmdAdd As New Button
    Friend WithEvents cmdDelete As New Button
    Friend cmdOK As New Button
    Friend cmdCancel As New Button

    Friend Sub New(ByVal oMgr As CExchangeMgr)
        moMgr = oMgr
        InitializeComponent()
        For Each oExchange As CExchange In moMgr.Exchanges
            cboExchange.Items.Add(oExchange)
        Next
        ' Selecting the first exchange fires SelectedIndexChanged, which fills the holiday list;
        ' with no exchanges, Add stays disabled.
        If cboExchange.Items.Count > 0 Then cboExchange.SelectedIndex = 0
        cmdAdd.Enabled = cboExchange.Items.Count > 0
    End Sub

    Private Sub InitializeComponent()
        Text = TL("Holiday Edit")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(400, 340)

        Dim lblExchange As New Label
        lblExchange.Text = TL("Exchange:")
        lblExchange.SetBounds(10, 13, 70, 20)
        cboExchange.Name = "cboExchange"
        cboExchange.DropDownStyle = ComboBoxStyle.DropDownList
        cboExchange.SetBounds(85, 10, 305, 22)

        lvwHolidays.Name = "lvwHolidays"
        lvwHolidays.View = View.Details
        lvwHolidays.FullRowSelect = True
        lvwHolidays.HideSelection = False
        lvwHolidays.Columns.Add(TL("Date"), 110)
        lvwHolidays.Columns.Add(TL("Description"), 190)
        lvwHolidays.SetBounds(10, 40, 380, 200)

        dtpDate.Name = "dtpDate"
        dtpDate.Format = DateTimePickerFormat.Short
        dtpDate.SetBounds(10, 250, 110, 22)
        txtDescription.Name = "txtDescription"
        txtDescription.SetBounds(130, 250, 180, 22)
        cmdAdd.Text = TL("&Add")
        cmdAdd.SetBounds(320, 248, 70, 26)
        cmdDelete.Text = TL("&Delete")
        cmdDelete.SetBounds(10, 300, 70, 28)
        cmdOK.Text = TL("OK")
        cmdOK.SetBounds(230, 300, 75, 28)
        cmdOK.DialogResult = DialogResult.OK
        cmdCancel.Text = TL("Cancel")
        cmdCancel.SetBounds(315, 300, 75, 28)
        cmdCancel.DialogResult = DialogResult.Cancel

        Controls.AddRange(New Control() {lblExchange, cboExchange, lvwHolidays, dtpDate, txtDescription, cmdAdd, cmdDelete, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    Private ReadOnly Property SelectedExchange() As CExchange
        Get
            Return CType(cboExchange.SelectedItem, CExchange)
        End Get
    End Property

    ''' <summary>
    ''' The list is rebuilt from the picked exchange's Holidays and stays empty when none is picked.
    ''' </summary>
    Private Sub FillHolidays()
        lvwHolidays.Items.Clear()
        If SelectedExchange Is Nothing Then Exit Sub
        For Each oHoliday As KeyValuePair(Of Date, String) In SelectedExchange.Holidays
            Dim oItem As ListViewItem = lvwHolidays.Items.Add(oHoliday.Key.ToShortDateString)
            oItem.SubItems.Add(oHoliday.Value)
            ' Keeping the Date key in Tag lets Delete remove the exact key instead of parsing the
            ' shown short date.
            oItem.Tag = oHoliday.Key
        Next
    End Sub

    Private Sub cboExchange_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboExchange.SelectedIndexChanged
        FillHolidays()
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAdd.Click
        If SelectedExchange Is Nothing Then Exit Sub
        ' The list is refilled so that the added holiday shows.
        SelectedExchange.AddHoliday(dtpDate.Value, txtDescription.Text)
        FillHolidays()
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        If SelectedExchange Is Nothing Then Exit Sub
        ' Only the exchange's holidays change in this loop; the list is refilled once afterwards.
        For Each oItem As ListViewItem In lvwHolidays.SelectedItems
            SelectedExchange.RemoveHoliday(CDate(oItem.Tag))
        Next
        FillHolidays()
    End Sub

End Class
