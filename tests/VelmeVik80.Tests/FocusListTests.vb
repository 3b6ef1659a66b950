Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The focus list (View > List), through the running program: the open profile's symbols with
''' the columns its columns menu adds and removes, the symbol's chart plotted from its menu, and
''' its groups (added, pasted into, renamed, their places kept, reset and restored, removed).
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>
    ''' A profile with the symbols (each with nBars daily bars from close 100 up), shown in View > List.
    ''' </summary>
    Private Function ShowFocusList(ByVal sProfile As String, ByVal nBars As Integer, ByVal ParamArray asSymbols() As String) As DataGridView
        P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath(sProfile)))
        For Each sSymbol As String In asSymbols
            WriteDailyBars(sSymbol, nBars)
            P.UI(Function() CType(P.Core, IOTSignalWatch).AddSymbol(sSymbol, "US", "NYSE", enuSymbolType.enuSymbolTypeStock))
        Next
        P.UI(Sub() P.Core.mnuViewListClick())
        Return ListGrid()
    End Function

    Private Function ListGrid() As DataGridView
        Return P.UI(Function() Application.OpenForms.Cast(Of Form).Single(Function(o) o.Name = "frmDirectX_2").Controls.OfType(Of DataGridView).Single())
    End Function

    ''' <summary>
    ''' The list's rows as text, "cell|cell|...".
    ''' </summary>
    Private Function ListRows(ByVal oGrid As DataGridView) As String()
        Return P.UI(Function() oGrid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) Convert.ToString(c.Value, Globalization.CultureInfo.InvariantCulture)))).ToArray())
    End Function

    ''' <summary>
    ''' A right click on the list (on a column's header for nRow -1) opens the window's menu for it,
    ''' which is closed again.
    ''' </summary>
    Private Sub RightClickList(ByVal oGrid As DataGridView, ByVal nColumn As Integer, ByVal nRow As Integer)
        P.UI(Sub()
                 Dim oCell As Drawing.Rectangle = oGrid.GetCellDisplayRectangle(nColumn, nRow, False)
                 GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oGrid, New Object() {New MouseEventArgs(MouseButtons.Right, 1, oCell.X + 3, oCell.Y + 3, 0)})
                 Dim oMenu As ContextMenuStrip = Member(Of ContextMenuStrip)(oGrid.FindForm(), If(nRow < 0, "mnuPopupColumns", "mnuPopupFL"))
                 Assert.True(oMenu.Visible)
                 oMenu.Close()
             End Sub)
    End Sub

    ''' <summary>
    ''' The columns menu adds Close and Net (the last daily bar's close and change); a right click on
    ''' Close's header and Remove take it off. The profile keeps the list's columns.
    ''' </summary>
    <Fact>
    Public Sub ViewListShowsTheProfilesSymbolsAndTheColumnsAddedAndRemoved()
        Dim oGrid As DataGridView = ShowFocusList("FocusColumns", 30, "FLB", "FLA")
        Try
            Assert.Equal(New String() {"FLA", "FLB"}, ListRows(oGrid))
            P.UI(Sub() P.Core.mnuPopupColumnsCloseClick())
            P.UI(Sub() P.Core.mnuPopupColumnsNetClick())
            Assert.Equal(New String() {"FLA|129|1", "FLB|129|1"}, ListRows(oGrid))
            RightClickList(oGrid, 1, -1)
            P.UI(Sub() P.Core.mnuPopupColumnsRemoveClick())
            Assert.Equal(New String() {"FLA|1", "FLB|1"}, ListRows(oGrid))

            ' The profile's weekly time frame and an analysis' signal of FLA there (SignalStats, as
            ' 020 writes it): Timeframes lists the time frame, and its column shows the signal.
            P.UI(Sub()
                     VTUtility80.modUtilityMain.goProfileIni.SaveData("Timeframes", "NumTimeframes", 1)
                     VTUtility80.modUtilityMain.goProfileIni.SaveData("Timeframes", "Periodicity_0", CInt(enuPeriodicity.Weekly))
                     VTVelmeVikDLL80.CVTMDIMain.LoadProfileTimeframes()
                     Dim oQuery As DAO.QueryDef = VTUtility80.modUtilityMain.goProfile.Get_SignalStatQuery("", enuPeriodicity.Weekly, 1)
                     oQuery.Parameters("parSYMBOL").Value = "FLA"
                     oQuery.Parameters("parSIG").Value = 2
                     oQuery.Parameters("parSIGRUNDATE").Value = Now
                     oQuery.Execute()
                 End Sub)
            Dim sCaption As String = P.UI(Function()
                                              Dim oTimeframes As ToolStripMenuItem = Member(Of ToolStripMenuItem)(oGrid.FindForm(), "mnuPopupColumnsTimeframes")
                                              oTimeframes.ShowDropDown()
                                              oTimeframes.HideDropDown()
                                              Assert.False(Member(Of ToolStripMenuItem)(oGrid.FindForm(), "mnuPopupColumnsSTime2").Available)
                                              Return Member(Of ToolStripMenuItem)(oGrid.FindForm(), "mnuPopupColumnsSTime1").Text
                                          End Function)
            P.UI(Sub() P.Core.mnuPopupColumnsSTime1Click(sCaption))
            Assert.Equal(New String() {"FLA|1|2", "FLB|1|"}, ListRows(oGrid))

            P.UI(Sub() P.Core.mnuViewListClick())
            Assert.False(P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuViewList").Checked))
            P.UI(Sub() P.Core.mnuViewListClick())
            oGrid = ListGrid()
            Assert.Equal(New String() {"Symbol", "Net", "Weekly"}, P.UI(Function() oGrid.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText).ToArray()))
        Finally
            P.UI(Sub() P.Core.mnuViewListClick())
        End Try
    End Sub

    ''' <summary>
    ''' Plot on the focus list menu of a symbol's row charts it in the chart window; Plot Floating
    ''' charts it in a window of its own.
    ''' </summary>
    <Fact>
    Public Sub FocusListPlotOpensTheSymbolsChart()
        Dim oGrid As DataGridView = ShowFocusList("FocusPlot", 20, "FPA", "FPB")
        Try
            RightClickList(oGrid, 0, 1)
            P.UI(Sub() P.Core.mnuPopupFLPlotClick())
            Assert.Contains("Charted FPB", LogText())
            Assert.True(P.UI(Function() Application.OpenForms.Cast(Of Form).Any(Function(o) o.Name = "frmDirectX_1")))
            P.UI(Sub() P.Core.mnuPopupFLPlotFloatingClick())
            Assert.Equal("FPB", P.UI(Function() Application.OpenForms.Cast(Of Form).Single(Function(o) o.GetType().Name = "frmChartFloating").Text))
        Finally
            CloseCharts()
            P.UI(Sub() P.Core.mnuViewListClick())
        End Try
    End Sub

    ''' <summary>
    ''' Window > Tile Horizontal lays the Charts window and two floating charts one above the other
    ''' in the main window's client area (below its menu); Hide/Show Charts hides and shows all three.
    ''' </summary>
    <Fact>
    Public Sub WindowMenuTilesHidesAndShowsTheFloatingChartsToo()
        Dim oGrid As DataGridView = ShowFocusList("FocusTile", 20, "FTA", "FTB")
        Try
            RightClickList(oGrid, 0, 0)
            P.UI(Sub() P.Core.mnuPopupFLPlotClick())
            P.UI(Sub() P.Core.mnuPopupFLPlotFloatingClick())
            RightClickList(oGrid, 0, 1)
            P.UI(Sub() P.Core.mnuPopupFLPlotFloatingClick())
            Dim aoCharts() As Form = P.UI(Function() Application.OpenForms.Cast(Of Form).Where(Function(o) o.Name = "frmDirectX_1" OrElse o.GetType().Name = "frmChartFloating").ToArray())
            Assert.Equal(3, aoCharts.Length)

            P.UI(Sub() P.Field(Of ToolStripMenuItem)("mnuWindowTileHorizontal").PerformClick())
            Dim oArea As Drawing.Rectangle = ChartsArea()
            Dim nHeight As Integer = oArea.Height \ 3
            Assert.Equal(Enumerable.Range(0, 3).Select(Function(n) New Drawing.Rectangle(oArea.Left, oArea.Top + n * nHeight, oArea.Width, nHeight)).ToArray(), P.UI(Function() aoCharts.Select(Function(o) o.Bounds).ToArray()))

            P.UI(Sub() P.Field(Of ToolStripMenuItem)("mnuWindowHideShowCharts").PerformClick())
            Assert.DoesNotContain(True, P.UI(Function() aoCharts.Select(Function(o) o.Visible).ToArray()))
            P.UI(Sub() P.Field(Of ToolStripMenuItem)("mnuWindowHideShowCharts").PerformClick())
            Assert.DoesNotContain(False, P.UI(Function() aoCharts.Select(Function(o) o.Visible).ToArray()))
        Finally
            CloseCharts()
            P.UI(Sub() P.Core.mnuViewListClick())
        End Try
    End Sub

    ''' <summary>
    ''' Groups: two added (the second placed after the first), symbols pasted into a group named for
    ''' them, one renamed; Reset places them by name, Restore back where Backup kept them; a group
    ''' removed leaves its symbols in no group.
    ''' </summary>
    <Fact>
    Public Sub FocusListGroupsAreAddedRenamedAndTheirPlacesKept()
        Dim oGrid As DataGridView = ShowFocusList("FocusGroups", 5, "FGA")
        Try
            For Each sGroup As String In {"Tech", "Banks"}
                WithDialog(Sub() P.Core.mnuPopupAddGroupClick(), "Form",
                           Function(oDialog)
                               oDialog.Controls.OfType(Of TextBox).Single().Text = sGroup
                               oDialog.AcceptButton.PerformClick()
                               Return True
                           End Function)
            Next
            P.UI(Sub() Clipboard.SetText("FGB, FGC"))
            P.UI(Sub() P.Core.mnuPopupFLPasteSymbolsClick(IVTMDIMain.enuPasteSymbolsAction.PasteSymbolsAutoGroup))
            Assert.Equal(New String() {"FGA", "Tech", "Banks", "Group 1", "FGB", "FGC"}, ListRows(oGrid))

            RightClickList(oGrid, 0, 1)
            WithDialog(Sub() P.Core.mnuPopupRenameGroupClick(), "Form",
                       Function(oDialog)
                           oDialog.Controls.OfType(Of TextBox).Single().Text = "Energy"
                           oDialog.AcceptButton.PerformClick()
                           Return True
                       End Function)
            P.UI(Sub() P.Core.mnuEditBackupGroupsLocationClick())
            P.UI(Sub() P.Core.mnuEditResetGroupsLocationClick())
            Assert.Equal(New String() {"FGA", "Banks", "Energy", "Group 1", "FGB", "FGC"}, ListRows(oGrid))
            P.UI(Sub() P.Core.mnuEditRestoreGroupsLocationClick())
            Assert.Equal(New String() {"FGA", "Energy", "Banks", "Group 1", "FGB", "FGC"}, ListRows(oGrid))

            RightClickList(oGrid, 0, 3)
            P.UI(Sub() P.Core.mnuRemoveGroupOrSymbolClick())
            Assert.Equal(New String() {"FGA", "FGB", "FGC", "Energy", "Banks"}, ListRows(oGrid))
        Finally
            P.UI(Sub() P.Core.mnuViewListClick())
        End Try
    End Sub

    ''' <summary>
    ''' With the data feed connected (its stand-in here), the quote columns show each symbol's last
    ''' quote, blank for a symbol the feed has not quoted, and follow the feed's next quote.
    ''' </summary>
    <Fact>
    Public Sub FocusListQuoteColumnsFollowTheFeedsQuotes()
        Dim dStart As Date = Now
        ' The next quote comes 3 s after the list takes interest in the symbols.
        WithDataFeed("ListQuotes", String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd HH:mm:ss},QTA,Q,106.9,3,107.2,4{2}{0:yyyy-MM-dd HH:mm:ss},QTB,T,50,100{2}{1:yyyy-MM-dd HH:mm:ss},QTA,Q,107,5,107.3,6{2}", dStart.AddMinutes(-1), dStart.AddSeconds(1), vbLf), dStart, 3000,
                     Sub()
                         Dim oGrid As DataGridView = ShowFocusList("FocusQuotes", 5, "QTA", "QTB")
                         Try
                             P.UI(Sub()
                                      P.Core.mnuPopupColumnsBidClick()
                                      P.Core.mnuPopupColumnsAskClick()
                                      P.Core.mnuPopupColumnsBidSizeClick()
                                      P.Core.mnuPopupColumnsAskSizeClick()
                                  End Sub)
                             Dim dEnd As Date = Now.AddSeconds(20)
                             Do Until ListRows(oGrid)(0) = "QTA|107|107.3|5|6" OrElse Now > dEnd
                                 Threading.Thread.Sleep(100)
                             Loop
                             Assert.Equal(New String() {"QTA|107|107.3|5|6", "QTB||||"}, ListRows(oGrid))
                         Finally
                             P.UI(Sub() P.Core.mnuViewListClick())
                         End Try
                     End Sub)
    End Sub

    ''' <summary>
    ''' With the data feed connected, the Last column of two symbols never charted (no bars in their
    ''' files) shows the feed's last trade of each, then follows the feed's next trade.
    ''' </summary>
    <Fact>
    Public Sub FocusListLastColumnShowsAndFollowsTheFeedsTrades()
        ' Midday of the last weekday, whatever the clock says: the day's trades before it are the feed's history.
        Dim dStart As Date = Today.AddHours(12)
        Do While dStart.DayOfWeek = DayOfWeek.Saturday OrElse dStart.DayOfWeek = DayOfWeek.Sunday
            dStart = dStart.AddDays(-1)
        Loop
        ' The next trade comes 4 s after the list takes interest in the symbols.
        WithDataFeed("ListTrades", String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd} 10:00:00,LTA,T,20,100{2}{0:yyyy-MM-dd} 10:00:00,LTB,T,30,100{2}{1:yyyy-MM-dd HH:mm:ss},LTA,T,20.5,100{2}", dStart, dStart.AddSeconds(1), vbLf), dStart, 4000,
                     Sub()
                         Dim oGrid As DataGridView = ShowFocusList("FocusLast", 0, "LTA", "LTB")
                         Try
                             P.UI(Sub() P.Core.mnuPopupColumnsLastPriceClick())
                             For Each asRows As String() In {New String() {"LTA|20", "LTB|30"}, New String() {"LTA|20.5", "LTB|30"}}
                                 Dim dEnd As Date = Now.AddSeconds(20)
                                 Do Until ListRows(oGrid).SequenceEqual(asRows) OrElse Now > dEnd
                                     Threading.Thread.Sleep(100)
                                 Loop
                                 Assert.Equal(asRows, ListRows(oGrid))
                             Next
                         Finally
                             P.UI(Sub() P.Core.mnuViewListClick())
                         End Try
                     End Sub)
    End Sub

    ''' <summary>
    ''' Add to Watch List on the list's menu puts the symbol on the alert manager's watch list and
    ''' in the profile's WatchList table (its type as a number); the log says it was added.
    ''' </summary>
    <Fact>
    Public Sub FocusListAddsASymbolToTheWatchList()
        Dim oGrid As DataGridView = ShowFocusList("FocusWatch", 5, "FWA")
        Try
            RightClickList(oGrid, 0, 0)
            P.UI(Sub() P.Core.mnuPopupAddToWatchListClick())
            Assert.Equal({"FWA", "1"}, P.UI(Function() ProfileRow("SELECT [Symbol], [Type] FROM [WatchList]")))
            Assert.Contains("Symbol FWA added to the watch list", LogText())
        Finally
            P.UI(Sub() P.Core.mnuViewListClick())
        End Try
    End Sub

End Class
