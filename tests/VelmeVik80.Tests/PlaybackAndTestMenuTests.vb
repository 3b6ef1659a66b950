Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The Test menu's runs on the data sets they make (039 CTesting and the core's own over a test
''' profile), the chart window's playback and its chart book, through the running program.
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>
    ''' Each run of the Test menu passes on its data sets and says so; the measurements each have
    ''' their item; Specific Random plays the seed of the last random run again; the test profiles
    ''' are gone afterwards.
    ''' </summary>
    <Fact>
    Public Sub TestMenuRunsPassOnTheirDataSets()
        Dim colRuns As New Dictionary(Of String, Action) From {
            {"Charting", Sub() P.Core.mnuTestChartingClick()}, {"Sizing", Sub() P.Core.mnuTestSizingClick()},
            {"Page Up/Down", Sub() P.Core.mnuTestPageUpDownClick()}, {"Graphical Objects", Sub() P.Core.mnuTestGraphicalObjectsClick()},
            {"Indicators", Sub() P.Core.mnuTestIndicatorsClick()}, {"Measurements", Sub() P.Core.mnuTestMeasurementsAllShortRunClick()},
            {"Transforms", Sub() P.Core.mnuTestTransformsClick()}, {"Exchange Info", Sub() P.Core.mnuTestExchangeInfoClick()},
            {"Data Feeds", Sub() P.Core.mnuTestDataFeedsClick()}, {"Edit List", Sub() P.Core.mnuTestEditListClick()},
            {"File Menus", Sub() P.Core.mnuTestFileMenusClick()}, {"Alerts", Sub() P.Core.mnuTestAlertsClick()},
            {"User Interface Random", Sub() P.Core.mnuTestUserInterfaceRandomClick()}, {"Chart Book", Sub() P.Core.mnuTestChartBookClick()}}
        Dim asActual As List(Of String) = colRuns.Values.Select(Function(o) WithMessage(o)).ToList()
        Assert.Equal(colRuns.Keys.Select(Function(s) s & ": passed.").ToList(), asActual)

        Dim asMeasurements As List(Of String) = P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuTestMeasurements").DropDownItems.Cast(Of ToolStripItem).Select(Function(o) o.Text).ToList())
        Assert.Contains("CMeasureTrend", asMeasurements)
        Assert.Equal("CMeasureTrend: passed.", WithMessage(Sub() P.Core.mnuTestMeasurementSpecificClick("CMeasureTrend")))

        Dim sSeed As String = System.Text.RegularExpressions.Regex.Match(LogText(), "User interface random run, seed (\d+)").Groups(1).Value
        Assert.Equal("User Interface Specific Random: passed.", WithMessage(Sub() P.Core.mnuTestUserInterfaceSpecificRandomClick()))
        Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(LogText(), "random run, seed " & sSeed & "\b").Count)
        Assert.Empty(IO.Directory.GetFiles(IO.Path.Combine(P.AppDir, "PROFILES"), "Test *.vtp"))
    End Sub

    ''' <summary>
    ''' The chart of the window played back (its right date is the bar shown last).
    ''' </summary>
    Private Function PlayedDate(ByVal oWindow As Form) As Date
        Return P.UI(Function() CDate(CallByName(Member(Of IDictionary)(P.Core, "moChartViews").Values.Cast(Of Object).First(Function(o) o.Window Is oWindow).Chart, "RightDate", CallType.Get)))
    End Function

    ''' <summary>
    ''' With View > Playback Feature on, a right click shows the chart's playback menu. Play replays
    ''' the bars from the first of the screen, Pause holds them, Play goes on, Stop shows them all; a
    ''' bookmark added at the played bar plays from it again; Lab Mode starts the simulator at the
    ''' played bar, whose dates it follows, and ends it; Properties opens the options' Playback page.
    ''' </summary>
    <Fact>
    Public Sub PlaybackReplaysTheChartsBarsOneByOne()
        Dim oWindow As Form = ChartSymbol("Playback", "PLAY", 60)
        Dim dFirst As Date = Date.MaxValue, dLast As Date = Today
        Do While dLast.DayOfWeek = DayOfWeek.Saturday OrElse dLast.DayOfWeek = DayOfWeek.Sunday
            dLast = dLast.AddDays(-1)
        Loop
        Try
            P.UI(Sub() P.Core.mnuViewPlaybackFeatureClick())
            Assert.True(P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuViewPlaybackFeature").Checked))
            WindowEvent(oWindow, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 150, 100, 0))
            Dim oPopup As ContextMenuStrip = P.UI(Function() Member(Of ContextMenuStrip)(oWindow, "mnuPopupPlayback"))
            Assert.True(P.UI(Function() oPopup.Visible))
            P.UI(Sub() oPopup.Close())

            P.UI(Sub() P.Core.mnuPopupPlaybackPlayClick())
            dFirst = PlayedDate(oWindow)
            Threading.Thread.Sleep(1200)
            P.UI(Sub() P.Core.mnuPopupPlaybackPauseClick())
            Dim dPaused As Date = PlayedDate(oWindow)
            Assert.InRange(dPaused, dFirst.AddDays(1), dLast.AddDays(-1))
            Threading.Thread.Sleep(600)
            Assert.Equal(dPaused, PlayedDate(oWindow))

            ' A bookmark of the played bar; after more bars, Go To plays from it again.
            WithDialog(Sub() P.Core.mnuPopupPlaybackBookmarksClick(), "frmDateBookmarks", Function(oDialog)
                                                                                               Member(Of Button)(oDialog, "cmdAdd").PerformClick()
                                                                                               oDialog.DialogResult = DialogResult.Cancel
                                                                                               Return True
                                                                                           End Function)
            P.UI(Sub() P.Core.mnuPopupPlaybackPlayClick())
            Threading.Thread.Sleep(600)
            P.UI(Sub() P.Core.mnuPopupPlaybackPauseClick())
            Assert.True(PlayedDate(oWindow) > dPaused)
            WithDialog(Sub() P.Core.mnuPopupPlaybackBookmarksClick(), "frmDateBookmarks", Function(oDialog)
                                                                                               Member(Of ListBox)(oDialog, "lstDates").SelectedIndex = 0
                                                                                               Member(Of Button)(oDialog, "cmdGoTo").PerformClick()
                                                                                               Return True
                                                                                           End Function)
            Assert.Equal(dPaused, PlayedDate(oWindow))

            ' Lab mode: a new session at the played bar, in the simulator's lab account.
            WithDialog(Sub() P.Core.mnuPopupPlaybackLabmodeClick(), "frmLabModeBegin", Function(oDialog)
                                                                                           Member(Of Button)(oDialog, "cmdOK").PerformClick()
                                                                                           Return True
                                                                                       End Function)
            Dim oGlobals As Object = P.Core.GetgoGlobals
            Assert.True(CBool(oGlobals.LabModeBegin))
            Assert.Equal(dPaused, CDate(oGlobals.LabMarketDate))
            Assert.NotNull(VTUtility80.modUtilityMain.goBrokerManager.LabControl.Client.AccountCollection.Account("Lab Mode"))
            P.UI(Sub() P.Core.mnuPopupPlaybackPlayClick())
            Threading.Thread.Sleep(600)
            P.UI(Sub() P.Core.mnuPopupPlaybackPauseClick())
            Assert.Equal(PlayedDate(oWindow), CDate(oGlobals.LabMarketDate))
            P.UI(Sub() P.Core.mnuPopupPlaybackLabmodeClick())
            Assert.False(CBool(oGlobals.LabModeBegin))

            P.UI(Sub() P.Core.mnuPopupPlaybackStopClick())
            Assert.Equal(dLast, PlayedDate(oWindow))
            Assert.Equal("tabPlayback", WithDialog(Sub() P.Core.mnuPopupPlaybackPropertiesClick(), "frmOptions", Function(oDialog)
                                                                                                            Dim sTab As String = Member(Of TabControl)(oDialog, "TabControlMain").SelectedTab.Name
                                                                                                            oDialog.DialogResult = DialogResult.Cancel
                                                                                                            Return sTab
                                                                                                        End Function))
        Finally
            P.UI(Sub()
                     If P.Field(Of ToolStripMenuItem)("mnuViewPlaybackFeature").Checked Then P.Core.mnuViewPlaybackFeatureClick()
                 End Sub)
            Ini.DeleteSection("DateBookmarks")
            Ini.DeleteSection("LabMode")
            CloseCharts()
        End Try
        Assert.True(dFirst < dLast)
    End Sub

    ''' <summary>
    ''' The chart book: a new page takes the chart's layout, is renamed through its dialog, copied
    ''' to a new page with the same layouts, printed in a preview and deleted with its copy; the
    ''' settings keep the book.
    ''' </summary>
    <Fact>
    Public Sub ChartBookKeepsPagesOfTheChartsLayouts()
        Dim oWindow As Form = ChartSymbol("Book", "BOOK", 40)
        Try
            P.UI(Sub()
                     P.Core.mnuPopupChartBookNewPageClick()
                     P.Core.mnuPopupChartBookAddClick()
                 End Sub)
            WithDialog(Sub() P.Core.mnuPopupChartBookRenameClick(), "Form", Function(oDialog)
                                                                                oDialog.Controls("txtName").Text = "Book Test"
                                                                                oDialog.DialogResult = DialogResult.OK
                                                                                Return True
                                                                            End Function)
            P.UI(Sub() P.Core.mnuPopupChartBookCopyLayoutClick())
            Dim asPages() As String = Ini.LoadData("ChartBookPages", "Book Test", "").Split("|"c)
            Assert.Equal("BOOK", asPages(0))
            Assert.Equal(Ini.LoadData("ChartBookPages", "Book Test", ""), Ini.LoadData("ChartBookPages", "Book Test (1)", "-"))

            Assert.True(WithDialog(Sub() P.Core.mnuPopupChartBookPrintClick(), "PrintPreviewDialog", Function(oDialog)
                                                                                                        oDialog.DialogResult = DialogResult.Cancel
                                                                                                        Return True
                                                                                                    End Function))
            P.UI(Sub()
                     P.Core.mnuPopupChartBookDeleteClick()
                     P.Core.mnuPopupChartBookDeleteClick()
                 End Sub)
            Assert.Equal("", Ini.LoadData("ChartBookPages", "Book Test", ""))
        Finally
            Ini.DeleteSection("ChartBookPages")
            CloseCharts()
        End Try
    End Sub

End Class
