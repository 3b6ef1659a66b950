''' <summary>
''' The focus list windows (View > List and List2): each is a window of the main window (frmDirectX)
''' holding the chart core's list (039 VTCore80 CFocusList) of the open profile's groups and
''' symbols. A right click on a list opens its window's focus list menu or, on a column's header,
''' its columns menu; their commands come here and go to the list last used. Edit > Backup,
''' Restore and Reset Groups Location keep, bring back and reset the places of the groups.
''' </summary>
Partial Public Class CVTMDIMain

    Friend Const LIST_WINDOW_ID As Short = 2
    Friend Const LIST2_WINDOW_ID As Short = 3

    ''' <summary>
    ''' The lists shown, by window id, and the one whose menu was used last.
    ''' </summary>
    Private ReadOnly moFocusLists As New Dictionary(Of Short, Object)
    Private ReadOnly moFocusListWindows As New Dictionary(Of Short, IWindowInfo)
    Private mnActiveList As Short
    ''' <summary>
    ''' The window id of the last floating chart (Plot Floating); they count up from 100.
    ''' </summary>
    Private mnFloatingChartID As Short = 99

    Private Shared Function IsListWindow(ByVal nWindowID As Short) As Boolean
        Return nWindowID = LIST_WINDOW_ID OrElse nWindowID = LIST2_WINDOW_ID
    End Function

    ''' <summary>
    ''' Opens the list window (its list on the open profile; its Trade Basket and Close Basket
    ''' follow the trade throttle's licence), or closes it when it is open.
    ''' </summary>
    Private Sub ToggleFocusList(ByVal nWindowID As Short, ByVal sTitle As String)
        If moFocusLists.ContainsKey(nWindowID) Then
            Dim oOpen As IWindowInfo = moFocusListWindows(nWindowID)
            ListWindowClosed(nWindowID)
            moUI.CloseForm(oOpen)
            Exit Sub
        End If
        Dim oList As Object = CoreObject("CFocusList", "ToggleFocusList")
        If oList Is Nothing Then Exit Sub
        Dim oWindow As IWindowInfo = moUI.CreateDirectXForm(nWindowID, sTitle)
        CType(oWindow, IVTMDIMainUIPopup).mnuPopupTradeBasketVisible = AuthorizedTradeThrottle
        oList.Initialize(CType(oWindow, Control), nWindowID - LIST_WINDOW_ID + 1)
        Dim oSink As New CFocusListSink With {.Core = Me, .WindowID = nWindowID}
        For Each sEvent As String In {"MenuRequested", "SymbolOpened"}
            Dim oEvent As Reflection.EventInfo = oList.GetType().GetEvent(sEvent)
            oEvent.AddEventHandler(oList, [Delegate].CreateDelegate(oEvent.EventHandlerType, oSink, sEvent))
        Next
        AddHandler CType(oWindow, Form).FormClosed, Sub() ListWindowClosed(nWindowID)
        moFocusListWindows(nWindowID) = oWindow
        moFocusLists(nWindowID) = oList
        mnActiveList = nWindowID
        UpdateListMenus()
    End Sub

    ''' <summary>
    ''' The list of a window closed (by the menu or the user) is let go.
    ''' </summary>
    Private Sub ListWindowClosed(ByVal nWindowID As Short)
        Dim oList As Object = Nothing
        If Not moFocusLists.TryGetValue(nWindowID, oList) Then Exit Sub
        moFocusLists.Remove(nWindowID)
        moFocusListWindows.Remove(nWindowID)
        oList.Terminate()
        UpdateListMenus()
    End Sub

    Private Sub UpdateListMenus()
        moUI.mnuViewListChecked = moFocusLists.ContainsKey(LIST_WINDOW_ID)
        moUI.mnuViewList2Checked = moFocusLists.ContainsKey(LIST2_WINDOW_ID)
    End Sub

    ''' <summary>
    ''' The lists show the open profile anew (its symbols, groups, results or data changed).
    ''' </summary>
    Friend Sub RefreshFocusLists()
        For Each oList As Object In moFocusLists.Values
            oList.Refresh()
        Next
    End Sub

    ''' <summary>
    ''' A list's right click and double click (its events, joined late as the chart core is).
    ''' </summary>
    Private Class CFocusListSink
        Public Core As CVTMDIMain
        Public WindowID As Short

        Public Sub MenuRequested(ByVal bColumns As Boolean)
            Core.mnActiveList = WindowID
            Dim oPopup As IVTMDIMainUIPopup = CType(Core.moFocusListWindows(WindowID), IVTMDIMainUIPopup)
            If bColumns Then oPopup.PopupColumnsMenu() Else oPopup.PopupFLMenu()
        End Sub

        Public Sub SymbolOpened()
            Core.mnActiveList = WindowID
            Core.mnuPopupFLPlotClick()
        End Sub
    End Class

    ''' <summary>
    ''' The list whose menu was used last; Nothing when no list is open.
    ''' </summary>
    Private Function ActiveFocusList() As Object
        Dim oList As Object = Nothing
        If Not moFocusLists.TryGetValue(mnActiveList, oList) AndAlso moFocusLists.Count > 0 Then oList = moFocusLists.Values.First()
        Return oList
    End Function

    ''' <summary>
    ''' The columns menu's choice: the column is added to the list.
    ''' </summary>
    Private Sub AddFocusListColumn(ByVal sKey As String)
        Dim oList As Object = ActiveFocusList()
        If oList IsNot Nothing Then oList.AddColumn(sKey)
    End Sub

    ''' <summary>
    ''' The symbols go into the profile (those it lacks, as US stocks) and into the group; every
    ''' list shows them. The number of symbols taken.
    ''' </summary>
    Private Function FocusListSymbolsChanged(ByVal asSymbols As IEnumerable(Of String), ByVal sGroup As String) As Integer
        Dim nAdded As Integer
        For Each sSymbol As String In asSymbols
            sSymbol = sSymbol.Trim().ToUpperInvariant()
            If sSymbol.Length = 0 OrElse Not SignalWatch_AddSymbol(sSymbol, "US", "", enuSymbolType.enuSymbolTypeStock) Then Continue For
            VTCoreFocusList().GetMethod("SetSymbolGroup").Invoke(Nothing, New Object() {sSymbol, sGroup})
            nAdded += 1
        Next
        RefreshFocusLists()
        Return nAdded
    End Function

    ''' <summary>
    ''' The list's class, for its shared members (the profile's groups).
    ''' </summary>
    Private Function VTCoreFocusList() As Type
        Return FindProgIdType("VTCore80.CFocusList")
    End Function

    Private Function GroupsCall(ByVal sMember As String, ByVal ParamArray aoArgs() As Object) As Object
        Dim tList As Type = VTCoreFocusList()
        If tList Is Nothing OrElse msProfilePath.Length = 0 Then
            If tList Is Nothing Then TellNotInstalled(sMember, "039 VTCore80 CFocusList")
            Return Nothing
        End If
        Dim oResult As Object = tList.GetMethod(sMember).Invoke(Nothing, aoArgs)
        RefreshFocusLists()
        Return oResult
    End Function

#Region "Focus list menu"

    Private Sub PlotFocusListSymbol(ByVal bFloating As Boolean)
        Dim oList As Object = ActiveFocusList()
        If oList Is Nothing OrElse CStr(oList.SelectedSymbol).Length = 0 Then Exit Sub
        If bFloating Then
            ShowFloatingChart(CStr(oList.SelectedSymbol))
        Else
            ReplaceChart(CStr(oList.SelectedSymbol), True, False)
        End If
    End Sub

    ''' <summary>
    ''' New symbols typed by the user (separated by commas or spaces) go into the selected group.
    ''' </summary>
    Private Sub AddFocusListSymbols()
        Dim oList As Object = ActiveFocusList()
        If oList Is Nothing OrElse msProfilePath.Length = 0 Then Exit Sub
        Dim sSymbols As String = InputBox(TL("Symbols to add (separated by commas or spaces):"), TL("Add Symbol"), "")
        FocusListSymbolsChanged(sSymbols.Split(New Char() {","c, " "c, ";"c}, StringSplitOptions.RemoveEmptyEntries), CStr(oList.SelectedGroup))
    End Sub

    ''' <summary>
    ''' The symbols on the clipboard (one a line, or separated by commas, tabs or spaces) go into the
    ''' selected group, a new group the user names, or a new group named for them.
    ''' </summary>
    Private Sub PasteFocusListSymbols(ByVal nAction As IVTMDIMain.enuPasteSymbolsAction)
        Dim oList As Object = ActiveFocusList()
        If oList Is Nothing OrElse msProfilePath.Length = 0 OrElse Not Clipboard.ContainsText() Then Exit Sub
        Dim asSymbols() As String = Clipboard.GetText().Split(New Char() {","c, " "c, ";"c, vbTab(0), vbCr(0), vbLf(0)}, StringSplitOptions.RemoveEmptyEntries)
        Dim sGroup As String = CStr(oList.SelectedGroup)
        Select Case nAction
            Case IVTMDIMain.enuPasteSymbolsAction.PasteSymbolsNewGroup
                sGroup = InputBox(TL("Name of the new group:"), TL("Paste Symbols"), CStr(GroupsCall("NewGroupName"))).Trim()
                If Not CBool(GroupsCall("AddGroup", sGroup)) Then Exit Sub
            Case IVTMDIMain.enuPasteSymbolsAction.PasteSymbolsAutoGroup
                sGroup = CStr(GroupsCall("NewGroupName"))
                GroupsCall("AddGroup", sGroup)
        End Select
        Log("Pasted {0} symbols into the focus list", FocusListSymbolsChanged(asSymbols, sGroup))
    End Sub

    Private Sub AddFocusListGroup()
        If ActiveFocusList() Is Nothing Then Exit Sub
        Dim sGroup As String = InputBox(TL("Name of the new group:"), TL("Add Group"), CStr(GroupsCall("NewGroupName")))
        If sGroup.Trim().Length > 0 AndAlso Not CBool(GroupsCall("AddGroup", sGroup)) Then MsgBox(TL("There is a group %1 already.", sGroup), MsgBoxStyle.Information, TL("Add Group"))
    End Sub

    Private Sub RenameFocusListGroup()
        Dim oList As Object = ActiveFocusList()
        If oList Is Nothing OrElse CStr(oList.SelectedGroup).Length = 0 Then Exit Sub
        Dim sName As String = InputBox(TL("New name of the group %1:", CStr(oList.SelectedGroup)), TL("Rename Group"), CStr(oList.SelectedGroup))
        If sName.Trim().Length > 0 AndAlso Not CBool(GroupsCall("RenameGroup", CStr(oList.SelectedGroup), sName)) Then MsgBox(TL("There is a group %1 already.", sName), MsgBoxStyle.Information, TL("Rename Group"))
    End Sub

    ''' <summary>
    ''' The selected symbol goes from the profile, or the selected group from the list (its symbols
    ''' stay, in no group).
    ''' </summary>
    Private Sub RemoveFocusListGroupOrSymbol()
        Dim oList As Object = ActiveFocusList()
        If oList Is Nothing OrElse msProfilePath.Length = 0 Then Exit Sub
        Dim sSymbol As String = CStr(oList.SelectedSymbol)
        If sSymbol.Length > 0 Then
            Dim rs As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset(FOCUS_LIST_TABLE)
            Do While Not rs.EOF
                If String.Equals(CStr(rs.Fields("Symbol").Value), sSymbol, StringComparison.OrdinalIgnoreCase) Then rs.Delete()
                rs.MoveNext()
            Loop
            rs.Close()
            Log("Symbol {0} removed from {1}", sSymbol, msProfilePath)
            RefreshFocusLists()
        ElseIf CStr(oList.SelectedGroup).Length > 0 Then
            GroupsCall("RemoveGroup", CStr(oList.SelectedGroup))
        End If
    End Sub

    ''' <summary>
    ''' The selected symbol goes on the alert manager's watch list (037).
    ''' </summary>
    Private Sub AddFocusListSymbolToWatchList()
        Dim oList As Object = ActiveFocusList()
        If oList Is Nothing Then Exit Sub
        Dim oRow As Dictionary(Of String, Object) = FocusListRow(CStr(oList.SelectedSymbol), "")
        If oRow Is Nothing Then Exit Sub
        Dim tSymbol As tSymbol
        tSymbol.sSymbol = CStr(oRow("Symbol"))
        tSymbol.sCountry = CStr(oRow("Country"))
        tSymbol.sExchange = CStr(oRow("ExchangeName"))
        tSymbol.nSymbolType = CType(CInt(oRow("Type")), enuSymbolType)
        If ProgramAlertManager.AddWatchListItem(tSymbol) Then
            Log("Symbol {0} added to the watch list", tSymbol.sSymbol)
        Else
            Log("[Error] Symbol {0} could not be added to the watch list", tSymbol.sSymbol)
        End If
    End Sub

    ''' <summary>
    ''' Plot Floating: the symbol's chart in a window of its own (039 frmChartFloating) beside the
    ''' main window, drawn as the chart window's chart is; Window > Close All Charts closes it.
    ''' </summary>
    Private Sub ShowFloatingChart(ByVal sSymbol As String)
        Dim frm As Form = CType(CoreObject("frmChartFloating", "mnuPopupFLPlotFloatingClick"), Form)
        If frm Is Nothing Then Exit Sub
        mnFloatingChartID = CShort(mnFloatingChartID + 1)
        Dim nWindowID As Short = mnFloatingChartID
        frm.Text = sSymbol
        frm.Show()
        ' The chart of the window shows this symbol; the chart window's symbol stays.
        Dim sCharted As String = msChartSymbol
        msChartSymbol = sSymbol
        HandleCreated(nWindowID, frm.Handle.ToInt32)
        msChartSymbol = sCharted
        AddHandler frm.Paint, Sub() If moChartViews.ContainsKey(nWindowID) Then RenderChartView(moChartViews(nWindowID))
        AddHandler frm.Resize, Sub() FormResize(nWindowID)
        ' A chart window as the Charts window is: the Window menu tiles, hides and shows it too.
        moWindows(nWindowID) = CType(frm, IWindowInfo)
        AddHandler frm.FormClosed, Sub()
                                       moWindows.Remove(nWindowID)
                                       DropChartView(nWindowID)
                                   End Sub
        Log("Charted {0} floating", sSymbol)
    End Sub

    Private Sub ShowFocusListDataSource()
        Dim oList As Object = ActiveFocusList()
        If oList Is Nothing OrElse CStr(oList.SelectedSymbol).Length = 0 Then Exit Sub
        MsgBox(CStr(oList.DataSourceText()), MsgBoxStyle.Information, TL("Data Source"))
    End Sub

#End Region

End Class
