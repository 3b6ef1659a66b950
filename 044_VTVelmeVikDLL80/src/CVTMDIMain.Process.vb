''' <summary>
''' The process library (020 VTProcess80) joined to the program: at the start the trade periods,
''' the program's own data store, the callback the library calls back into the program by, the
''' data library's scans (OmniScans, made with the data library), the voting engine's strategy
''' manager (goVote), the analysis server and the library's globals (COT and seasonality, the
''' licence checks); the open profile is the library's profile and world, with its time frames,
''' strategies and strategy focus lists; the data feed's real-time manager is the data server's.
''' </summary>
Partial Public Class CVTMDIMain

    Private Const DATA_FOLDER As String = "Data"

    Private moProcessGlobals As VTProcess80.CProcessGlobals
    Private moProcessLib As VTProcess80.CProcessLib

    Private Sub StartProcessLibrary()
        goTradePeriodMgr = New VTProcess80.CTradePeriodMgr
        goGlobals.goLoadSave = New VTProcess80.CLSDalriza(IO.Path.Combine(msAppPath, DATA_FOLDER))
        goOTProcessCallback = New CProcessCallback(Me)
        goIDataServer = VTProcess80.modMain.goDataServer

        moProcessGlobals = New VTProcess80.CProcessGlobals
        moProcessGlobals.goOmniScans = moOmniScans
        moProcessGlobals.goVote = New VTVotingEngine80.CStrategyManager
        moProcessGlobals.goAnalyzeServer = New VTProcess80.CAnalyzeServer
        moProcessLib = New VTProcess80.CProcessLib
        moProcessLib.Init()
        StartListsAndScans()
    End Sub

    ''' <summary>
    ''' The open profile becomes the library's profile (and world), with its time frames, mode,
    ''' strategies and strategy focus lists; Nothing when it closes.
    ''' </summary>
    Private Sub SetProcessProfile(ByVal sProfile As String)
        If moProcessGlobals Is Nothing Then Exit Sub
        If String.IsNullOrEmpty(sProfile) Then
            moProcessGlobals.goProfile = Nothing
        Else
            moProcessGlobals.goProfile = New CProfile With {.Name = IO.Path.GetFileNameWithoutExtension(sProfile)}
            LoadProfileStrategies(sProfile)
        End If
    End Sub

    ''' <summary>
    ''' The profile's time frames, then its mode, then its strategies (loaded in that mode) and
    ''' their focus lists.
    ''' </summary>
    Private Sub LoadProfileStrategies(ByVal sProfile As String)
        LoadProfileTimeframes()
        goProfile.ProfileMode = AuthorizedProfileMode()
        goVote.LoadStrategies(sProfile, goProfile.ProfileMode, New VTProcess80.CSymbol, False)
        goOTProcessCallback.UpdateAllStrategyTables()
    End Sub

    ''' <summary>
    ''' A profile that analyses an intraday time frame is real-time when the licence allows a
    ''' real-time profile (037 CSecurity.AuthorizedProfile); any other is end-of-day.
    ''' </summary>
    Private Function AuthorizedProfileMode() As enuProfileMode
        For i As Integer = 0 To goVote.NumPeriods - 1
            If goVote.Period(i).Analyze AndAlso CPeriod.IsIntradayPeriodicity(goVote.Period(i).Periodicity) Then
                If Security IsNot Nothing AndAlso Security.AuthorizedProfile(goProfile.ProfileType, enuProfileMode.enuRT) Then Return enuProfileMode.enuRT
                Log("[Info] Profile {0} analyses an intraday time frame; without the real-time licence it is end-of-day", goProfile.Name)
                Exit For
            End If
        Next
        Return enuProfileMode.enuEOD
    End Function

    ''' <summary>
    ''' The open profile's timeframes (its INI section Timeframes, as Options > Timeframes keeps
    ''' them: periodicity, compression, strategies and patterns analysed, bars loaded up to 2000)
    ''' become the strategy manager's; those analysed run in the analysis. The main time frame (the
    ''' list's, the charts' and the orders'; a chart asked for in another one switches it, 037
    ''' COTUtility) stays while the profile analyses it, else is its first one analysed, daily when
    ''' it analyses none.
    ''' </summary>
    Public Shared Sub LoadProfileTimeframes()
        Dim oPeriod As CPeriod, oMain As CPeriod = Nothing
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short

        goVote.ClearPeriods()
        For i As Integer = 0 To goProfileIni.LoadData("Timeframes", "NumTimeframes", 0) - 1
            nPeriodicity = CType(goProfileIni.LoadData("Timeframes", "Periodicity_" & i, enuPeriodicity.enuPeriodInvalid), enuPeriodicity)
            nCompression = CShort(goProfileIni.LoadData("Timeframes", "Compression_" & i, 1))
            If nPeriodicity = enuPeriodicity.enuPeriodInvalid OrElse nCompression < 1 Then Continue For
            oPeriod = CProfile.GetPeriod(nPeriodicity, nCompression)
            oPeriod.AnalyzeStrategies = goProfileIni.LoadData("Timeframes", "Voting_" & i, False)
            oPeriod.AnalyzePatterns = goProfileIni.LoadData("Timeframes", "Patterns_" & i, False)
            oPeriod.MinRecs = Math.Min(2000, goProfileIni.LoadData("Timeframes", "BarsLoaded_" & i, 500))
            goVote.AddPeriod(oPeriod)
            If oPeriod.Analyze AndAlso (oMain Is Nothing OrElse (nPeriodicity = goGlobals.MainPeriodicity AndAlso nCompression = goGlobals.MainCompression)) Then oMain = oPeriod
        Next
        goGlobals.MainPeriodicity = If(oMain Is Nothing, enuPeriodicity.Daily, oMain.Periodicity)
        goGlobals.MainCompression = If(oMain Is Nothing, 1S, oMain.Compression)
    End Sub

    ''' <summary>
    ''' At Exit (gbExit is set): the analysis server's worker thread has ended before the library goes.
    ''' </summary>
    Private Sub StopProcessLibrary()
        VTProcess80.modMain.goAnalyzeServer.Terminate()
        If moProcessLib IsNot Nothing Then moProcessLib.Dispose()
        moProcessLib = Nothing
    End Sub

    ''' <summary>
    ''' The feed adapter the real-time manager loads.
    ''' </summary>
    Friend Shared ReadOnly Property RTFeedProgId() As String
        Get
            Return RT_FEED_PROGID
        End Get
    End Property

    ''' <summary>
    ''' New signals of the focus list: the main window shows them.
    ''' </summary>
    Friend Sub FocusListChanged()
        If moUI IsNot Nothing Then moUI.Refresh()
        RefreshFocusLists()
    End Sub

    Friend Sub CloseCharts()
        CloseAllCharts()
    End Sub

End Class
