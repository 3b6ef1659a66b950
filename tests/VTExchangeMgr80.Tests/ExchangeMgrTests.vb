Public Class ExchangeMgrTests

    Private Shared Function NewSettingsFile() As String
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "VTExchangeMgr80.Tests", Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sDir)
        Return IO.Path.Combine(sDir, "VelmeVik.otd")
    End Function

    ''' An exchange's session and holidays, saved and read back by a new manager, decide whether a
    ''' moment is a trading time: a day session (close included), and one that runs over midnight
    ''' into the trade date of the next day, which a holiday on that day closes.
    <Fact>
    Public Sub SessionAndHolidayDecideTradingTime()
        Dim sFile As String = NewSettingsFile()
        Dim oMgr As New CExchangeMgr(sFile)
        Dim oNyse As CExchange = oMgr.Add("NYSE")
        oNyse.Country = "US"
        oNyse.AddHoliday(#12/25/2024 10:00:00 AM#, "Christmas")
        Dim oCme As CExchange = oMgr.Add("CME")
        oCme.SessionOpen = New TimeSpan(17, 0, 0)
        oCme.SessionClose = New TimeSpan(16, 0, 0)
        oCme.AddHoliday(#1/1/2025#, "New Year")
        Assert.Null(oMgr.Add("nyse"))
        oMgr.Save()

        Dim oAgain As New CExchangeMgr(sFile)
        Assert.Equal(New String() {"CME", "NYSE"}, oAgain.Exchanges.Select(Function(o) o.Name).ToArray())
        Assert.Equal("US", oAgain("nyse").Country)
        Assert.Equal("Christmas", oAgain("NYSE").Holidays(#12/25/2024#))

        Assert.True(oAgain.InSession("NYSE", #12/24/2024 9:30:00 AM#))
        Assert.True(oAgain.InSession("NYSE", #12/24/2024 4:00:00 PM#))
        Assert.False(oAgain.InSession("NYSE", #12/24/2024 4:01:00 PM#))
        Assert.False(oAgain.InSession("NYSE", #12/24/2024 9:29:00 AM#))
        Assert.False(oAgain.InSession("NYSE", #12/25/2024 11:00:00 AM#))
        Assert.False(oAgain.InSession("NYSE", #12/28/2024 11:00:00 AM#))
        Assert.False(oAgain.InSession("LSE", #12/24/2024 11:00:00 AM#))

        ' Sunday evening trades for Monday; Friday evening would be Saturday's.
        Assert.True(oAgain.InSession("CME", #12/29/2024 6:00:00 PM#))
        Assert.True(oAgain.InSession("CME", #12/30/2024 3:00:00 PM#))
        Assert.False(oAgain.InSession("CME", #12/30/2024 4:30:00 PM#))
        Assert.False(oAgain.InSession("CME", #12/27/2024 6:00:00 PM#))
        ' New Year's Day is closed from the evening before.
        Assert.False(oAgain.InSession("CME", #12/31/2024 5:30:00 PM#))
        Assert.False(oAgain.InSession("CME", #1/1/2025 10:00:00 AM#))
        Assert.True(oAgain.InSession("CME", #1/1/2025 5:30:00 PM#))
    End Sub

    ''' Exchange Edit: New, the fields and OK save a renamed exchange's session and days; a second
    ''' exchange deleted in the dialog is gone from the settings. Holiday Edit: a holiday added to
    ''' the chosen exchange is saved, and Cancel leaves the saved ones as they were.
    <Fact>
    Public Sub DialogsEditAndSave()
        Dim sFile As String = NewSettingsFile()
        Dim oSeed As New CExchangeMgr(sFile)
        oSeed.Add("OLD")
        oSeed.Save()

        Dim oMgr As New CExchangeMgr(sFile)
        Assert.True(RunDialog(Function() oMgr.EditExchanges(Nothing),
            Sub(oForm)
                CType(Find(oForm, "lstExchanges"), ListBox).SelectedIndex = 0
                Click(oForm, "&Delete")
                Click(oForm, "&New")
                Find(oForm, "txtName").Text = "TSX"
                Find(oForm, "txtCountry").Text = "CA"
                CType(Find(oForm, "dtpOpen"), DateTimePicker).Value = #1/1/2024 8:00:00 AM#
                CType(Find(oForm, "chkDay6"), CheckBox).Checked = True
                Click(oForm, "OK")
            End Sub))

        Dim oSaved As New CExchangeMgr(sFile)
        Assert.Equal(New String() {"TSX"}, oSaved.Exchanges.Select(Function(o) o.Name).ToArray())
        Assert.Equal("CA", oSaved("TSX").Country)
        Assert.True(oSaved.InSession("TSX", #1/6/2024 8:00:00 AM#))

        Assert.True(RunDialog(Function() oSaved.EditHolidays(Nothing),
            Sub(oForm)
                CType(Find(oForm, "dtpDate"), DateTimePicker).Value = #7/1/2024#
                Find(oForm, "txtDescription").Text = "Canada Day"
                Click(oForm, "&Add")
                Assert.Equal(1, CType(Find(oForm, "lvwHolidays"), ListView).Items.Count)
                Click(oForm, "OK")
            End Sub))
        Assert.False(RunDialog(Function() oSaved.EditHolidays(Nothing),
            Sub(oForm)
                CType(Find(oForm, "lvwHolidays"), ListView).Items(0).Selected = True
                Click(oForm, "&Delete")
                Click(oForm, "Cancel")
            End Sub))
        Dim oReread As New CExchangeMgr(sFile)
        Assert.Equal("Canada Day", oReread("TSX").Holidays(#7/1/2024#))
        Assert.False(oSaved.InSession("TSX", #7/1/2024 10:00:00 AM#))
    End Sub

    ''' <summary>
    ''' Shows a dialog as the manager does and works it from a timer inside its modal loop.
    ''' </summary>
    Private Shared Function RunDialog(ByVal fnShow As Func(Of Boolean), ByVal fnWork As Action(Of Form)) As Boolean
        Dim oError As Exception = Nothing
        Dim oTimer As New System.Windows.Forms.Timer()
        oTimer.Interval = 50
        AddHandler oTimer.Tick, Sub()
                                    Dim oForm As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(o) o.Modal)
                                    If oForm Is Nothing Then Exit Sub
                                    oTimer.Stop()
                                    Try
                                        fnWork(oForm)
                                    Catch ex As Exception
                                        oError = ex
                                        oForm.Close()
                                    End Try
                                End Sub
        oTimer.Start()
        Dim bResult As Boolean = fnShow()
        oTimer.Dispose()
        If oError IsNot Nothing Then Throw New Exception("In the dialog: " & oError.Message, oError)
        Return bResult
    End Function

    Private Shared Function Find(ByVal oForm As Form, ByVal sName As String) As Control
        Return oForm.Controls.Find(sName, True).Single()
    End Function

    Private Shared Sub Click(ByVal oForm As Form, ByVal sText As String)
        oForm.Controls.OfType(Of Button).Single(Function(o) o.Text = sText).PerformClick()
    End Sub

End Class
