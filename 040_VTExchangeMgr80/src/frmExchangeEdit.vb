''' <summary>
''' Edit > Exchange Edit: the list of exchanges on the left; the selected one's name, description,
''' country, session open and close and trading days on the right. New adds an exchange, Delete
''' removes the selected one; OK keeps the changes (the manager saves them).
''' </summary>
Friend Class frmExchangeEdit
    Inherits Form

    ''' <summary>
    ''' Every edit reaches the manager through Rename, Add and Remove, and the list is rebuilt from
    ''' its Exchanges each time.
    ''' </summary>
    Private ReadOnly moMgr As CExchangeMgr
    ''' <summary>
    ''' The exchange that the right side shows and that ApplyExchange writes into; it is Nothing
    ''' when nothing is selected.
    ''' </summary>
    Private moShown As CExchange
    ''' <summary>
    ''' It is also set when a refused apply puts the old selection back, so the selection handler
    ''' ignores that change too.
    ''' </summary>
    Private mbFilling As Boolean

    Friend WithEvents lstExchanges As New ListBox
    Friend txtName As New TextBox
    Friend txtDescription As New TextBox
    Friend txtCountry As New TextBox
    Friend dtpOpen As New DateTimePicker
    Friend dtpClose As New DateTimePicker
    ''' <summary>
    ''' Index 0 to 6 is cast to DayOfWeek, where Sunday is 0, and AbbreviatedDayNames also starts on
    ''' Sunday, so box 0 is Sunday's.
    ''' </summary>
    Friend achkDays(6) As CheckBox
    Friend WithEvents cmdNew As New Button
    Friend WithEvents cmdDelete As New Button
    Friend WithEvents cmdOK As New Button
    Friend cmdCancel As New Button

    Friend Sub New(ByVal oMgr As CExchangeMgr)
        moMgr = oMgr
        InitializeComponent()
        FillList(Nothing)
    End Sub

    Private Sub InitializeComponent()
        Dim nY As Integer

        Text = TL("Exchange Edit")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(470, 300)

        lstExchanges.SetBounds(10, 10, 150, 240)
        lstExchanges.Name = "lstExchanges"
        Controls.Add(lstExchanges)

        nY = 10
        AddField(TL("Name:"), txtName, "txtName", nY)
        AddField(TL("Description:"), txtDescription, "txtDescription", nY)
        AddField(TL("Country:"), txtCountry, "txtCountry", nY)
        For Each oPicker As DateTimePicker In New DateTimePicker() {dtpOpen, dtpClose}
            oPicker.Format = DateTimePickerFormat.Custom
            oPicker.CustomFormat = "HH:mm"
            oPicker.ShowUpDown = True
        Next
        AddField(TL("Session open:"), dtpOpen, "dtpOpen", nY)
        AddField(TL("Session close:"), dtpClose, "dtpClose", nY)

        Dim lblDays As New Label
        lblDays.Text = TL("Trading days:")
        lblDays.SetBounds(170, nY + 3, 100, 20)
        Controls.Add(lblDays)
        For nDay As Integer = 0 To 6
            achkDays(nDay) = New CheckBox
            achkDays(nDay).Name = "chkDay" & nDay
            achkDays(nDay).Text = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.AbbreviatedDayNames(nDay)
            achkDays(nDay).SetBounds(170 + (nDay Mod 4) * 72, nY + 24 + (nDay \ 4) * 24, 70, 22)
            Controls.Add(achkDays(nDay))
        Next

        cmdNew.Text = TL("&New")
        cmdNew.SetBounds(10, 260, 70, 28)
        cmdDelete.Text = TL("&Delete")
        cmdDelete.SetBounds(90, 260, 70, 28)
        cmdOK.Text = TL("OK")
        cmdOK.SetBounds(300, 260, 75, 28)
        cmdCancel.Text = TL("Cancel")
        cmdCancel.SetBounds(385, 260, 75, 28)
        cmdCancel.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {cmdNew, cmdDelete, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    ''' <summary>
    ''' nY is ByRef and grows by 30 for each row, so starting from 10 the five fields sit at 10, 40,
    ''' 70, 100 and 130, and the trading days start at 160.
    ''' </summary>
    Private Sub AddField(ByVal sCaption As String, ByVal oControl As Control, ByVal sName As String, ByRef nY As Integer)
        Dim lblCaption As New Label
        lblCaption.Text = sCaption
        lblCaption.SetBounds(170, nY + 3, 100, 20)
        oControl.Name = sName
        oControl.SetBounds(275, nY, 185, 22)
        Controls.Add(lblCaption)
        Controls.Add(oControl)
        nY += 30
    End Sub

    Private Sub FillList(ByVal oSelect As CExchange)
        ' The list's own selection changes while it is refilled are not the user's.
        mbFilling = True
        lstExchanges.Items.Clear()
        For Each oExchange As CExchange In moMgr.Exchanges
            lstExchanges.Items.Add(oExchange)
        Next
        If oSelect IsNot Nothing Then
            lstExchanges.SelectedItem = oSelect
        ElseIf lstExchanges.Items.Count > 0 Then
            lstExchanges.SelectedIndex = 0
        End If
        mbFilling = False
        ShowExchange(CType(lstExchanges.SelectedItem, CExchange))
    End Sub

    ''' <summary>
    ''' With Nothing, the fields keep their last text but are disabled.
    ''' </summary>
    Private Sub ShowExchange(ByVal oExchange As CExchange)
        moShown = oExchange
        For Each oControl As Control In Controls
            If Not oControl Is lstExchanges AndAlso TypeOf oControl IsNot Button AndAlso TypeOf oControl IsNot Label Then oControl.Enabled = oExchange IsNot Nothing
        Next
        cmdDelete.Enabled = oExchange IsNot Nothing
        If oExchange Is Nothing Then Exit Sub
        txtName.Text = oExchange.Name
        txtDescription.Text = oExchange.Description
        txtCountry.Text = oExchange.Country
        ' The picker needs a full date, so the session time is added to today; a session open of
        ' 9:30 shows as 09:30.
        dtpOpen.Value = Today.Add(oExchange.SessionOpen)
        dtpClose.Value = Today.Add(oExchange.SessionClose)
        For nDay As Integer = 0 To 6
            achkDays(nDay).Checked = oExchange.TradesOn(CType(nDay, DayOfWeek))
        Next
    End Sub

    ''' <summary>
    ''' Puts the fields into the exchange shown; False (and a message) when its new name is empty or
    ''' another exchange's.
    ''' </summary>
    Private Function ApplyExchange() As Boolean
        ' Having nothing shown counts as success, so New and OK go on.
        If moShown Is Nothing Then Return True
        ' When the manager refuses the name, no other field is written, and the exchange keeps its
        ' old values.
        If Not moMgr.Rename(moShown.Name, txtName.Text) Then
            MsgBox(TL("The exchange needs a name that no other exchange has."), MsgBoxStyle.Exclamation)
            txtName.Focus()
            Return False
        End If
        moShown.Description = txtDescription.Text
        moShown.Country = txtCountry.Text
        ' Only hour and minute are kept, so a picker showing 16:00 becomes a TimeSpan of 16:00:00.
        moShown.SessionOpen = New TimeSpan(dtpOpen.Value.Hour, dtpOpen.Value.Minute, 0)
        moShown.SessionClose = New TimeSpan(dtpClose.Value.Hour, dtpClose.Value.Minute, 0)
        For nDay As Integer = 0 To 6
            moShown.TradesOn(CType(nDay, DayOfWeek)) = achkDays(nDay).Checked
        Next
        Return True
    End Function

    Private Sub lstExchanges_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstExchanges.SelectedIndexChanged
        Dim oSelected As CExchange = CType(lstExchanges.SelectedItem, CExchange)
        If mbFilling OrElse oSelected Is moShown Then Exit Sub
        ' A refused name keeps the user on this exchange, and the typed values stay in the fields
        ' for correction.
        If Not ApplyExchange() Then
            mbFilling = True
            lstExchanges.SelectedItem = moShown
            mbFilling = False
            Exit Sub
        End If
        ' The list shows the names, which may have changed.
        FillList(oSelected)
    End Sub

    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNew.Click
        ' The shown exchange's edits are applied first; a refused name stops here, so nothing new
        ' is added.
        If Not ApplyExchange() Then Exit Sub
        ' Each name that Add refuses (it returns Nothing) moves on to the next number: with 3
        ' exchanges and the name ending in 4 taken, the new one ends in 5.
        Dim nNumber As Integer = moMgr.Exchanges.Count + 1
        Dim oExchange As CExchange = moMgr.Add(TL("New exchange") & " " & nNumber)
        Do While oExchange Is Nothing
            nNumber += 1
            oExchange = moMgr.Add(TL("New exchange") & " " & nNumber)
        Loop
        FillList(oExchange)
        txtName.Focus()
        txtName.SelectAll()
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        If moShown Is Nothing Then Exit Sub
        ' It is removed by its stored name, the last one applied, not by txtName's text; any
        ' unapplied edits go with it.
        moMgr.Remove(moShown.Name)
        FillList(Nothing)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' cmdOK has no DialogResult of its own, so a refused name keeps the dialog open.
        If Not ApplyExchange() Then Exit Sub
        DialogResult = DialogResult.OK
    End Sub

End Class
