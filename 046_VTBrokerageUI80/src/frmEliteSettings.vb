''' <summary>
''' Which accounts of the current broker the Elite trade server manages. Each account's flag is
''' kept in the brokerage settings, section "TradeProcessor_EliteTrader_" and the broker's key,
''' item the account name.
''' </summary>
Public Class frmEliteSettings
    Inherits Form

    Private Const INI_SECTION_PREFIX As String = "TradeProcessor_EliteTrader_"

    Private lstAccounts As New CheckedListBox

    Public Sub New()
        lstAccounts.SetBounds(10, 10, 20 + LABEL_WIDTH + FIELD_WIDTH - 10, 7 * ROW_HEIGHT)
        lstAccounts.CheckOnClick = True
        Controls.Add(lstAccounts)
        MakeDialog(Me, TL("Elite Trader Accounts"), 8)
    End Sub

    ''' <summary>
    ''' Lists the accounts of the program's current broker with their flags and, when the user
    ''' accepts, stores the flags.
    ''' </summary>
    Public Sub DisplayForm()
        Dim oBroker As IBrokerClient = VTUtility80.modUtilityMain.goBrokerManager.DefaultBroker
        Dim sSection As String
        Dim oIni As CIni

        If oBroker Is Nothing Then Exit Sub
        sSection = INI_SECTION_PREFIX & oBroker.Broker
        Text = TL("Elite Trader Accounts") & " - " & oBroker.Name

        oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
        Try
            lstAccounts.Items.Clear()
            For Each oAccount As IAccount In oBroker.AccountCollection.Accounts
                lstAccounts.Items.Add(oAccount.AccountName, oIni.LoadData(sSection, oAccount.AccountName, False))
            Next

            If ShowDialog() = DialogResult.OK Then
                For nIndex As Integer = 0 To lstAccounts.Items.Count - 1
                    oIni.SaveData(sSection, CStr(lstAccounts.Items(nIndex)), lstAccounts.GetItemChecked(nIndex))
                Next
            End If
        Finally
            oIni.Dispose()
        End Try
    End Sub

End Class
