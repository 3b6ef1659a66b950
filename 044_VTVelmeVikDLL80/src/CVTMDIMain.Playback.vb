''' <summary>
''' Playback (View > Playback Feature): while the feature is on, a right click on a chart window
''' shows its playback menu. Play replays the chart's bars one by one from the first bar of its
''' screen (or where it paused, or a bookmarked date): the chart's right date moves to each bar in
''' turn, so the bars after it are not shown yet; Pause holds it, Stop shows all the bars again.
''' Properties opens the options on their Playback page, Bookmarks the date bookmarks (039
''' frmDateBookmarks) to keep the playback's date or play from one. Lab Mode runs the simulator
''' (the brokerage engine's lab control, asked to start anew or to continue by 039
''' frmLabModeBegin) on the played bars: each bar is the lab's market date and advances it.
''' </summary>
Partial Public Class CVTMDIMain

    Private Const PLAYBACK_INTERVAL As Integer = 250
    Private Const LAB_STARTING_CAPITAL As Double = 100000
    Private Const INI_SECT_LAB_MODE As String = "LabMode"

    Private mbPlaybackFeature As Boolean
    ''' <summary>
    ''' The window whose playback menu was shown last (-1: none; the first chart window then).
    ''' </summary>
    Private mnPlaybackMenuWindow As Short = -1
    ''' <summary>
    ''' The window played back (-1: none) and the bar shown last.
    ''' </summary>
    Private mnPlaybackWindow As Short = -1
    Private mnPlaybackRec As Integer
    Private WithEvents moPlaybackTimer As New Timer With {.Interval = PLAYBACK_INTERVAL}

    Public Sub mnuViewPlaybackFeatureClick() Implements IVTMDIMain.mnuViewPlaybackFeatureClick
        mbPlaybackFeature = Not mbPlaybackFeature
        moUI.mnuViewPlaybackFeatureChecked = mbPlaybackFeature
        If Not mbPlaybackFeature Then StopPlayback()
    End Sub

    ''' <summary>
    ''' While the feature is on, the chart window's playback menu (instead of the chart's menu);
    ''' False otherwise.
    ''' </summary>
    Private Function ShowPlaybackMenu(ByVal nWindowID As Short) As Boolean
        If Not mbPlaybackFeature OrElse Not moChartViews.ContainsKey(nWindowID) Then Return False
        mnPlaybackMenuWindow = nWindowID
        Dim oPopup As IVTMDIMainUIPopup = CType(moChartViews(nWindowID).Window, IVTMDIMainUIPopup)
        oPopup.mnuPopupPlaybackLabmodeChecked = goGlobals.LabModeBegin
        oPopup.PopupPlaybackMenu()
        Return True
    End Function

    ''' <summary>
    ''' The chart window the playback menu was for; Nothing without a chart.
    ''' </summary>
    Private Function PlaybackView(ByRef nWindowID As Short) As CChartView
        nWindowID = If(mnPlaybackWindow >= 0, mnPlaybackWindow, mnPlaybackMenuWindow)
        If Not moChartViews.ContainsKey(nWindowID) Then
            If moChartViews.Count = 0 Then Return Nothing
            nWindowID = moChartViews.Keys.First()
        End If
        Return moChartViews(nWindowID)
    End Function

    Private Shared Function ChartBars(ByVal oView As CChartView) As IOTDP
        Return CType(oView.Chart, IOTGraph).DataObject
    End Function

    ''' <summary>
    ''' Play: from the first bar of the chart's screen, or on from where it paused.
    ''' </summary>
    Public Sub mnuPopupPlaybackPlayClick() Implements IVTMDIMain.mnuPopupPlaybackPlayClick
        Dim nWindowID As Short
        Dim oView As CChartView = PlaybackView(nWindowID)
        If oView Is Nothing OrElse ChartBars(oView) Is Nothing OrElse ChartBars(oView).NumRec = 0 Then Exit Sub
        If mnPlaybackWindow <> nWindowID Then
            Dim oDP As IOTDP = ChartBars(oView)
            Dim nRight As Integer = oDP.FindRecordByDate(oView.Chart.RightDate)
            If nRight < 0 Then nRight = oDP.NumRec - 1
            PlayFrom(nWindowID, Math.Max(0, nRight - CInt(oView.Chart.NumRec) + 1))
        End If
        moPlaybackTimer.Start()
    End Sub

    Public Sub mnuPopupPlaybackPauseClick() Implements IVTMDIMain.mnuPopupPlaybackPauseClick
        moPlaybackTimer.Stop()
    End Sub

    Public Sub mnuPopupPlaybackStopClick() Implements IVTMDIMain.mnuPopupPlaybackStopClick
        StopPlayback()
    End Sub

    ''' <summary>
    ''' The chart of the window shows bar nRec as its last.
    ''' </summary>
    Private Sub PlayFrom(ByVal nWindowID As Short, ByVal nRec As Integer)
        mnPlaybackWindow = nWindowID
        mnPlaybackRec = nRec
        ShowPlaybackBar()
    End Sub

    Private Sub ShowPlaybackBar()
        Dim oView As CChartView = moChartViews(mnPlaybackWindow)
        Dim dDate As Date = ChartBars(oView).Date(mnPlaybackRec)
        oView.Chart.RightDate = dDate
        If goGlobals.LabModeBegin Then
            goGlobals.LabMarketDate = dDate
            Dim nPeriodicity As enuPeriodicity, nCompression As Short
            ChartPeriod(nPeriodicity, nCompression)
            goBrokerManager.LabControl.AdvanceBar(nPeriodicity, nCompression)
        End If
        oView.Window.Invalidate()
    End Sub

    ''' <summary>
    ''' Each tick shows the next bar; after the last the playback pauses there.
    ''' </summary>
    Private Sub moPlaybackTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles moPlaybackTimer.Tick
        If Not moChartViews.ContainsKey(mnPlaybackWindow) Then
            StopPlayback()
            Exit Sub
        End If
        If mnPlaybackRec >= ChartBars(moChartViews(mnPlaybackWindow)).NumRec - 1 Then
            moPlaybackTimer.Stop()
            Exit Sub
        End If
        mnPlaybackRec += 1
        ShowPlaybackBar()
    End Sub

    ''' <summary>
    ''' The playback ends: its chart shows up to the last bar again.
    ''' </summary>
    Private Sub StopPlayback()
        moPlaybackTimer.Stop()
        If moChartViews.ContainsKey(mnPlaybackWindow) Then
            Dim oView As CChartView = moChartViews(mnPlaybackWindow)
            If ChartBars(oView) IsNot Nothing AndAlso ChartBars(oView).NumRec > 0 Then oView.Chart.RightDate = ChartBars(oView).Date(ChartBars(oView).NumRec - 1)
            oView.Window.Invalidate()
        End If
        mnPlaybackWindow = -1
    End Sub

    ''' <summary>
    ''' Properties: the options, opened on their Playback page.
    ''' </summary>
    Public Sub mnuPopupPlaybackPropertiesClick() Implements IVTMDIMain.mnuPopupPlaybackPropertiesClick
        Dim frm As Object = CoreObject("frmOptions", "mnuPopupPlaybackPropertiesClick")
        If frm Is Nothing Then Exit Sub
        frm.StartWithPlayback = True
        frm.ShowVB6()
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Bookmarks: the date bookmarks, the playback's date to keep; one chosen plays from there.
    ''' </summary>
    Public Sub mnuPopupPlaybackBookmarksClick() Implements IVTMDIMain.mnuPopupPlaybackBookmarksClick
        Dim nWindowID As Short
        Dim oView As CChartView = PlaybackView(nWindowID)
        Dim frm As Object = CoreObject("frmDateBookmarks", "mnuPopupPlaybackBookmarksClick")
        If frm Is Nothing Then Exit Sub
        Dim dCurrent As Date = If(oView IsNot Nothing AndAlso ChartBars(oView) IsNot Nothing, oView.Chart.RightDate, Date.MinValue)
        Dim dGoTo As Date
        If frm.ShowBookmarks(CType(moUI, IWin32Window), dCurrent, dGoTo) AndAlso oView IsNot Nothing AndAlso ChartBars(oView) IsNot Nothing Then
            Dim nRec As Integer = ChartBars(oView).FindRecordByDate(dGoTo)
            If nRec >= 0 Then PlayFrom(nWindowID, nRec)
        End If
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Lab Mode: on, the simulator starts anew at the playback's date or continues the last
    ''' session (its start kept in [LabMode] StartDate), and the menus that would leave it are off;
    ''' off, the session ends.
    ''' </summary>
    Public Sub mnuPopupPlaybackLabmodeClick() Implements IVTMDIMain.mnuPopupPlaybackLabmodeClick
        Dim oLab As ILabControl = goBrokerManager.LabControl
        If goGlobals.LabModeBegin Then
            oLab.EndLabSession()
            goGlobals.LabModeBegin = False
            moUI.EnableMenusForLabmode(True)
            Log("Lab mode ended")
            Exit Sub
        End If

        Dim nWindowID As Short
        Dim oView As CChartView = PlaybackView(nWindowID)
        Dim dStart As Date = If(oView IsNot Nothing AndAlso ChartBars(oView) IsNot Nothing, oView.Chart.RightDate, Today)
        Dim dLastStart As Date = goGlobals.goIni.LoadData(INI_SECT_LAB_MODE, "StartDate", Date.MinValue)
        Dim frm As Object = CoreObject("frmLabModeBegin", "mnuPopupPlaybackLabmodeClick")
        If frm Is Nothing Then Exit Sub
        frm.Initialize(dLastStart > Date.MinValue, TL("Continue the session begun on %1", dLastStart.ToShortDateString()))
        frm.ShowVB6()
        Dim bCancel, bContinue As Boolean
        frm.GetValues(bCancel, bContinue)
        frm.Dispose()
        If bCancel Then Exit Sub

        If bContinue Then
            oLab.ContinueLabSession()
        Else
            oLab.StartLabSession(dStart, LAB_STARTING_CAPITAL)
            goGlobals.goIni.SaveData(INI_SECT_LAB_MODE, "StartDate", dStart)
        End If
        goGlobals.LabModeBegin = True
        goGlobals.LabMarketDate = dStart
        moUI.EnableMenusForLabmode(False)
        Log("Lab mode {0} on {1}", If(bContinue, "continued", "started"), dStart)
    End Sub

End Class
