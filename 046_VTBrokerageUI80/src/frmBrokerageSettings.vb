''' <summary>
''' Edit > Broker Settings: the user's broker connections (a name, the broker client it uses, the
''' login, and for brokers on their own host the host, port, client id and timeout, the maximum
''' leverage and the forex codes) and the brokerage options. The connections come in and go out
''' as rows of the Brokers table, whose user id and password are the Base64 text of their TripleDES
''' form; the dialog shows them in clear.
''' </summary>
Public Class frmBrokerageSettings
    Inherits Form

    ''' <summary>
    ''' One connection as the dialog edits it.
    ''' </summary>
    Private Class CConnection
        Friend sName As String = ""
        Friend sBroker As String = ""
        Friend sUserID As String = ""
        Friend sPassword As String = ""
        Friend sHost As String = ""
        Friend nPort As Integer
        Friend nClientID As Integer
        ''' <summary>
        ''' Starts at 60 so that a new connection carries the same timeout that Initialize and
        ''' Field_Changed pass as the fallback for a missing column or for the timeout text.
        ''' </summary>
        Friend nTimeout As Integer = 60
        Friend fMaxLeverage As Single
        Friend sForexSpotCode As String = ""
        Friend sForexContributor As String = ""
        Friend bDefault As Boolean

        ''' <summary>
        ''' The ListBox shows each item through ToString, so the list displays the connection name;
        ''' Field_Changed reassigns the item when the name changes so that the shown text follows.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return sName
        End Function
    End Class

    ''' <summary>
    ''' WithEvents is needed only for controls named in a Handles clause; the three option check
    ''' boxes below have no handler and are read directly in GetValues.
    ''' </summary>
    Private WithEvents lstConnections As New ListBox
    Private WithEvents cmdNew As New Button
    Private WithEvents cmdDelete As New Button
    Private WithEvents txtName As New TextBox
    Private WithEvents cboBroker As New ComboBox
    Private WithEvents txtUserID As New TextBox
    Private WithEvents txtPassword As New TextBox
    Private WithEvents txtHost As New TextBox
    Private WithEvents txtPort As New TextBox
    Private WithEvents txtClientID As New TextBox
    Private WithEvents txtTimeout As New TextBox
    Private WithEvents txtMaxLeverage As New TextBox
    Private WithEvents cboForexSpotCode As New ComboBox
    Private WithEvents cboForexContributor As New ComboBox
    Private WithEvents chkDefault As New CheckBox
    Private chkAutoEnterTrade As New CheckBox
    Private chkAutoConnect As New CheckBox
    Private chkNoBrokerWarnings As New CheckBox
    Private pnlDetails As New Panel

    ''' <summary>
    ''' Holds the same CConnection objects as lstConnections.Items, added and removed in step with
    ''' it, so an edit made through the selected list item is what GetValues writes out.
    ''' </summary>
    Private mcolConnections As New List(Of CConnection)
    ''' <summary>
    ''' True while ShowConnection fills the controls, so the change events those assignments raise
    ''' do not copy half-filled values back into the selected connection.
    ''' </summary>
    Private mbLoading As Boolean

    Public Sub New()
        Const FIELDS As Integer = 12
        Dim nTop As Integer

        ' The panel starts at x = 180, just right of the connection list (x 10 to 170), and has
        ' one row for each of the twelve fields.
        pnlDetails.SetBounds(180, 0, 30 + LABEL_WIDTH + FIELD_WIDTH, 20 + FIELDS * ROW_HEIGHT)
        Controls.Add(pnlDetails)
        AddField(pnlDetails, 0, TL("Connection name:"), txtName)
        AddField(pnlDetails, 1, TL("Broker:"), cboBroker).DropDownStyle = ComboBoxStyle.DropDownList
        AddField(pnlDetails, 2, TL("User ID:"), txtUserID)
        AddField(pnlDetails, 3, TL("Password:"), txtPassword).UseSystemPasswordChar = True
        AddField(pnlDetails, 4, TL("Host:"), txtHost)
        AddField(pnlDetails, 5, TL("Port:"), txtPort)
        AddField(pnlDetails, 6, TL("Client ID:"), txtClientID)
        AddField(pnlDetails, 7, TL("Timeout (seconds):"), txtTimeout)
        AddField(pnlDetails, 8, TL("Maximum leverage:"), txtMaxLeverage)
        AddField(pnlDetails, 9, TL("Forex spot code:"), cboForexSpotCode)
        AddField(pnlDetails, 10, TL("Forex contributor:"), cboForexContributor)
        AddField(pnlDetails, 11, TL("Default connection:"), chkDefault)

        ' The list ends at 10 + 12·ROW_HEIGHT − 30 and the buttons start at 12·ROW_HEIGHT − 14,
        ' which leaves a 6-pixel gap whatever ROW_HEIGHT is.
        lstConnections.SetBounds(10, 10, 160, FIELDS * ROW_HEIGHT - 30)
        cmdNew.Text = TL("New")
        cmdNew.SetBounds(10, FIELDS * ROW_HEIGHT - 14, 75, 26)
        cmdDelete.Text = TL("Delete")
        cmdDelete.SetBounds(95, FIELDS * ROW_HEIGHT - 14, 75, 26)
        Controls.Add(lstConnections)
        Controls.Add(cmdNew)
        Controls.Add(cmdDelete)

        ' The option boxes start just below the panel's bottom edge (20 + FIELDS·ROW_HEIGHT) and
        ' are spaced 24 pixels apart.
        nTop = 20 + FIELDS * ROW_HEIGHT
        chkAutoEnterTrade.Text = TL("Enter trades automatically")
        chkAutoEnterTrade.SetBounds(10, nTop, 300, 22)
        chkAutoConnect.Text = TL("Connect to the default broker on startup")
        chkAutoConnect.SetBounds(10, nTop + 24, 300, 22)
        chkNoBrokerWarnings.Text = TL("Ignore paper broker warnings")
        chkNoBrokerWarnings.SetBounds(10, nTop + 48, 300, 22)
        Controls.Add(chkAutoEnterTrade)
        Controls.Add(chkAutoConnect)
        Controls.Add(chkNoBrokerWarnings)

        MakeDialog(Me, TL("Broker Settings"), FIELDS + 3)
        ' Widens the form to the panel's right edge plus a 10-pixel margin, keeping the height
        ' that MakeDialog set.
        ClientSize = New Size(pnlDetails.Right + 10, ClientSize.Height)
        ' Finds the buttons by name; each shift is pnlDetails.Right + 10 − panel width = 180 + 10
        ' = 190 pixels, matching the width added for the list column.
        For Each oButton As Control In New Control() {Controls("cmdOK"), Controls("cmdCancel")}
            oButton.Left += pnlDetails.Right + 10 - (30 + LABEL_WIDTH + FIELD_WIDTH)
        Next
    End Sub

    ''' <summary>
    ''' Shows the connections of dtBrokers, offering the broker clients that trade with a real
    ''' broker, and the options.
    ''' </summary>
    Public Sub Initialize(ByVal colBrokers As IBrokerClientCollection, ByVal colForexSpotCodes As SortedList, ByVal colForexContributors As SortedList, ByVal dtBrokers As DataTable, ByVal bAutoEnterTrade As Boolean, ByVal bAutoConnect As Boolean, ByVal bNoBrokerWarnings As Boolean)
        Dim oConnection As CConnection

        ' Only clients whose PaperBased is False are offered, so a stored connection on a paper
        ' broker shows an empty broker box; a Nothing collection leaves the box empty.
        cboBroker.Items.Clear()
        If colBrokers IsNot Nothing Then
            For Each oClient As IBrokerClient In colBrokers.Clients
                If Not oClient.PaperBased Then cboBroker.Items.Add(oClient.Name)
            Next
        End If
        FillCodes(cboForexSpotCode, colForexSpotCodes)
        FillCodes(cboForexContributor, colForexContributors)

        ' Rebuilds the edited list from the table each time, so calling Initialize again discards
        ' unsaved edits; dtBrokers must not be Nothing.
        mcolConnections.Clear()
        For Each oRow As DataRow In dtBrokers.Rows
            oConnection = New CConnection
            oConnection.sName = TextOf(oRow, "Name")
            oConnection.sBroker = TextOf(oRow, "Broker")
            ' Stored user id and password are Base64 text of TripleDES bytes; an empty stored
            ' value becomes an empty clear value without decrypting.
            oConnection.sUserID = Decrypt(TextOf(oRow, "UserID"))
            oConnection.sPassword = Decrypt(TextOf(oRow, "Password"))
            oConnection.sHost = TextOf(oRow, "Host")
            ' A missing or DBNull column gives the default; CInt rounds any fraction to the
            ' nearest integer, with halves going to the even value.
            oConnection.nPort = CInt(NumberOfColumn(oRow, "Port", 0))
            oConnection.nClientID = CInt(NumberOfColumn(oRow, "ClientID", 0))
            oConnection.nTimeout = CInt(NumberOfColumn(oRow, "Timeout", 60))
            oConnection.fMaxLeverage = CSng(NumberOfColumn(oRow, "MaxLeverage", 0))
            oConnection.sForexSpotCode = TextOf(oRow, "ForexSpotCode")
            oConnection.sForexContributor = TextOf(oRow, "ForexContributor")
            ' A missing or DBNull Default column counts as False; loading does not limit the table
            ' to one default.
            oConnection.bDefault = dtBrokers.Columns.Contains("Default") AndAlso Not IsDBNull(oRow("Default")) AndAlso CBool(oRow("Default"))
            mcolConnections.Add(oConnection)
        Next
        lstConnections.Items.Clear()
        lstConnections.Items.AddRange(mcolConnections.ToArray())
        ' Setting SelectedIndex raises SelectedIndexChanged, which shows the first connection; the
        ' explicit ShowConnection covers an empty table, where no event fires and the panel must
        ' be disabled and blanked.
        If lstConnections.Items.Count > 0 Then lstConnections.SelectedIndex = 0
        ShowConnection()

        chkAutoEnterTrade.Checked = bAutoEnterTrade
        chkAutoConnect.Checked = bAutoConnect
        chkNoBrokerWarnings.Checked = bNoBrokerWarnings
    End Sub

    ''' <summary>
    ''' Writes the connections back into dtBrokers (replacing its rows), with the user id and
    ''' password in their stored form, and returns the options.
    ''' </summary>
    Public Sub GetValues(ByVal dtBrokers As DataTable, ByRef bAutoEnterTrade As Boolean, ByRef bAutoConnect As Boolean, ByRef bNoBrokerWarnings As Boolean)
        Dim oRow As DataRow

        ' Missing columns are added with their types, so a table without a schema can still take
        ' the rows written below.
        For Each sColumn As String In New String() {"Name", "Broker", "UserID", "Password", "Host", "ForexSpotCode", "ForexContributor"}
            If Not dtBrokers.Columns.Contains(sColumn) Then dtBrokers.Columns.Add(sColumn, GetType(String))
        Next
        For Each sColumn As String In New String() {"Port", "ClientID", "Timeout"}
            If Not dtBrokers.Columns.Contains(sColumn) Then dtBrokers.Columns.Add(sColumn, GetType(Integer))
        Next
        If Not dtBrokers.Columns.Contains("MaxLeverage") Then dtBrokers.Columns.Add("MaxLeverage", GetType(Single))
        If Not dtBrokers.Columns.Contains("Default") Then dtBrokers.Columns.Add("Default", GetType(Boolean))

        ' All existing rows are removed and rebuilt from mcolConnections, so connections deleted
        ' in the dialog disappear from the table.
        dtBrokers.Rows.Clear()
        For Each oConnection As CConnection In mcolConnections
            ' A connection whose name is blank or only spaces is dropped, and the saved name is
            ' trimmed, for example " Main " is saved as "Main".
            If oConnection.sName.Trim().Length = 0 Then Continue For
            oRow = dtBrokers.NewRow()
            oRow("Name") = oConnection.sName.Trim()
            oRow("Broker") = oConnection.sBroker
            ' Stored in the reverse form of Decrypt: TripleDES bytes, then Base64 text.
            oRow("UserID") = Convert.ToBase64String(EncryptTripleDES(oConnection.sUserID))
            oRow("Password") = Convert.ToBase64String(EncryptTripleDES(oConnection.sPassword))
            oRow("Host") = oConnection.sHost
            oRow("Port") = oConnection.nPort
            oRow("ClientID") = oConnection.nClientID
            oRow("Timeout") = oConnection.nTimeout
            oRow("MaxLeverage") = oConnection.fMaxLeverage
            oRow("ForexSpotCode") = oConnection.sForexSpotCode
            oRow("ForexContributor") = oConnection.sForexContributor
            oRow("Default") = oConnection.bDefault
            dtBrokers.Rows.Add(oRow)
        Next

        ' The options go back through ByRef parameters; the caller's variables change only when
        ' GetValues is called.
        bAutoEnterTrade = chkAutoEnterTrade.Checked
        bAutoConnect = chkAutoConnect.Checked
        bNoBrokerWarnings = chkNoBrokerWarnings.Checked
    End Sub

    ''' <summary>
    ''' A new connection on the first broker offered; it takes a name not yet used.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNew.Click
        Dim oConnection As New CConnection
        Dim nIndex As Integer = 1

        ' Finds the smallest free number, compared without regard to case: with "Connection 1" and
        ' "connection 2" taken it yields 3, and with only "Connection 2" taken it yields 1.
        Do While mcolConnections.Exists(Function(oHeld) StrComp(oHeld.sName, TL("Connection") & " " & nIndex, CompareMethod.Text) = 0)
            nIndex += 1
        Loop
        oConnection.sName = TL("Connection") & " " & nIndex
        ' With no real broker offered, sBroker stays empty and the broker box shows no selection.
        If cboBroker.Items.Count > 0 Then oConnection.sBroker = CStr(cboBroker.Items(0))
        mcolConnections.Add(oConnection)
        ' Items.Add returns the new index; selecting it raises SelectedIndexChanged, which shows
        ' the new connection in the panel.
        lstConnections.SelectedIndex = lstConnections.Items.Add(oConnection)
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        Dim oConnection As CConnection = SelectedConnection()

        ' With nothing selected the button does nothing.
        If oConnection Is Nothing Then Exit Sub
        mcolConnections.Remove(oConnection)
        lstConnections.Items.Remove(oConnection)
        ' The explicit ShowConnection covers a list that is now empty, where no selection event
        ' fires and the panel must be disabled.
        If lstConnections.Items.Count > 0 Then lstConnections.SelectedIndex = 0
        ShowConnection()
    End Sub

    Private Sub lstConnections_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstConnections.SelectedIndexChanged
        ShowConnection()
    End Sub

    ''' <summary>
    ''' Each edit goes straight into the selected connection.
    ''' </summary>
    Private Sub Field_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles txtName.TextChanged, cboBroker.SelectedIndexChanged, txtUserID.TextChanged, txtPassword.TextChanged, _
            txtHost.TextChanged, txtPort.TextChanged, txtClientID.TextChanged, txtTimeout.TextChanged, txtMaxLeverage.TextChanged, cboForexSpotCode.TextChanged, cboForexContributor.TextChanged, chkDefault.CheckedChanged
        Dim oConnection As CConnection = SelectedConnection()

        ' Skips the edits made by ShowConnection and any edit made while nothing is selected.
        If mbLoading OrElse oConnection Is Nothing Then Exit Sub
        ' Every change copies all fields from the controls, not only the sender, so the connection
        ' always matches the whole panel.
        oConnection.sName = txtName.Text
        ' If the broker box has no selection, the connection's broker becomes empty; this includes
        ' a stored broker that is not among the offered clients, once any field of that connection
        ' is edited.
        oConnection.sBroker = If(cboBroker.SelectedItem Is Nothing, "", CStr(cboBroker.SelectedItem))
        oConnection.sUserID = txtUserID.Text
        oConnection.sPassword = txtPassword.Text
        oConnection.sHost = txtHost.Text
        ' The fallbacks (0, 0, 60, 0) match those Initialize uses for missing columns.
        oConnection.nPort = CInt(NumberOf(txtPort, 0))
        oConnection.nClientID = CInt(NumberOf(txtClientID, 0))
        oConnection.nTimeout = CInt(NumberOf(txtTimeout, 60))
        oConnection.fMaxLeverage = CSng(NumberOf(txtMaxLeverage, 0))
        oConnection.sForexSpotCode = cboForexSpotCode.Text
        oConnection.sForexContributor = cboForexContributor.Text
        ' Only one connection is the default.
        If chkDefault.Checked AndAlso Not oConnection.bDefault Then
            For Each oOther As CConnection In mcolConnections
                oOther.bDefault = False
            Next
        End If
        oConnection.bDefault = chkDefault.Checked
        ' Writing the item back to its own index makes the ListBox redraw its text from ToString,
        ' so the list shows the name as it is typed.
        If sender Is txtName Then lstConnections.Items(lstConnections.SelectedIndex) = oConnection
    End Sub

    Private Sub ShowConnection()
        Dim oConnection As CConnection = SelectedConnection()

        mbLoading = True
        ' With no selection, the panel is disabled and shows a blank CConnection, so the timeout
        ' box reads 60.
        pnlDetails.Enabled = oConnection IsNot Nothing
        If oConnection Is Nothing Then oConnection = New CConnection
        txtName.Text = oConnection.sName
        ' A broker that is not among the offered names shows no selection rather than raising an
        ' error.
        cboBroker.SelectedItem = If(cboBroker.Items.Contains(oConnection.sBroker), oConnection.sBroker, Nothing)
        txtUserID.Text = oConnection.sUserID
        txtPassword.Text = oConnection.sPassword
        txtHost.Text = oConnection.sHost
        txtPort.Text = oConnection.nPort.ToString()
        txtClientID.Text = oConnection.nClientID.ToString()
        txtTimeout.Text = oConnection.nTimeout.ToString()
        txtMaxLeverage.Text = oConnection.fMaxLeverage.ToString()
        ' These combos keep the default editable style (only cboBroker is a drop-down list), so a
        ' code that is not in the list still shows and is kept.
        cboForexSpotCode.Text = oConnection.sForexSpotCode
        cboForexContributor.Text = oConnection.sForexContributor
        chkDefault.Checked = oConnection.bDefault
        mbLoading = False
    End Sub

    Private Function SelectedConnection() As CConnection
        ' Returns Nothing when no item is selected; every caller checks for that case.
        Return TryCast(lstConnections.SelectedItem, CConnection)
    End Function

    Private Shared Sub FillCodes(ByVal oCombo As ComboBox, ByVal colCodes As SortedList)
        oCombo.Items.Clear()
        If colCodes Is Nothing Then Exit Sub
        ' Only the keys are offered, in the SortedList's key order; a Nothing collection leaves
        ' the combo empty.
        For Each oEntry As DictionaryEntry In colCodes
            oCombo.Items.Add(oEntry.Key)
        Next
    End Sub

    Private Shared Function TextOf(ByVal oRow As DataRow, ByVal sColumn As String) As String
        ' A missing column or DBNull both give an empty string, so older tables without some
        ' columns still load.
        If Not oRow.Table.Columns.Contains(sColumn) OrElse IsDBNull(oRow(sColumn)) Then Return ""
        Return CStr(oRow(sColumn))
    End Function

    Private Shared Function NumberOfColumn(ByVal oRow As DataRow, ByVal sColumn As String, ByVal dDefault As Double) As Double
        If Not oRow.Table.Columns.Contains(sColumn) OrElse IsDBNull(oRow(sColumn)) Then Return dDefault
        ' CDbl converts whatever the column holds, so integer, single and numeric text columns all
        ' load.
        Return CDbl(oRow(sColumn))
    End Function

    Private Shared Function Decrypt(ByVal sStored As String) As String
        ' Empty text is treated as "no value"; any other text must be valid Base64, or
        ' FromBase64String throws a FormatException.
        If sStored.Length = 0 Then Return ""
        Return DecryptTripleDES(Convert.FromBase64String(sStored))
    End Function

End Class
