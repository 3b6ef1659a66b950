''' <summary>
''' The menus, area by area: each member names the part that holds its job and goes there; when
''' that part is not in the program's folder, it says so (TellNotInstalled).
''' </summary>
Partial Public Class CVTMDIMain

    ''' <summary>
    ''' Tells the user (and the log) that the menu's part is not in the program's folder.
    ''' </summary>
    Private Sub TellNotInstalled(ByVal sMember As String, ByVal sPart As String)
        ' The log line names the calling handler (sMember) while the user sees only the part, so
        ' each handler passes its own name as the first argument to tell log lines apart.
        Log("[Info] {0}: {1} is not joined yet", sMember, sPart)
        ' TL translates the template and then puts sPart in place of %1, so the part's name is
        ' shown untranslated.
        MsgBox(TL("This command needs %1, which is not installed yet.", sPart), MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' A new object of a class of the chart core (039 VTCore80) when that part is in the program's
    ''' folder; otherwise Nothing, and the user is told (TellNotInstalled).
    ''' </summary>
    Private Function CoreObject(ByVal sClass As String, ByVal sMember As String) As Object
        ' The type is looked up by its ProgId before anything is created, so a missing part ends
        ' in a message rather than in an error from CreateObject; every caller must test the
        ' result for Nothing and leave.
        If FindProgIdType("VTCore80." & sClass) Is Nothing Then
            TellNotInstalled(sMember, "039 VTCore80 " & sClass)
            Return Nothing
        End If
        ' The object is created late-bound and returned as Object, so the members the callers use
        ' on it (ShowMe, ShowVB6, Display, EditChartOptions) are found only at run time, and a
        ' wrong name or argument list shows up only when the menu item is clicked.
        Return CreateObject("VTCore80." & sClass)
    End Function

#Region "Edit menu"

    ''' <summary>
    ''' The brokers' settings (037 CBrokerManager.EditSettings): connections, default broker and
    ''' options; the engine connects the default broker the user chose.
    ''' </summary>
    Public Sub mnuEditBrokerSettingsClick() Implements IVTMDIMain.mnuEditBrokerSettingsClick
        ' The broker manager owns the dialog and what follows from it; nothing on this side is
        ' refreshed or checked afterwards.
        goBrokerManager.EditSettings()
    End Sub

    ''' <summary>
    ''' The trade plan templates (047 ITradePlanManager.ManageTemplates) of the connected broker, or
    ''' the program's own while none is connected.
    ''' </summary>
    Public Sub mnuEditTradePlansClick() Implements IVTMDIMain.mnuEditTradePlansClick
        ' Starts empty so that a False result with no text from the manager shows no message at
        ' all.
        Dim sError As String = String.Empty
        ' A message appears only when ManageTemplates returns False and has also filled sError; a
        ' True result, or False with an empty sError, ends silently.
        If Not CurrentTradePlans().ManageTemplates(True, sError) AndAlso sError.Length > 0 Then
            MsgBox(sError, MsgBoxStyle.Information, TL("Trade Plans"))
        End If
    End Sub

    ''' <summary>
    ''' Chooses the trade plan manager that every trade-plan item here uses: the broker manager's
    ''' TradePlanManager when it is set, otherwise GlobalTradePlanManager. Callers call members on
    ''' the result without testing it, so GlobalTradePlanManager has to be set whenever no broker
    ''' manager is connected.
    ''' </summary>
    Private Function CurrentTradePlans() As ITradePlanManager
        Dim oTradePlans As ITradePlanManager = goBrokerManager.TradePlanManager
        If oTradePlans Is Nothing Then oTradePlans = goBrokerManager.GlobalTradePlanManager
        Return oTradePlans
    End Function

    ''' <summary>
    ''' The pattern settings of the open profile, in the dialog the licence allows (009
    ''' CPatternManager.EditSettings), for daily bars; the manager saves them in the profile.
    ''' </summary>
    Public Sub mnuEditPatternsClick() Implements IVTMDIMain.mnuEditPatternsClick
        ' Both flags are filled by EditSettings through its arguments; here they only reach the
        ' log, and nothing is redrawn or reloaded because of them.
        Dim bChangedPatterns As Boolean
        Dim bChangedDisplay As Boolean

        ' The periodicity is fixed at daily here, whatever time frame the charts show.
        goPatternMgr.EditSettings(enuPeriodicity.enuPeriodDaily, 1, bChangedPatterns, bChangedDisplay)
        Log("Pattern settings edited: patterns changed {0}, display changed {1}", bChangedPatterns, bChangedDisplay)
    End Sub

    Public Sub mnuEditToDoListClick() Implements IVTMDIMain.mnuEditToDoListClick
        EditStrategies()
    End Sub

    ''' <summary>
    ''' The Elite Trader accounts of the connected broker (037 EditEliteTraderSettings), under the
    ''' Elite Trader licence.
    ''' </summary>
    Public Sub mnuEditEliteTraderClick() Implements IVTMDIMain.mnuEditEliteTraderClick
        ' The licence is checked before the broker manager is asked for anything, so without
        ' AuthorizedEliteTrader the settings dialog never opens; the user gets a message and the
        ' log an [Info] line.
        If Not AuthorizedEliteTrader Then
            Log("[Info] Elite Trader is not licensed")
            MsgBox(TL("Elite Trader is not licensed on this computer."), MsgBoxStyle.Information, TL("Elite Trader"))
            Exit Sub
        End If
        goBrokerManager.EditEliteTraderSettings()
    End Sub

    ''' <summary>
    ''' The vote time frames of the open profile (039 frmTimeframes on the profile's settings). The
    ''' voting engine (018) reads them anew when they changed.
    ''' </summary>
    Public Sub mnuEditVotePCsClick() Implements IVTMDIMain.mnuEditVotePCsClick
        ' With no open profile (an empty ProfilePath) the command returns at once and nothing is
        ' shown.
        If ProfilePath.Length = 0 Then Exit Sub
        ' Nothing means 039 is not in the folder; CoreObject has already told the user and the
        ' log.
        Dim frm As Object = CoreObject("frmTimeframes", "mnuEditVotePCsClick")
        If frm Is Nothing Then Exit Sub
        Dim bDirty As Boolean
        ' bDirty is read after the call, so ShowMe must set it through its argument; left
        ' untouched it stays False and nothing is reloaded.
        frm.ShowMe(ProfilePath, bDirty)
        ' The form is disposed as soon as ShowMe returns; bDirty is a local, so its value survives
        ' the disposal.
        frm.Dispose()
        If bDirty Then Log("[Info] The vote time frames of {0} changed", ProfilePath)
        ' VoteTimeframesChanged runs only when the form reported a change, after the form is gone,
        ' so an unchanged dialog costs the voting engine no new read.
        If bDirty Then VoteTimeframesChanged()
    End Sub

    ''' <summary>
    ''' The script IDE (028 VTVBA80), made at the program's start with its global scripts built.
    ''' </summary>
    Private Sub StartScriptIDE()
        ' Once goIDE exists the IDE is not built again, so the global scripts are compiled only on
        ' the first call.
        If VTVBA80.goIDE IsNot Nothing Then Exit Sub
        ' goIDE is not assigned here, yet mnuEditVBAClick reads VTVBA80.goIDE right after this
        ' call, so building CIDE and compiling its globals has to leave goIDE set.
        Dim oIDE As New VTVBA80.CIDE
        oIDE.InitCompileGlobals()
    End Sub

    ''' <summary>
    ''' The script IDE opens on a script. Without the Pro licence (037 CSecurity.AuthorizedPRO) the
    ''' scripts open read-only.
    ''' </summary>
    Public Sub mnuEditVBAClick() Implements IVTMDIMain.mnuEditVBAClick
        ' The first click pays for building the IDE and compiling the global scripts; later clicks
        ' only show it.
        StartScriptIDE()
        ' The licence flag is passed on every call, so a licence that changes while the program
        ' runs takes effect the next time the IDE is shown.
        VTVBA80.goIDE.ShowIDE(AuthorizedPRO)
    End Sub

    Public Sub mnuExchangeEditClick() Implements IVTMDIMain.mnuExchangeEditClick
        ' A new exchange manager is made on each click, opened on the configuration database path;
        ' nothing is kept between clicks.
        Dim oExchangeMgr As New VTExchangeMgr80.CExchangeMgr(goGlobals.ConfigDatabasePath)
        ' moUI is cast to IWin32Window so the dialog gets the main window as its owner; CType
        ' throws InvalidCastException at run time if moUI does not implement that interface.
        oExchangeMgr.EditExchanges(CType(moUI, IWin32Window))
    End Sub

    Public Sub mnuHolidayEditClick() Implements IVTMDIMain.mnuHolidayEditClick
        ' Same steps as the exchanges item, on a manager of its own.
        Dim oExchangeMgr As New VTExchangeMgr80.CExchangeMgr(goGlobals.ConfigDatabasePath)
        oExchangeMgr.EditHolidays(CType(moUI, IWin32Window))
    End Sub

    Public Sub mnuEditTransformClick() Implements IVTMDIMain.mnuEditTransformClick
        EditTransform()
    End Sub

    Public Sub mnuEditDataSettingsClick() Implements IVTMDIMain.mnuEditDataSettingsClick
        EditDataSettings()
    End Sub

    Public Sub mnuEditBackupGroupsLocationClick() Implements IVTMDIMain.mnuEditBackupGroupsLocationClick
        ' GroupsCall receives the operation by name; the backup, restore and reset items differ
        ' only in this string, so its spelling must match what GroupsCall expects.
        GroupsCall("BackupGroupsLocation")
    End Sub

    Public Sub mnuEditRestoreGroupsLocationClick() Implements IVTMDIMain.mnuEditRestoreGroupsLocationClick
        GroupsCall("RestoreGroupsLocation")
    End Sub

    Public Sub mnuEditResetGroupsLocationClick() Implements IVTMDIMain.mnuEditResetGroupsLocationClick
        GroupsCall("ResetGroupsLocation")
    End Sub

    Public Sub mnuEditMapOptionsClick() Implements IVTMDIMain.mnuEditMapOptionsClick
        ' This item has no ProgId lookup: each click ends in the not-installed message.
        TellNotInstalled("mnuEditMapOptionsClick", "039 VTCore80 frmEditMapProperties")
    End Sub

    ''' <summary>
    ''' The chart options of the default template (039 frmChartOptions); the charts on it show the
    ''' changes.
    ''' </summary>
    Public Sub mnuEditChartOptionsClick() Implements IVTMDIMain.mnuEditChartOptionsClick
        ' The chart template manager comes from 039 through CoreObject; without it the user has
        ' already been told.
        Dim oTemplates As Object = CoreObject("CChartTemplateMgr", "mnuEditChartOptionsClick")
        If oTemplates Is Nothing Then Exit Sub
        ' An empty template name is passed, and RenderCharts runs whether or not the user changed
        ' anything, because EditChartOptions reports nothing back here.
        oTemplates.EditChartOptions("", CType(moUI, IWin32Window))
        RenderCharts()
    End Sub

    Public Sub mnuEditNewLeadingIndicatorClick() Implements IVTMDIMain.mnuEditNewLeadingIndicatorClick
        ' Like the map options item, this always ends in the not-installed message.
        TellNotInstalled("mnuEditNewLeadingIndicatorClick", "039 VTCore80 frmAddLeadingIndicator")
    End Sub

    Public Sub mnuEditLeadingIndicatorClick() Implements IVTMDIMain.mnuEditLeadingIndicatorClick
        TellNotInstalled("mnuEditLeadingIndicatorClick", "039 VTCore80 frmEditClockOptions")
    End Sub

#End Region

#Region "View menu"

    ''' <summary>
    ''' The default broker's window on its accounts (037 ShowAccountInfo, 046 frmBrokerManager).
    ''' </summary>
    Public Sub mnuViewBrokerageClick() Implements IVTMDIMain.mnuViewBrokerageClick
        ' The View menu's check mark is set after the window opens; nothing in this handler clears
        ' it again.
        goBrokerManager.ShowAccountInfo()
        moUI.mnuViewBrokerageChecked = True
    End Sub

    ''' <summary>
    ''' The quick trade panel (047 ShowQuickTrade) on the charted symbol's bars of the main time
    ''' frame (Nothing while no symbol is charted or its data is not there).
    ''' </summary>
    Public Sub mnuViewQuickTradeClick() Implements IVTMDIMain.mnuViewQuickTradeClick
        ' Stays Nothing unless a focus-list row for the charted symbol is found, and
        ' ShowQuickTrade is then given Nothing.
        Dim oDP As CNSDPBase = Nothing
        ' The row is found by msChartSymbol alone, with an empty second argument.
        Dim oRow As Dictionary(Of String, Object) = FocusListRow(msChartSymbol, "")
        ' The row's Symbol, Country, ExchangeName and Type columns pick the data provider, Type
        ' being stored as a number and turned into enuSymbolType; periodicity and compression are
        ' the global main time frame, not values from the row.
        If oRow IsNot Nothing Then oDP = goBrokerManager.DataManager.GetDP(CStr(oRow("Symbol")), CStr(oRow("Country")), CStr(oRow("ExchangeName")), CType(CInt(oRow("Type")), enuSymbolType), goGlobals.MainPeriodicity, goGlobals.MainCompression)
        ' The panel opens on the manager CurrentTradePlans picks, so with no broker connected it
        ' belongs to the program's own trade plans.
        CurrentTradePlans().ShowQuickTrade(oDP)
    End Sub

    ''' <summary>
    ''' The default broker's window on its positions (037 ShowPositionInfo).
    ''' </summary>
    Public Sub mnuViewPositionsClick() Implements IVTMDIMain.mnuViewPositionsClick
        goBrokerManager.ShowPositionInfo()
        moUI.mnuViewPositionsChecked = True
    End Sub

    ''' <summary>
    ''' The fulcrums of the connected broker's trade plans (047 IFulcrumManager.ShowFulcrumList).
    ''' </summary>
    Public Sub mnuViewFulcrumManagerClick() Implements IVTMDIMain.mnuViewFulcrumManagerClick
        ' FulcrumManager is used without a test for Nothing, on the same manager the other
        ' trade-plan items use.
        CurrentTradePlans().FulcrumManager.ShowFulcrumList()
    End Sub

    ''' <summary>
    ''' The trade throttle of the connected broker's trade plans (047 ShowTradeThrottle).
    ''' </summary>
    Public Sub mnuViewTradeThrottleClick() Implements IVTMDIMain.mnuViewTradeThrottleClick
        CurrentTradePlans().ShowTradeThrottle()
    End Sub

    ''' <summary>
    ''' How fast the chart window's surface draws (010 CGDIPlus) with its chart: the chart window
    ''' (opened when closed) is rendered CHECK_SPEED_FRAMES times and the frames a second are told
    ''' and logged.
    ''' </summary>
    Public Sub mnuViewCheckSpeedClick() Implements IVTMDIMain.mnuViewCheckSpeedClick
        ' With 50 frames, a run of 2 seconds gives 50 / 2 = 25 frames a second.
        Const CHECK_SPEED_FRAMES As Integer = 50
        ' If no window with CHARTS_WINDOW_ID is registered in moWindows, the chart window is
        ' opened through its own View handler first, so RenderChartFrames has a window to draw.
        If Not moWindows.ContainsKey(CHARTS_WINDOW_ID) Then mnuViewChartsClick()
        ' RenderChartFrames draws the frames and hands back the stopwatch that timed them; the
        ' elapsed time is read only after it returns.
        Dim oWatch As Stopwatch = RenderChartFrames(CHARTS_WINDOW_ID, CHECK_SPEED_FRAMES)

        ' The seconds are floored at 0.001 so a very short run cannot divide by zero: 50 frames in
        ' 0.8 s give 62.5 a second, while a run shorter than 1 ms counts as 1 ms and gives 50000.
        Dim fFramesPerSecond As Double = CHECK_SPEED_FRAMES / Math.Max(oWatch.Elapsed.TotalSeconds, 0.001)
        ' The {2:0} format writes the rate as a whole number, so the log and the message below
        ' show the same rounded value.
        Log("Video speed: {0} frames in {1} ms, {2:0} frames a second", CHECK_SPEED_FRAMES, oWatch.ElapsedMilliseconds, fFramesPerSecond)
        ' Format with "0" rounds the same way, for example 62.4 shows as 62, and TL puts it in
        ' place of %1.
        MsgBox(TL("The chart window draws %1 frames a second.", Format(fFramesPerSecond, "0")), MsgBoxStyle.Information, TL("Check Video Card Speed"))
    End Sub

    Public Sub mnuViewListClick() Implements IVTMDIMain.mnuViewListClick
        ' Both list items go through ToggleFocusList; only the window id and the translated
        ' caption differ.
        ToggleFocusList(LIST_WINDOW_ID, TL("List"))
    End Sub

    Public Sub mnuViewList2Click() Implements IVTMDIMain.mnuViewList2Click
        ToggleFocusList(LIST2_WINDOW_ID, TL("List 2"))
    End Sub

    Public Sub mnuViewPatternsFeatureClick() Implements IVTMDIMain.mnuViewPatternsFeatureClick
        ' The feature is switched on or off by TogglePatternsFeature; this handler keeps no state
        ' of its own.
        TogglePatternsFeature()
    End Sub

    Public Sub mnuViewResetClick() Implements IVTMDIMain.mnuViewResetClick
        ResetChartViews()
    End Sub

#End Region

#Region "Tools menu"

    ''' <summary>
    ''' The manager and the feed adapter are bound only by these ProgId strings at run time, so a
    ''' misspelt or unregistered one surfaces as a CreateObject error when connecting.
    ''' </summary>
    Private Const RT_MANAGER_PROGID As String = "VTRTManager50.RTManager"
    Private Const RT_FEED_PROGID As String = "VTNaneXX80.RTNanexx"
    ''' <summary>
    ''' Passed as the last argument of Initialize when connecting.
    ''' </summary>
    Private Const RT_CONNECT_TIMEOUT As Short = 30

    ''' <summary>
    ''' The real-time manager (VTRTManager80.RTManager) while the data feed is connected.
    ''' </summary>
    Private moRTManager As Object

    ''' <summary>
    ''' The Tools menu opens: its items are left as they are.
    ''' </summary>
    Public Sub mnuToolsClick() Implements IVTMDIMain.mnuToolsClick
    End Sub

    Public Sub mnuToolsOptionsClick() Implements IVTMDIMain.mnuToolsOptionsClick
        ' Same pattern as the other 039 forms: created through CoreObject, and the handler stops
        ' when the part is missing.
        Dim frm As Object = CoreObject("frmOptions", "mnuToolsOptionsClick")
        If frm Is Nothing Then Exit Sub
        ' ShowVB6 is called late-bound, and the form is disposed as soon as it returns.
        frm.ShowVB6()
        frm.Dispose()
    End Sub

    Public Sub mnuToolsImportPriorSettingsClick() Implements IVTMDIMain.mnuToolsImportPriorSettingsClick
        ' The import is left wholly to ImportPriorSettings; no menu state changes here.
        ImportPriorSettings()
    End Sub

    ''' <summary>
    ''' MoneyZone (035/029) goes on the active chart under its licence (037 CSecurity.AuthorizedMoneyZone).
    ''' </summary>
    Public Sub mnuToolsMoneyZoneClick() Implements IVTMDIMain.mnuToolsMoneyZoneClick
        ' A missing Security object counts as unlicensed, and OrElse keeps AuthorizedMoneyZone
        ' from being called on Nothing.
        If Security Is Nothing OrElse Not Security.AuthorizedMoneyZone() Then
            Log("[Info] MoneyZone is not licensed")
            MsgBox(TL("MoneyZone is not licensed on this computer."), MsgBoxStyle.Information, TL("MoneyZone"))
            Exit Sub
        End If
        ShowMoneyZone()
    End Sub

    ''' <summary>
    ''' Connect to Datafeed: the real-time manager (043, created by its ProgId) loads the feed adapter
    ''' (VTNaneXX80.RTNanexx, by its ProgId too), which connects to the feed's servers that
    ''' [DalrizaRT] of DALRIZA.INI names. Its events come to CRTFeedEvents on this thread. Connected
    ''' already, it connects anew (the manager takes Initialize once after CreateObject).
    ''' </summary>
    Public Sub mnuToolsInitializeDatafeedClick() Implements IVTMDIMain.mnuToolsInitializeDatafeedClick
        ' An existing connection goes through the Disconnect handler first, so the old manager is
        ' unsubscribed and destroyed before a new one replaces moRTManager.
        If moRTManager IsNot Nothing Then mnuToolsDisconnectClick()
        ' A new manager for each connect; if the ProgId is not registered CreateObject throws, and
        ' moRTManager keeps the Nothing the disconnect left.
        moRTManager = CreateObject(RT_MANAGER_PROGID)
        ' The feed adapter is made inside the manager, with an empty first argument, before any
        ' events are subscribed.
        moRTManager.CreateObject("", RT_FEED_PROGID)
        ' Events are subscribed before Initialize, so the events of the connection itself already
        ' reach CRTFeedEvents.
        moRTManager.EventsSubscribe(New CRTFeedEvents)
        ' The data server receives the manager before the connection starts; the disconnect clears
        ' this reference before it destroys the manager.
        VTProcess80.modMain.goDataServer.RTManager = moRTManager
        ' VendorName comes from the manager once the adapter is loaded, so the log shows the
        ' vendor before the connection is tried.
        Log("Connecting to the data feed ({0})", moRTManager.VendorName)
        ' The last step, after events and the data server are wired: three empty strings and the
        ' timeout.
        moRTManager.Initialize("", "", "", RT_CONNECT_TIMEOUT)
    End Sub

    ''' <summary>
    ''' Disconnect from Datafeed: the feed is closed and the manager let go.
    ''' </summary>
    Public Sub mnuToolsDisconnectClick() Implements IVTMDIMain.mnuToolsDisconnectClick
        ' Without a manager there is nothing to close, so a second disconnect returns at once.
        If moRTManager Is Nothing Then Exit Sub
        ' The data server's reference is cleared first, so it no longer holds the manager that is
        ' destroyed next.
        VTProcess80.modMain.goDataServer.RTManager = Nothing
        ' Events stop before DestroyObject, so the closing feed sends nothing more to
        ' CRTFeedEvents.
        moRTManager.EventsUnsubscribe()
        moRTManager.DestroyObject()
        ' Cleared so the connect handler's and this handler's Nothing tests see no connection.
        moRTManager = Nothing
        Log("Disconnected from the data feed")
    End Sub

    ''' <summary>
    ''' The geometry server (the leading indicator clocks' analysis of 020) is switched on or off;
    ''' the setting is kept in [Options] GeometryServer and the menus follow it.
    ''' </summary>
    Public Sub mnuToolsEnableGeometryServerClick() Implements IVTMDIMain.mnuToolsEnableGeometryServerClick
        ' The Tools items and the leading indicator popup items all share SetGeometryServer, so
        ' every path updates the flag, the INI and the menus alike.
        SetGeometryServer(True)
    End Sub

    Public Sub mnuToolsDisableGeometryServerClick() Implements IVTMDIMain.mnuToolsDisableGeometryServerClick
        SetGeometryServer(False)
    End Sub

    Private Sub SetGeometryServer(ByVal bEnable As Boolean)
        ' The global flag is set first, the INI value next, and UpdateMenuStatus last, so the
        ' menus are refreshed after the flag holds the new value.
        goGlobals.GeometryServer = bEnable
        ' The Boolean is written under INI_SECT_OPTIONS with the INI_ITEM_GEOMETRY_SERVER key each
        ' time, even when it did not change.
        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, INI_ITEM_GEOMETRY_SERVER, bEnable)
        UpdateMenuStatus()
        Log("Geometry server {0}", If(bEnable, "enabled", "disabled"))
    End Sub

#End Region

#Region "Help menu"

    ''' <summary>
    ''' The club's forum (web.ini [WebPages] Club), through the system's opener.
    ''' </summary>
    Public Sub mnuHelpDalrizaClubClick() Implements IVTMDIMain.mnuHelpDalrizaClubClick
        ' OpenWebPage receives the key of the web.ini [WebPages] entry; each web page item of the
        ' Help menu differs only in this key, so the key must match the entry's name.
        OpenWebPage("Club")
    End Sub

    ''' <summary>
    ''' A manual of AppPath\Manuals (Help > Manuals lists them), through the system's opener.
    ''' </summary>
    Public Sub mnuHelpManualClick(ByVal sPath As String) Implements IVTMDIMain.mnuHelpManualClick
        ' sPath comes from the menu item as it is and is opened unchanged.
        OpenDocument(sPath)
    End Sub

    ''' <summary>
    ''' The help's contents (web.ini [WebPages] Contents), through the system's opener.
    ''' </summary>
    Public Sub mnuHelpContentsClick() Implements IVTMDIMain.mnuHelpContentsClick
        OpenWebPage("Contents")
    End Sub

    ''' <summary>
    ''' The help on the indicators and systems (web.ini [WebPages] Indicators), through the system's opener.
    ''' </summary>
    Public Sub mnuHelpIndicatorsSystemsClick() Implements IVTMDIMain.mnuHelpIndicatorsSystemsClick
        OpenWebPage("Indicators")
    End Sub

    ''' <summary>
    ''' What is new in this version (web.ini [WebPages] WhatsNew), through the system's opener.
    ''' </summary>
    Public Sub mnuWhatsNewClick() Implements IVTMDIMain.mnuWhatsNewClick
        OpenWebPage("WhatsNew")
    End Sub

    ''' <summary>
    ''' The tutorials (web.ini [WebPages] Tutorials), through the system's opener.
    ''' </summary>
    Public Sub mnuHelpTutorialsClick() Implements IVTMDIMain.mnuHelpTutorialsClick
        OpenWebPage("Tutorials")
    End Sub

    ''' <summary>
    ''' The product's home page (web.ini [WebPages] Home), through the system's opener.
    ''' </summary>
    Public Sub mnuHelpVelmeVikHomeClick() Implements IVTMDIMain.mnuHelpVelmeVikHomeClick
        OpenWebPage("Home")
    End Sub

    ''' <summary>
    ''' The technical support page (web.ini [WebPages] Support), through the system's opener.
    ''' </summary>
    Public Sub mnuHelpTechnicalSupportClick() Implements IVTMDIMain.mnuHelpTechnicalSupportClick
        OpenWebPage("Support")
    End Sub

    ''' <summary>
    ''' The users' forum (web.ini [WebPages] Forum), through the system's opener.
    ''' </summary>
    Public Sub mnuHelpForumClick() Implements IVTMDIMain.mnuHelpForumClick
        OpenWebPage("Forum")
    End Sub

    ''' <summary>
    ''' The About box (039 frmAbout) with the edition the licence gives (037 CSecurity: XPress or
    ''' Advanced; none before the brokerage engine has checked the licence).
    ''' </summary>
    Public Sub mnuHelpAboutClick() Implements IVTMDIMain.mnuHelpAboutClick
        ' Without 039 no About box appears, not even the edition; CoreObject has told the user.
        Dim frm As Object = CoreObject("frmAbout", "mnuHelpAboutClick")
        If frm Is Nothing Then Exit Sub
        ' The edition stays empty when the engine or its licence object is absent.
        Dim sEdition As String = String.Empty
        ' The brokerage engine is found by reflection rather than referenced, so the About box
        ' still opens when that part is not in the folder.
        Dim oEngine As Type = FindProgIdType("VTBrokerageEngine80.modBrokerageEngine")
        ' goSecurity is a shared field, so GetValue takes Nothing as the instance; while the
        ' engine has not set it, oSecurity is Nothing and the edition stays empty.
        Dim oSecurity As Object = If(oEngine Is Nothing, Nothing, oEngine.GetField("goSecurity").GetValue(Nothing))
        ' OTXpress True gives "XPress", anything else "Advanced"; IIf evaluates both strings every
        ' time, which costs nothing here as both are constants.
        If oSecurity IsNot Nothing Then sEdition = CStr(IIf(oSecurity.OTXpress(), "XPress", "Advanced"))
        ' Display receives the edition, which may be empty.
        frm.Display(sEdition)
    End Sub

    ''' <summary>
    ''' The GXTrader quick start (web.ini [WebPages] GXTraderQuickStart), through the system's opener.
    ''' </summary>
    Public Sub mnuHelpGXTraderQuickStartClick() Implements IVTMDIMain.mnuHelpGXTraderQuickStartClick
        OpenWebPage("GXTraderQuickStart")
    End Sub

#End Region

#Region "Test menu"

    Public Function RunSmokeTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single) As Boolean Implements IVTMDIMain.RunSmokeTest
        ' The smoke test is the short run (False) of the same routine the full test uses, and it
        ' returns that routine's result and its two outputs.
        Return RunErrorHandlingTests(False, sDiagnosticMsg, fTotalRunTime)
    End Function

    Public Function RunFullTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single, ByRef sCulpritsEmails As String) As Boolean Implements IVTMDIMain.RunFullTest
        ' The full run passes True; the diagnostic text and run time are filled by
        ' RunErrorHandlingTests.
        Return RunErrorHandlingTests(True, sDiagnosticMsg, fTotalRunTime)
    End Function

    Public Sub mnuTestAllFullRunClick() Implements IVTMDIMain.mnuTestAllFullRunClick
        ' The Full Run and Full Test items both reach ShowTestRun(True); Short Run and Smoke both
        ' reach ShowTestRun(False).
        ShowTestRun(True)
    End Sub

    Public Sub mnuTestAllShortRunClick() Implements IVTMDIMain.mnuTestAllShortRunClick
        ShowTestRun(False)
    End Sub

    Public Sub mnuTestAlertsClick() Implements IVTMDIMain.mnuTestAlertsClick
        ' RunProfileTest gets a translated title and the test routine as a delegate, which it
        ' calls with the testing object, a profile and the list of failures.
        RunProfileTest(TL("Alerts"), AddressOf TestAlerts)
    End Sub

    Public Sub mnuTestChartBookClick() Implements IVTMDIMain.mnuTestChartBookClick
        RunProfileTest(TL("Chart Book"), AddressOf TestChartBook)
    End Sub

    Public Sub mnuTestChartingClick() Implements IVTMDIMain.mnuTestChartingClick
        ' RunCoreTests takes a translated title for display and an untranslated key naming the
        ' test set, so the key must not be passed through TL.
        RunCoreTests(TL("Charting"), "Charting")
    End Sub

    Public Sub mnuTestDataFeedsClick() Implements IVTMDIMain.mnuTestDataFeedsClick
        RunCoreTests(TL("Data Feeds"), "DataFeeds")
    End Sub

    Public Sub mnuTestSizingClick() Implements IVTMDIMain.mnuTestSizingClick
        RunCoreTests(TL("Sizing"), "Sizing")
    End Sub

    Public Sub mnuTestSmokeClick() Implements IVTMDIMain.mnuTestSmokeClick
        ShowTestRun(False)
    End Sub

    Public Sub mnuTestFullTestClick() Implements IVTMDIMain.mnuTestFullTestClick
        ShowTestRun(True)
    End Sub

    Public Sub mnuTestTBOsClick() Implements IVTMDIMain.mnuTestTBOsClick
        TestTBOs()
    End Sub

    Public Sub mnuTestProfilesClick() Implements IVTMDIMain.mnuTestProfilesClick
        TestProfiles()
    End Sub

    ''' <summary>
    ''' The program runs under an international locale (decimal comma, day before month), to try
    ''' how it reads and shows numbers and dates there; Reset to English goes back to en-US.
    ''' </summary>
    Public Sub mnuTestLocaleSetToInternationalClick() Implements IVTMDIMain.mnuTestLocaleSetToInternationalClick
        ' The culture is switched at once for the running program; nothing is saved, so a restart
        ' begins with the usual culture.
        SetTestLocale(INTERNATIONAL_LOCALE)
    End Sub

    Public Sub mnuTestLocaleResetToEnglishClick() Implements IVTMDIMain.mnuTestLocaleResetToEnglishClick
        SetTestLocale(ENGLISH_LOCALE)
    End Sub

    ''' <summary>
    ''' SetTestLocale compares its argument with these two names to set the check marks, so a third
    ''' locale would leave both items unchecked.
    ''' </summary>
    Private Const INTERNATIONAL_LOCALE As String = "de-DE"
    Private Const ENGLISH_LOCALE As String = "en-US"

    Private Sub SetTestLocale(ByVal sLocale As String)
        ' An unknown culture name throws here, before the thread or the menus are changed.
        Dim oCulture As New Globalization.CultureInfo(sLocale)
        ' Both the thread's culture and the application's are set, so parsing and formatting on
        ' this thread follow the new locale straight away.
        Threading.Thread.CurrentThread.CurrentCulture = oCulture
        Application.CurrentCulture = oCulture
        ' Exactly one of the two items ends up checked, because callers pass only these two
        ' constants.
        moUI.mnuTestLocaleSetToInternationalChecked = (sLocale = INTERNATIONAL_LOCALE)
        moUI.mnuTestLocaleResetToEnglishChecked = (sLocale = ENGLISH_LOCALE)
        Log("Locale: {0}", sLocale)
    End Sub

    Public Sub mnuTestEditListClick() Implements IVTMDIMain.mnuTestEditListClick
        RunProfileTest(TL("Edit List"), AddressOf TestEditList)
    End Sub

    Public Sub mnuTestErrorHandlingSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingSolvedClick
        TestErrorHandling(True)
    End Sub

    Public Sub mnuTestErrorHandlingUnsolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingUnsolvedClick
        TestErrorHandling(False)
    End Sub

    Public Sub mnuTestErrorHandlingExchangeMgrSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingExchangeMgrSolvedClick
        ' A new library object per click; True runs its solved case and False its unsolved one, as
        ' in the handlers below.
        Dim oLib As New VTExchangeMgr80.CExchangeMgrLib
        oLib.TestErrorHandling(True)
    End Sub

    Public Sub mnuTestErrorHandlingExchangeMgrUnSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingExchangeMgrUnSolvedClick
        Dim oLib As New VTExchangeMgr80.CExchangeMgrLib
        oLib.TestErrorHandling(False)
    End Sub

    Public Sub mnuTestErrorHandlingGraphsSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingGraphsSolvedClick
        Dim oLib As New VTGraphs80.COTGraphsLib
        oLib.TestErrorHandling(True)
    End Sub

    Public Sub mnuTestErrorHandlingGraphsUnsolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingGraphsUnsolvedClick
        Dim oLib As New VTGraphs80.COTGraphsLib
        oLib.TestErrorHandling(False)
    End Sub

    Public Sub mnuTestErrorHandlingIndicatorSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingIndicatorSolvedClick
        ' TestLibrary finds the library by name, and its result is used without a test for
        ' Nothing.
        TestLibrary("Indicator").TestErrorHandling(True)
    End Sub

    Public Sub mnuTestErrorHandlingIndicatorUnsolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingIndicatorUnsolvedClick
        TestLibrary("Indicator").TestErrorHandling(False)
    End Sub

    Public Sub mnuTestErrorHandlingMeasureSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingMeasureSolvedClick
        TestLibrary("Measure").TestErrorHandling(True)
    End Sub

    Public Sub mnuTestErrorHandlingMeasureUnsolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingMeasureUnsolvedClick
        TestLibrary("Measure").TestErrorHandling(False)
    End Sub

    Public Sub mnuTestErrorHandlingLoadSaveSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingLoadSaveSolvedClick
        ' The load/save tests go to the existing moProcessLib instead of a new object.
        moProcessLib.TestErrorHandling(True)
    End Sub

    Public Sub mnuTestErrorHandlingLoadSaveUnsolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingLoadSaveUnsolvedClick
        moProcessLib.TestErrorHandling(False)
    End Sub

    Public Sub mnuTestErrorHandlingControlsSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingControlsSolvedClick
        Dim oLib As New VTControls80.CVTControlsLib
        oLib.TestErrorHandling(True)
    End Sub

    Public Sub mnuTestErrorHandlingControlsUnsolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingControlsUnsolvedClick
        Dim oLib As New VTControls80.CVTControlsLib
        oLib.TestErrorHandling(False)
    End Sub

    Public Sub mnuTestErrorHandlingReportingEngineSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingReportingEngineSolvedClick
        Dim oLib As New VTReportingEngine80.CReportingEngineLib
        oLib.TestErrorHandling(True)
    End Sub

    Public Sub mnuTestErrorHandlingReportingEngineUnsolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingReportingEngineUnsolvedClick
        Dim oLib As New VTReportingEngine80.CReportingEngineLib
        oLib.TestErrorHandling(False)
    End Sub

    Public Sub mnuTestExchangeInfoClick() Implements IVTMDIMain.mnuTestExchangeInfoClick
        RunCoreTests(TL("Exchange Info"), "ExchangeInfo")
    End Sub

    Public Sub mnuTestFileMenusClick() Implements IVTMDIMain.mnuTestFileMenusClick
        RunProfileTest(TL("File Menus"), AddressOf TestFileMenus)
    End Sub

    Public Sub mnuTestGraphicalObjectsClick() Implements IVTMDIMain.mnuTestGraphicalObjectsClick
        RunCoreTests(TL("Graphical Objects"), "GraphicalObjects")
    End Sub

    Public Sub mnuTestIndicatorsClick() Implements IVTMDIMain.mnuTestIndicatorsClick
        RunCoreTests(TL("Indicators"), "Indicators")
    End Sub

    Public Sub mnuTestLinksClick() Implements IVTMDIMain.mnuTestLinksClick
        TestLinks()
    End Sub

    Public Sub mnuTestTransformsClick() Implements IVTMDIMain.mnuTestTransformsClick
        RunCoreTests(TL("Transforms"), "Transforms")
    End Sub

    Public Sub mnuTestMeasurementsAllShortRunClick() Implements IVTMDIMain.mnuTestMeasurementsAllShortRunClick
        ' The short run leaves out the third argument; the full run below passes True.
        RunCoreTests(TL("Measurements"), "Measurements")
    End Sub

    Public Sub mnuTestMeasurementsAllFullRunClick() Implements IVTMDIMain.mnuTestMeasurementsAllFullRunClick
        RunCoreTests(TL("Measurements"), "Measurements", True)
    End Sub

    Public Sub mnuTestMeasurementSpecificClick(ByVal sMeasurement As String) Implements IVTMDIMain.mnuTestMeasurementSpecificClick
        ' The key is "Measurements:" joined to the name, so a measurement named X gives
        ' "Measurements:X", and the title is that name untranslated.
        RunCoreTests(sMeasurement, "Measurements:" & sMeasurement, True)
    End Sub

    Public Sub mnuTestUserInterfaceRandomClick() Implements IVTMDIMain.mnuTestUserInterfaceRandomClick
        ' The seed is the low 16 bits of the tick count, 0 to 65535 even when the count is
        ' negative; a count of 70000 gives 70000 And 65535 = 4464. The lambda's profile argument
        ' is not used.
        RunProfileTest(TL("User Interface Random"), Sub(oTesting, sProfile, colFailed) TestUserInterfaceRandom(oTesting, Environment.TickCount And &HFFFF, colFailed))
    End Sub

    Public Sub mnuTestUserInterfaceSpecificRandomClick() Implements IVTMDIMain.mnuTestUserInterfaceSpecificRandomClick
        ' The seed comes from the Seed item of the testing section, with 0 as the default
        ' argument, so a run can be repeated with the same seed.
        RunProfileTest(TL("User Interface Specific Random"), Sub(oTesting, sProfile, colFailed) TestUserInterfaceRandom(oTesting, goGlobals.goIni.LoadData(INI_SECT_TESTING, "Seed", 0), colFailed))
    End Sub

    Public Sub mnuTestPageUpDownClick() Implements IVTMDIMain.mnuTestPageUpDownClick
        RunCoreTests(TL("Page Up/Down"), "PageUpDown")
    End Sub

#End Region

#Region "File menu: data import and reports"

    Public Sub mnuPrintReportsClick() Implements IVTMDIMain.mnuPrintReportsClick
        PrintReports()
    End Sub

#End Region

#Region "Chart window: symbol box and context menus"

    Public Sub mnuPopupAddSymbolClick() Implements IVTMDIMain.mnuPopupAddSymbolClick
        AddFocusListSymbols()
    End Sub

    Public Sub mnuPopupFLPasteSymbolsClick(ByVal pasteAction As IVTMDIMain.enuPasteSymbolsAction) Implements IVTMDIMain.mnuPopupFLPasteSymbolsClick
        ' The paste action chosen in the popup is passed on unchanged.
        PasteFocusListSymbols(pasteAction)
    End Sub

    Public Sub mnuPopupEditTransformMultiplierClick() Implements IVTMDIMain.mnuPopupEditTransformMultiplierClick
        EditTransformMultiplier()
    End Sub

    Public Sub mnuPopupPositionsClosePositionClick() Implements IVTMDIMain.mnuPopupPositionsClosePositionClick
        CloseChartPositions()
    End Sub

    Public Sub mnuPopupPositionsPropertiesClick() Implements IVTMDIMain.mnuPopupPositionsPropertiesClick
        goBrokerManager.ShowPositionInfo()
    End Sub

    Public Sub mnuPopupAlertsDeleteClick() Implements IVTMDIMain.mnuPopupAlertsDeleteClick
        ' Matches the charted symbol case-insensitively: with "abc" charted, alerts on "ABC" are
        ' deleted too.
        DeleteAlerts(Function(oAlert) String.Equals(oAlert.Symbol, msChartSymbol, StringComparison.OrdinalIgnoreCase))
    End Sub

    Public Sub mnuPopupAlertsDeleteAllClick() Implements IVTMDIMain.mnuPopupAlertsDeleteAllClick
        ' The predicate accepts every alert.
        DeleteAlerts(Function(oAlert) True)
    End Sub

    Public Sub mnuPopupLoadAllDataClick() Implements IVTMDIMain.mnuPopupLoadAllDataClick
        ' ActiveFocusList is called twice, so both calls must return the same list for the Nothing
        ' test to cover the call.
        If ActiveFocusList() IsNot Nothing Then ActiveFocusList().LoadAllData()
    End Sub

    Public Sub mnuPopupAlertsDeleteAllWatchlistItemsClick() Implements IVTMDIMain.mnuPopupAlertsDeleteAllWatchlistItemsClick
        DeleteWatchList()
    End Sub

    Public Sub mnuPopupAlertsDeleteAllAcknowledgedClick() Implements IVTMDIMain.mnuPopupAlertsDeleteAllAcknowledgedClick
        ' Acknowledged and unacknowledged alerts are told apart by the predicate alone;
        ' DeleteAlerts is the same routine for all these items.
        DeleteAlerts(Function(oAlert) oAlert.Acknowledged)
    End Sub

    Public Sub mnuPopupAlertsDeleteAllUnacknowledgedClick() Implements IVTMDIMain.mnuPopupAlertsDeleteAllUnacknowledgedClick
        DeleteAlerts(Function(oAlert) Not oAlert.Acknowledged)
    End Sub

    Public Sub mnuPopupFLPlotClick() Implements IVTMDIMain.mnuPopupFLPlotClick
        ' False here and True for the floating item; PlotFocusListSymbol does the rest.
        PlotFocusListSymbol(False)
    End Sub

    Public Sub mnuPopupFLPlotFloatingClick() Implements IVTMDIMain.mnuPopupFLPlotFloatingClick
        PlotFocusListSymbol(True)
    End Sub

    Public Sub mnuPopupReloadClick() Implements IVTMDIMain.mnuPopupReloadClick
        ' ReloadData(False) here and ReloadData(True) for Reload All Data, both behind the same
        ' Nothing test.
        If ActiveFocusList() IsNot Nothing Then ActiveFocusList().ReloadData(False)
    End Sub

    Public Sub mnuPopupReloadAllDataClick() Implements IVTMDIMain.mnuPopupReloadAllDataClick
        If ActiveFocusList() IsNot Nothing Then ActiveFocusList().ReloadData(True)
    End Sub

    Public Sub mnuPopupLeadingIndicatorPropertiesClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorPropertiesClick
        ' Each leading indicator clock item ends in the not-installed message; only the geometry
        ' server items below do any work.
        TellNotInstalled("mnuPopupLeadingIndicatorPropertiesClick", "039 VTCore80 (leading indicator clocks)")
    End Sub

    Public Sub mnuPopupLeadingIndicatorEnableClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorEnableClick
        TellNotInstalled("mnuPopupLeadingIndicatorEnableClick", "039 VTCore80 (leading indicator clocks)")
    End Sub

    Public Sub mnuPopupLeadingIndicatorSilenceClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorSilenceClick
        TellNotInstalled("mnuPopupLeadingIndicatorSilenceClick", "039 VTCore80 (leading indicator clocks)")
    End Sub

    Public Sub mnuPopupLeadingIndicatorEnableAllClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorEnableAllClick
        TellNotInstalled("mnuPopupLeadingIndicatorEnableAllClick", "039 VTCore80 (leading indicator clocks)")
    End Sub

    Public Sub mnuPopupLeadingIndicatorSilenceAllClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorSilenceAllClick
        TellNotInstalled("mnuPopupLeadingIndicatorSilenceAllClick", "039 VTCore80 (leading indicator clocks)")
    End Sub

    Public Sub mnuPopupLeadingIndicatorAddClockClick(ByVal sMap As String) Implements IVTMDIMain.mnuPopupLeadingIndicatorAddClockClick
        TellNotInstalled("mnuPopupLeadingIndicatorAddClockClick", "039 VTCore80 (leading indicator clocks)")
    End Sub

    Public Sub mnuPopupLeadingIndicatorNewClockClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorNewClockClick
        TellNotInstalled("mnuPopupLeadingIndicatorNewClockClick", "039 VTCore80 (leading indicator clocks)")
    End Sub

    Public Sub mnuPopupLeadingIndicatorRemoveClockClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorRemoveClockClick
        TellNotInstalled("mnuPopupLeadingIndicatorRemoveClockClick", "039 VTCore80 (leading indicator clocks)")
    End Sub

    Public Sub mnuPopupLeadingIndicatorEnableGeometryServerClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorEnableGeometryServerClick
        ' Same routine as the Tools menu, so both menus change the same flag and INI value.
        SetGeometryServer(True)
    End Sub

    Public Sub mnuPopupLeadingIndicatorDisableGeometryServerClick() Implements IVTMDIMain.mnuPopupLeadingIndicatorDisableGeometryServerClick
        SetGeometryServer(False)
    End Sub

    Public Sub mnuPopupAddGroupClick() Implements IVTMDIMain.mnuPopupAddGroupClick
        AddFocusListGroup()
    End Sub

    Public Sub mnuPopupAddToWatchListClick() Implements IVTMDIMain.mnuPopupAddToWatchListClick
        AddFocusListSymbolToWatchList()
    End Sub

    Public Sub mnuPopupRenameGroupClick() Implements IVTMDIMain.mnuPopupRenameGroupClick
        RenameFocusListGroup()
    End Sub

    Public Sub mnuPopupShowDataSourceClick() Implements IVTMDIMain.mnuPopupShowDataSourceClick
        ShowFocusListDataSource()
    End Sub

    Public Sub mnuPopupViewOptionChainClick() Implements IVTMDIMain.mnuPopupViewOptionChainClick
        ViewOptionChain()
    End Sub

    Public Sub mnuPopupTradeBasketClick() Implements IVTMDIMain.mnuPopupTradeBasketClick
        ' TradeBasket(False) for trading the basket and TradeBasket(True) for closing its
        ' positions.
        TradeBasket(False)
    End Sub

    Public Sub mnuPopupCloseBasketPositionsClick() Implements IVTMDIMain.mnuPopupCloseBasketPositionsClick
        TradeBasket(True)
    End Sub

    Public Sub mnuRemoveGroupOrSymbolClick() Implements IVTMDIMain.mnuRemoveGroupOrSymbolClick
        RemoveFocusListGroupOrSymbol()
    End Sub

    ''' <summary>
    ''' A symbol typed into the symbol box is charted; one the profile lacks is added to it.
    ''' </summary>
    Public Sub txtSymbolKeyPress(ByVal sSymbol As String) Implements IVTMDIMain.txtSymbolKeyPress
        ' Both flags are passed as True; adding a symbol the profile lacks is done by
        ' ReplaceChart.
        ReplaceChart(sSymbol, True, True)
    End Sub

    Public Sub mnuPopupColumnsAboveClick() Implements IVTMDIMain.mnuPopupColumnsAboveClick
        ' AddFocusListColumn takes the column's key; each Columns item differs only in this
        ' string, so it must match the keys AddFocusListColumn knows.
        AddFocusListColumn("Above")
    End Sub

    Public Sub mnuPopupColumnsBelowClick() Implements IVTMDIMain.mnuPopupColumnsBelowClick
        AddFocusListColumn("Below")
    End Sub

    Public Sub mnuPopupColumnsBodyClick() Implements IVTMDIMain.mnuPopupColumnsBodyClick
        AddFocusListColumn("Body")
    End Sub

    Public Sub mnuPopupColumnsRoofClick() Implements IVTMDIMain.mnuPopupColumnsRoofClick
        AddFocusListColumn("Roof")
    End Sub

    Public Sub mnuPopupColumnsSignalClick() Implements IVTMDIMain.mnuPopupColumnsSignalClick
        AddFocusListColumn("Signal")
    End Sub

    Public Sub mnuPopupColumnsPatternClick() Implements IVTMDIMain.mnuPopupColumnsPatternClick
        AddFocusListColumn("Pattern")
    End Sub

    Public Sub mnuPopupColumnsPatternNameClick() Implements IVTMDIMain.mnuPopupColumnsPatternNameClick
        AddFocusListColumn("PatternName")
    End Sub

    Public Sub mnuPopupColumnsCompClick() Implements IVTMDIMain.mnuPopupColumnsCompClick
        AddFocusListColumn("Comp")
    End Sub

    Public Sub mnuPopupColumnsSetupClick() Implements IVTMDIMain.mnuPopupColumnsSetupClick
        AddFocusListColumn("Setup")
    End Sub

    Public Sub mnuPopupColumnsStrategyNameClick() Implements IVTMDIMain.mnuPopupColumnsStrategyNameClick
        AddFocusListColumn("StrategyName")
    End Sub

    Public Sub mnuPopupColumnsAdvClick() Implements IVTMDIMain.mnuPopupColumnsAdvClick
        AddFocusListColumn("Adv")
    End Sub

    Public Sub mnuPopupColumnsBarsClick() Implements IVTMDIMain.mnuPopupColumnsBarsClick
        AddFocusListColumn("Bars")
    End Sub

    Public Sub mnuPopupColumnsBTNTClick() Implements IVTMDIMain.mnuPopupColumnsBTNTClick
        AddFocusListColumn("BTNT")
    End Sub

    Public Sub mnuPopupColumnsBTNLClick() Implements IVTMDIMain.mnuPopupColumnsBTNLClick
        AddFocusListColumn("BTNL")
    End Sub

    Public Sub mnuPopupColumnsBTNSClick() Implements IVTMDIMain.mnuPopupColumnsBTNSClick
        AddFocusListColumn("BTNS")
    End Sub

    Public Sub mnuPopupColumnsBTHRClick() Implements IVTMDIMain.mnuPopupColumnsBTHRClick
        AddFocusListColumn("BTHR")
    End Sub

    Public Sub mnuPopupColumnsBTAPRClick() Implements IVTMDIMain.mnuPopupColumnsBTAPRClick
        AddFocusListColumn("BTAPR")
    End Sub

    Public Sub mnuPopupColumnsBTProfClick() Implements IVTMDIMain.mnuPopupColumnsBTProfClick
        AddFocusListColumn("BTProf")
    End Sub

    Public Sub mnuPopupColumnsFTNTClick() Implements IVTMDIMain.mnuPopupColumnsFTNTClick
        AddFocusListColumn("FTNT")
    End Sub

    Public Sub mnuPopupColumnsFTNLClick() Implements IVTMDIMain.mnuPopupColumnsFTNLClick
        AddFocusListColumn("FTNL")
    End Sub

    Public Sub mnuPopupColumnsFTNSClick() Implements IVTMDIMain.mnuPopupColumnsFTNSClick
        AddFocusListColumn("FTNS")
    End Sub

    Public Sub mnuPopupColumnsFTHRClick() Implements IVTMDIMain.mnuPopupColumnsFTHRClick
        AddFocusListColumn("FTHR")
    End Sub

    Public Sub mnuPopupColumnsFTAPRClick() Implements IVTMDIMain.mnuPopupColumnsFTAPRClick
        AddFocusListColumn("FTAPR")
    End Sub

    Public Sub mnuPopupColumnsFTProfClick() Implements IVTMDIMain.mnuPopupColumnsFTProfClick
        AddFocusListColumn("FTProf")
    End Sub

    Public Sub mnuPopupColumnsCloseClick() Implements IVTMDIMain.mnuPopupColumnsCloseClick
        AddFocusListColumn("Close")
    End Sub

    Public Sub mnuPopupColumnsHighClick() Implements IVTMDIMain.mnuPopupColumnsHighClick
        AddFocusListColumn("High")
    End Sub

    Public Sub mnuPopupColumnsLowClick() Implements IVTMDIMain.mnuPopupColumnsLowClick
        AddFocusListColumn("Low")
    End Sub

    Public Sub mnuPopupColumnsOpenClick() Implements IVTMDIMain.mnuPopupColumnsOpenClick
        AddFocusListColumn("Open")
    End Sub

    Public Sub mnuPopupColumnsVolumeClick() Implements IVTMDIMain.mnuPopupColumnsVolumeClick
        AddFocusListColumn("Volume")
    End Sub

    Public Sub mnuPopupColumnsATRClick() Implements IVTMDIMain.mnuPopupColumnsATRClick
        AddFocusListColumn("ATR")
    End Sub

    Public Sub mnuPopupColumnsExchangeClick() Implements IVTMDIMain.mnuPopupColumnsExchangeClick
        AddFocusListColumn("Exchange")
    End Sub

    Public Sub mnuPopupColumnsNameClick() Implements IVTMDIMain.mnuPopupColumnsNameClick
        AddFocusListColumn("Name")
    End Sub

    Public Sub mnuPopupColumnsAskClick() Implements IVTMDIMain.mnuPopupColumnsAskClick
        AddFocusListColumn("Ask")
    End Sub

    Public Sub mnuPopupColumnsBidClick() Implements IVTMDIMain.mnuPopupColumnsBidClick
        AddFocusListColumn("Bid")
    End Sub

    Public Sub mnuPopupColumnsLastPriceClick() Implements IVTMDIMain.mnuPopupColumnsLastPriceClick
        AddFocusListColumn("LastPrice")
    End Sub

    Public Sub mnuPopupColumnsNetClick() Implements IVTMDIMain.mnuPopupColumnsNetClick
        AddFocusListColumn("Net")
    End Sub

    Public Sub mnuPopupColumnsNetPctClick() Implements IVTMDIMain.mnuPopupColumnsNetPctClick
        AddFocusListColumn("NetPct")
    End Sub

    Public Sub mnuPopupColumns52HighClick() Implements IVTMDIMain.mnuPopupColumns52HighClick
        AddFocusListColumn("52High")
    End Sub

    Public Sub mnuPopupColumns52LowClick() Implements IVTMDIMain.mnuPopupColumns52LowClick
        AddFocusListColumn("52Low")
    End Sub

    Public Sub mnuPopupColumnsAskSizeClick() Implements IVTMDIMain.mnuPopupColumnsAskSizeClick
        AddFocusListColumn("AskSize")
    End Sub

    Public Sub mnuPopupColumnsBidSizeClick() Implements IVTMDIMain.mnuPopupColumnsBidSizeClick
        AddFocusListColumn("BidSize")
    End Sub

    Public Sub mnuPopupColumnsPrevCloseClick() Implements IVTMDIMain.mnuPopupColumnsPrevCloseClick
        AddFocusListColumn("PrevClose")
    End Sub

    Public Sub mnuPopupColumnsSTSClick() Implements IVTMDIMain.mnuPopupColumnsSTSClick
        AddFocusListColumn("STS")
    End Sub

    Public Sub mnuPopupColumnsRemoveClick() Implements IVTMDIMain.mnuPopupColumnsRemoveClick
        ' Removal needs an active list; without one the click does nothing.
        If ActiveFocusList() IsNot Nothing Then ActiveFocusList().RemoveColumn()
    End Sub

    Public Sub mnuPopupColumnsLTime1Click(ByVal sCaption As String) Implements IVTMDIMain.mnuPopupColumnsLTime1Click
        ' The seven LTime items build the key the same way from their caption, so a caption "5
        ' min" gives "LTime:5 min", and two items with the same caption give the same key.
        AddFocusListColumn("LTime:" & sCaption)
    End Sub

    Public Sub mnuPopupColumnsLTime2Click(ByVal sCaption As String) Implements IVTMDIMain.mnuPopupColumnsLTime2Click
        AddFocusListColumn("LTime:" & sCaption)
    End Sub

    Public Sub mnuPopupColumnsLTime3Click(ByVal sCaption As String) Implements IVTMDIMain.mnuPopupColumnsLTime3Click
        AddFocusListColumn("LTime:" & sCaption)
    End Sub

    Public Sub mnuPopupColumnsLTime4Click(ByVal sCaption As String) Implements IVTMDIMain.mnuPopupColumnsLTime4Click
        AddFocusListColumn("LTime:" & sCaption)
    End Sub

    Public Sub mnuPopupColumnsLTime5Click(ByVal sCaption As String) Implements IVTMDIMain.mnuPopupColumnsLTime5Click
        AddFocusListColumn("LTime:" & sCaption)
    End Sub

    Public Sub mnuPopupColumnsLTime6Click(ByVal sCaption As String) Implements IVTMDIMain.mnuPopupColumnsLTime6Click
        AddFocusListColumn("LTime:" & sCaption)
    End Sub

    Public Sub mnuPopupColumnsLTime7Click(ByVal sCaption As String) Implements IVTMDIMain.mnuPopupColumnsLTime7Click
        AddFocusListColumn("LTime:" & sCaption)
    End Sub

    Public Sub mnuPopupColumnsSTime1Click(ByVal sCaption As String) Implements IVTMDIMain.mnuPopupColumnsSTime1Click
        ' Same as the LTime items with the "STime:" prefix.
        AddFocusListColumn("STime:" & sCaption)
    End Sub

    Public Sub mnuPopupColumnsSTime2Click(ByVal sCaption As String) Implements IVTMDIMain.mnuPopupColumnsSTime2Click
        AddFocusListColumn("STime:" & sCaption)
    End Sub

    Public Sub mnuPopupColumnsSTime3Click(ByVal sCaption As String) Implements IVTMDIMain.mnuPopupColumnsSTime3Click
        AddFocusListColumn("STime:" & sCaption)
    End Sub

    Public Sub mnuPopupColumnsSTime4Click(ByVal sCaption As String) Implements IVTMDIMain.mnuPopupColumnsSTime4Click
        AddFocusListColumn("STime:" & sCaption)
    End Sub

    Public Sub mnuPopupColumnsSTime5Click(ByVal sCaption As String) Implements IVTMDIMain.mnuPopupColumnsSTime5Click
        AddFocusListColumn("STime:" & sCaption)
    End Sub

    Public Sub mnuPopupColumnsSTime6Click(ByVal sCaption As String) Implements IVTMDIMain.mnuPopupColumnsSTime6Click
        AddFocusListColumn("STime:" & sCaption)
    End Sub

    Public Sub mnuPopupColumnsSTime7Click(ByVal sCaption As String) Implements IVTMDIMain.mnuPopupColumnsSTime7Click
        AddFocusListColumn("STime:" & sCaption)
    End Sub

    Public Sub mnuPopupColumnsEditWidthClick() Implements IVTMDIMain.mnuPopupColumnsEditWidthClick
        ' Like the other column items, this needs an active focus list and does nothing without
        ' one.
        If ActiveFocusList() IsNot Nothing Then ActiveFocusList().EditColumnWidth()
    End Sub

#End Region

End Class
