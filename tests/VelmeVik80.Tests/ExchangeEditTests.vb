Imports System.Windows.Forms

''' <summary>
''' Edit > Exchange Information and Holiday Information through the running program. Part of the
''' program's tests, so that they run before the Exit test.
''' </summary>
Partial Public Class ProgramTests

    ''' An exchange made in the Exchange dialog (New, its name, OK) and a holiday added to it in the
    ''' Holiday dialog are kept in the program's settings: the exchange trades in its session on a
    ''' weekday but not on its holiday.
    <Fact>
    Public Sub ExchangeAndHolidayEditKeepAnExchangeThatDoesNotTradeOnItsHoliday()
        Const EXCHANGE As String = "E12X"
        Dim sSettings As String = P.UI(Function() VTUtility80.goGlobals.ConfigDatabasePath)
        Try
            WithDialog(Sub() P.Core.mnuExchangeEditClick(), "frmExchangeEdit",
                       Function(f)
                           Member(Of Button)(f, "cmdNew").PerformClick()
                           Member(Of TextBox)(f, "txtName").Text = EXCHANGE
                           Member(Of Button)(f, "cmdOK").PerformClick()
                           Return True
                       End Function)
            WithDialog(Sub() P.Core.mnuHolidayEditClick(), "frmHolidayEdit",
                       Function(f)
                           Dim cboExchange As ComboBox = Member(Of ComboBox)(f, "cboExchange")
                           cboExchange.SelectedItem = cboExchange.Items.Cast(Of Object).Single(Function(o) o.ToString() = EXCHANGE)
                           Member(Of DateTimePicker)(f, "dtpDate").Value = #7/3/2025#
                           Member(Of Button)(f, "cmdAdd").PerformClick()
                           Member(Of Button)(f, "cmdOK").PerformClick()
                           Return True
                       End Function)
            Dim oSaved As New VTExchangeMgr80.CExchangeMgr(sSettings)
            Assert.True(oSaved.InSession(EXCHANGE, #7/2/2025 10:00:00 AM#))
            Assert.False(oSaved.InSession(EXCHANGE, #7/3/2025 10:00:00 AM#))
        Finally
            Dim oMgr As New VTExchangeMgr80.CExchangeMgr(sSettings)
            oMgr.Remove(EXCHANGE)
            oMgr.Save()
        End Try
    End Sub

End Class
