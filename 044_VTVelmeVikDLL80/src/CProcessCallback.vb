''' <summary>
''' How the process library (020) calls back into the program (goOTProcessCallback): the data stores
''' and the default data source, the feed's requests (through the data server), symbols resolved by
''' the focus list, the analyses asked for, the focus list told of new signals, and the web
''' service's OmniData settings (install addresses and dates) kept for the data library. The program's
''' other calls of the interface have no job of their own here: they change nothing.
''' </summary>
Public Class CProcessCallback
    Implements IOTProcessCallback

    ''' <summary>
    ''' The core whose windows are told of new signals; Nothing where the library runs without the
    ''' main window.
    ''' </summary>
    Private ReadOnly moCore As CVTMDIMain

    ''' <summary>
    ''' Every focus-list callback and CloseAllCharts check moCore for Nothing, so an instance built
    ''' without a core takes those calls and does nothing with them.
    ''' </summary>
    Public Sub New(Optional ByVal oCore As CVTMDIMain = Nothing)
        moCore = oCore
    End Sub

    ''' <summary>
    ''' Holds whatever the library sets through FLVisible; nothing else in this class reads it.
    ''' </summary>
    Private mbFLVisible As Boolean

    ''' <summary>
    ''' Holds ChartDate for the library; until it is set it keeps Date's default value.
    ''' </summary>
    Private mdChartDate As Date

    ''' <summary>
    ''' Holds ChartDays for the library; it is 0 until set.
    ''' </summary>
    Private mnChartDays As Integer

    ''' <summary>
    ''' Holds the value set through mdiWindowState and hands it back; no window state is changed
    ''' here.
    ''' </summary>
    Private mnMdiWindowState As Short

    ''' <summary>
    ''' The library may call this and the other empty members; each returns at once and leaves its
    ''' ByRef arguments as they came.
    ''' </summary>
    Public Sub AutoModeTimerFormClosed() Implements IOTProcessCallback.AutoModeTimerFormClosed
    End Sub

    Public Sub AutoModeTimerTick() Implements IOTProcessCallback.AutoModeTimerTick
    End Sub

    Public Property mdiWindowState() As Short Implements IOTProcessCallback.mdiWindowState
        Get
            Return mnMdiWindowState
        End Get
        Set(ByVal Value As Short)
            mnMdiWindowState = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing is calculated, so tSettings and stats come back to the caller exactly as they were
    ''' passed.
    ''' </summary>
    Public Sub CalculateGroupStatisticsPC(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nSymbolClass As enuSymbolClass, ByVal sCorrSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sStrategy As String, ByVal bUpdateFL As Boolean, ByRef tSettings As TypeGroupTraderSettings, ByRef stats As TSTATS) Implements IOTProcessCallback.CalculateGroupStatisticsPC
    End Sub

    ''' <summary>
    ''' Every symbol counts as a plain one, and nSymbolClass and sCorrSymbol are left as the caller
    ''' gave them.
    ''' </summary>
    Public Function IsGroupSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef nSymbolClass As enuSymbolClass, ByRef sCorrSymbol As String) As Boolean Implements IOTProcessCallback.IsGroupSymbol
        Return False
    End Function

    ''' <summary>
    ''' Fills tSymbol from the arguments, then looks up whatever is missing in goWorld and falls
    ''' back to the trade period manager's defaults. For example, "ABC" with an empty country and
    ''' exchange and type 0, where goWorld does not know it, comes back with DefaultCountry,
    ''' DefaultExchange and the stock type. "$SPX" and "" return False with both ByRef arguments
    ''' untouched.
    ''' </summary>
    Public Function ResolveSymbolEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByRef tSymbol As tSymbol) As Boolean Implements IOTProcessCallback.ResolveSymbolEx
        ' A plain symbol stands for itself (an empty country or exchange takes the focus list's or
        ' the default market's); $INDEX forms and empty symbols do not resolve.
        If String.IsNullOrEmpty(sSymbol) OrElse sSymbol.StartsWith("$") Then Return False
        ' The given values go into tSymbol first, so FindSymbolEx receives them in its ByRef slots
        ' and the fallbacks below only fill what is still empty.
        tSymbol.sSymbol = sSymbol
        tSymbol.sCountry = sCountry
        tSymbol.sExchange = sExchange
        tSymbol.nSymbolType = nSymbolType
        ' One missing part is enough to trigger the lookup. A fully given symbol skips it and
        ' resolves without any check that it exists.
        If String.IsNullOrEmpty(sCountry) OrElse String.IsNullOrEmpty(sExchange) OrElse nSymbolType <= 0 Then
            Dim sBase As String = "", sName As String = "", sGroup As String = ""
            ' FindSymbolEx writes straight into tSymbol's fields through ByRef, so a successful
            ' lookup leaves its own country, exchange and type in place of the given ones.
            If goWorld Is Nothing OrElse Not goWorld.FindSymbolEx(sSymbol, sBase, sName, tSymbol.sCountry, tSymbol.sExchange, sGroup, tSymbol.nSymbolType) Then
                ' Each default fills only its own gap. A given country "US" with an empty exchange
                ' keeps "US" and takes DefaultExchange.
                If String.IsNullOrEmpty(tSymbol.sCountry) Then tSymbol.sCountry = goTradePeriodMgr.DefaultCountry
                If String.IsNullOrEmpty(tSymbol.sExchange) Then tSymbol.sExchange = goTradePeriodMgr.DefaultExchange
                If tSymbol.nSymbolType <= 0 Then tSymbol.nSymbolType = enuSymbolType.enuSymbolTypeStock
            End If
        End If
        ' The data-provider symbol is given the same resolved value, so both ByRef results agree.
        tDPSymbol = tSymbol
        ' Any non-empty symbol that does not start with "$" resolves, even when the lookup failed
        ' and only the defaults were used.
        Return True
    End Function

    Public Sub ProcessCommands(ByVal bProcessCommands As Boolean, ByVal bProcessSymbols As Boolean) Implements IOTProcessCallback.ProcessCommands
    End Sub

    ''' <summary>
    ''' Nothing is queued: the analysis runs at once on the caller's thread. CType raises
    ''' InvalidCastException when oAnalyze is not a VTProcess80.CAnalyze.
    ''' </summary>
    Public Sub QueueAnalysis(ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTProcessCallback.QueueAnalysis
        CType(oAnalyze, VTProcess80.CAnalyze).RunAnalysisAsNeeded(nPeriodicity, nCompression)
    End Sub

    Public Sub CmdRequest(ByVal nCmd As enuCommandId, ByVal vtData As Object, ByVal nRequire As enuProcessRequire) Implements IOTProcessCallback.CmdRequest
    End Sub

    Public Sub CmdRequestAddSymbolToAnalyze(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nCommand As enuSymbolCommand, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal nTrainingPass As enuNeuralNetworkPass) Implements IOTProcessCallback.CmdRequestAddSymbolToAnalyze
        ' Passing enuPeriodicity.None with compression 0 makes the Ex form run the full analysis.
        ' The list, group, command, priority and requirement arguments are not used there.
        CmdRequestAddSymbolToAnalyzeEx(sList, sGroup, sSymbol, sCountry, sExchange, nSymbolType, enuPeriodicity.None, 0, nCommand, nPriority, nRequires, nTrainingPass)
    End Sub

    Public Sub CmdRequestAddSymbolToAnalyzeEx(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nCommand As enuSymbolCommand, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal nTrainingPass As enuNeuralNetworkPass) Implements IOTProcessCallback.CmdRequestAddSymbolToAnalyzeEx
        ' The symbol's analysis runs now: all of it, or the time frame given as needed.
        Dim oAnalyze As VTProcess80.CAnalyze = VTProcess80.modMain.goAnalyzeServer.GetReference(sSymbol, sCountry, sExchange, nSymbolType, Nothing)
        ' The Finally makes FreeReference always pair with GetReference, even when the analysis
        ' throws.
        Try
            ' With None, the compression argument is ignored and RunAnalysis is called with the
            ' training pass only. Any other periodicity analyses just that time frame.
            If nPeriodicity = enuPeriodicity.None Then
                oAnalyze.RunAnalysis(True, False, nTrainingPass, False)
            Else
                oAnalyze.RunAnalysisAsNeeded(nPeriodicity, nCompression)
            End If
        Finally
            VTProcess80.modMain.goAnalyzeServer.FreeReference(oAnalyze, Nothing)
        End Try
    End Sub

    Public Sub CmdRequestAddDataItem(ByVal nCommand As enuCommandId, ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nNumRecs As Integer, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal bDeleteData As Boolean, ByVal bDownloadData As Boolean) Implements IOTProcessCallback.CmdRequestAddDataItem
        ' The data server opens the symbol on the feed, or asks the feed for its bars.
        Dim oData As VTProcess80.CRTData = TryCast(oRTData, VTProcess80.CRTData)
        ' Items that are not VTProcess80.CRTData are dropped without a message.
        If oData Is Nothing Then Exit Sub
        ' Only these two commands do anything; every other command id is ignored. So are the
        ' priority, requirement, delete and download arguments.
        Select Case nCommand
            Case enuCommandId.AddRTData
                ' The symbol's identity comes from the data item itself, not from the arguments.
                VTProcess80.modMain.goDataServer.OpenHandle(oData, oData.Symbol, oData.Country, oData.Exchange, oData.SymbolType)
            Case enuCommandId.kRequestIntradayData
                Dim oRTManager As VTRTManager80.RTManager = VTProcess80.modMain.goDataServer.RTManager
                ' Nothing is requested without a real-time manager, or for an item whose Handle is
                ' still 0. AddRTData, through OpenHandle, is the path that opens the symbol on the
                ' feed.
                If oRTManager Is Nothing OrElse oData.Handle = 0 Then Exit Sub
                ' The compression is passed twice, and the item's AllSessions setting decides
                ' which sessions the bars cover.
                oRTManager.RequestData(oData.Handle, dStartDate, dEndDate, nNumRecs, nPeriodicity, nCompression, nCompression, oData.AllSessions)
        End Select
    End Sub

    ''' <summary>
    ''' The body is empty, so the Boolean default False comes back and no symbol is reported as
    ''' needing its signals run.
    ''' </summary>
    Public Function NeedToRunSignalOnSymbol(ByVal oSymbol As INSSymbol, ByVal nSubSet As enumRunType, ByVal dtSettings As Date) As Boolean Implements IOTProcessCallback.NeedToRunSignalOnSymbol
    End Function

    ''' <summary>
    ''' Returns 0, the Integer default; no data is loaded.
    ''' </summary>
    Public Function LoadOTData(ByVal oSymbol As INSSymbol, ByVal dMarketDate As Date, ByVal nDataType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements IOTProcessCallback.LoadOTData
    End Function

    ''' <summary>
    ''' Returns Nothing and leaves bAdjustNumRec and dStartDate unchanged.
    ''' </summary>
    Public Function LoadOTDataNET(ByVal oSymbol As INSSymbol, ByVal dMarketDate As Date, ByVal nDataType As enuSymbolType, ByVal oPeriod As IPeriod, ByRef bAdjustNumRec As Boolean, ByRef dStartDate As Date) As IOTDP Implements IOTProcessCallback.LoadOTDataNET
    End Function

    ''' <summary>
    ''' The core is told the focus list changed; with no core, nothing happens.
    ''' </summary>
    Public Sub frmFocusListDataChanged() Implements IOTProcessCallback.frmFocusListDataChanged
        If moCore IsNot Nothing Then moCore.FocusListChanged()
    End Sub

    Public Sub frmFocusListDateOfSignals(ByVal dDate As Date) Implements IOTProcessCallback.frmFocusListDateOfSignals
    End Sub

    Public Sub frmFocusListFreeObjectReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchangeName As String, ByVal nSymbolType As enuSymbolType) Implements IOTProcessCallback.frmFocusListFreeObjectReference
    End Sub

    ''' <summary>
    ''' The whole focus list is reported as changed, whatever row is named; the symbol arguments are
    ''' not used.
    ''' </summary>
    Public Sub frmFocusListRefreshRow(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType) Implements IOTProcessCallback.frmFocusListRefreshRow
        If moCore IsNot Nothing Then moCore.FocusListChanged()
    End Sub

    Public Sub frmFocusListApplyChartOptions() Implements IOTProcessCallback.frmFocusListApplyChartOptions
    End Sub

    ''' <summary>
    ''' A symbol exists when goWorld knows it. bAdd and sListID are not used, so nothing is ever
    ''' added to a list, and the details found are thrown away.
    ''' </summary>
    Public Function frmFocusListSymbolExists(ByVal sSymbol As String, ByVal bAdd As Boolean, ByVal sListID As String) As Boolean Implements IOTProcessCallback.frmFocusListSymbolExists
        Dim sBase As String = "", sName As String = "", sCountry As String = "", sExchange As String = "", sGroup As String = ""
        Dim nType As enuSymbolType
        ' AndAlso skips the lookup when goWorld is Nothing and returns False.
        Return goWorld IsNot Nothing AndAlso goWorld.FindSymbolEx(sSymbol, sBase, sName, sCountry, sExchange, sGroup, nType)
    End Function

    ''' <summary>
    ''' The filter arguments are not used; the core is simply told the focus list changed.
    ''' </summary>
    Public Sub frmFocusListUpdateSymbolFilter(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType) Implements IOTProcessCallback.frmFocusListUpdateSymbolFilter
        If moCore IsNot Nothing Then moCore.FocusListChanged()
    End Sub

    ''' <summary>
    ''' Time-frame signals only reach the windows as a general focus-list change.
    ''' </summary>
    Public Sub frmFocusListUpdateTimeframeSignals() Implements IOTProcessCallback.frmFocusListUpdateTimeframeSignals
        If moCore IsNot Nothing Then moCore.FocusListChanged()
    End Sub

    Public Sub frmFocusListCheckKeyDown(ByVal nKeyCode As Integer, ByVal nShift As Integer) Implements IOTProcessCallback.frmFocusListCheckKeyDown
    End Sub

    Public Sub StartupRealtime(ByVal nStartupType As enuRTStartup) Implements IOTProcessCallback.StartupRealtime
    End Sub

    Public Sub ManageTemplates() Implements IOTProcessCallback.ManageTemplates
    End Sub

    Public Sub ViewDataPeriod() Implements IOTProcessCallback.ViewDataPeriod
    End Sub

    Public Sub EditTradeplans() Implements IOTProcessCallback.EditTradeplans
    End Sub

    Public Sub ImportPriorSettings(ByVal bOnStartup As Boolean) Implements IOTProcessCallback.ImportPriorSettings
    End Sub

    Public Sub ShowRepairForm() Implements IOTProcessCallback.ShowRepairForm
    End Sub

    ''' <summary>
    ''' Every chart the core has is closed; with no core, nothing happens.
    ''' </summary>
    Public Sub CloseAllCharts() Implements IOTProcessCallback.CloseAllCharts
        If moCore IsNot Nothing Then moCore.CloseCharts()
    End Sub

    Public Sub ShowRegistration() Implements IOTProcessCallback.ShowRegistration
    End Sub

    ''' <summary>
    ''' The same empty string comes back whatever bMainProductOnly says.
    ''' </summary>
    Public Function Edition(ByVal bMainProductOnly As Boolean) As String Implements IOTProcessCallback.Edition
        Return ""
    End Function

    Public Sub SetupChartControls() Implements IOTProcessCallback.SetupChartControls
    End Sub

    Public Sub UpdateChartDate() Implements IOTProcessCallback.UpdateChartDate
    End Sub

    ''' <summary>
    ''' Only stored and handed back; no chart is redrawn when it changes.
    ''' </summary>
    Public Property ChartDays() As Integer Implements IOTProcessCallback.ChartDays
        Get
            Return mnChartDays
        End Get
        Set(ByVal Value As Integer)
            mnChartDays = Value
        End Set
    End Property

    ''' <summary>
    ''' Only stored and handed back; UpdateChartDate, which is empty, does not read it.
    ''' </summary>
    Public Property ChartDate() As Date Implements IOTProcessCallback.ChartDate
        Get
            Return mdChartDate
        End Get
        Set(ByVal Value As Date)
            mdChartDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing, the String default.
    ''' </summary>
    Public Function FormatSubscriptionsInfo() As String Implements IOTProcessCallback.FormatSubscriptionsInfo
    End Function

    Public Sub SubmitLogs() Implements IOTProcessCallback.SubmitLogs
    End Sub

    Public Sub ShowDeleteProfile() Implements IOTProcessCallback.ShowDeleteProfile
    End Sub

    ''' <summary>
    ''' The library's setting is kept, but showing or hiding a window is not tied to it.
    ''' </summary>
    Public Property FLVisible() As Boolean Implements IOTProcessCallback.FLVisible
        Get
            Return mbFLVisible
        End Get
        Set(ByVal Value As Boolean)
            mbFLVisible = Value
        End Set
    End Property

    Public Sub FLRefresh() Implements IOTProcessCallback.FLRefresh
    End Sub

    Public Sub FLSetFocus() Implements IOTProcessCallback.FLSetFocus
    End Sub

    ''' <summary>
    ''' Returns False, so no profile is accepted for import.
    ''' </summary>
    Public Function ValidProfileToImport(ByVal sPath As String, ByVal bAlertUI As Boolean) As Boolean Implements IOTProcessCallback.ValidProfileToImport
    End Function

    ''' <summary>
    ''' Returns False with nothing imported.
    ''' </summary>
    Public Function ImportSymbols(ByVal sPath As String, ByVal nImportList As enuScanList, ByVal sListID As String) As Boolean Implements IOTProcessCallback.ImportSymbols
    End Function

    Public Sub ChartBookReload(ByVal bAllCharts As Boolean, ByVal sSpecificSymbol As String) Implements IOTProcessCallback.ChartBookReload
    End Sub

    ''' <summary>
    ''' Returns False and leaves the symbol, country and exchange unchanged.
    ''' </summary>
    Public Function AddNewSymbol(ByVal nSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String) As Boolean Implements IOTProcessCallback.AddNewSymbol
    End Function

    Public Sub EditPatterns() Implements IOTProcessCallback.EditPatterns
    End Sub

    Public Sub EditPrintSetup() Implements IOTProcessCallback.EditPrintSetup
    End Sub

    ''' <summary>
    ''' Returns 0, which fits commands running at once instead of waiting in a queue.
    ''' </summary>
    Public Function ProcessSymbolCmdCount() As Integer Implements IOTProcessCallback.ProcessSymbolCmdCount
    End Function

    ''' <summary>
    ''' Every analysis gets bulk priority, whatever oAnalyze holds.
    ''' </summary>
    Public Function DetermineAnalysisPriority(ByVal oAnalyze As IAnalyze) As enuSymbolTestPriority Implements IOTProcessCallback.DetermineAnalysisPriority
        Return enuSymbolTestPriority.enuPriorityBulk
    End Function

    Public Sub DoBatchDelete(ByVal nCurrentGrid As enuFLGrid, ByVal nOptionDeleteData As enuDeleteData, ByVal nNumBars As Integer, ByVal dDate As Date) Implements IOTProcessCallback.DoBatchDelete
    End Sub

    Public Sub RunTestsAndSignals(ByVal bDoTests As Boolean, ByVal bDoSignals As Boolean, ByVal dDateMarket As Date, ByVal dDateSignals As Date, ByVal nSubSet As Short, ByVal bLabMode As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass, ByVal bGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, ByVal bCacheData As Boolean) Implements IOTProcessCallback.RunTestsAndSignals
    End Sub

    ''' <summary>
    ''' The focus list of each strategy, and of all strategies, at each time frame analysed: a
    ''' table FocusList_strategy_periodicity_compression of the profile, made when missing, where
    ''' the analysis lists the symbols it found signals for.
    ''' </summary>
    Public Sub UpdateAllStrategyTables() Implements IOTProcessCallback.UpdateAllStrategyTables
        Dim oPeriod As CPeriod
        Dim sTable As String

        ' Without an open profile database or a vote object, no table is made.
        If goGlobals.gdbProfile Is Nothing OrElse goVote Is Nothing Then Exit Sub
        ' The all-strategies name comes first, then each strategy goVote has. A strategy with the
        ' same name maps to the same table, and the existence check below keeps it from being
        ' created twice.
        Dim colStrategies As New List(Of String) From {VTProcess80.modMain.ALLSTRATEGIES}
        For i As Integer = 0 To goVote.NumStrategies - 1
            colStrategies.Add(goVote.Strategy(i))
        Next
        For nPeriod As Integer = 0 To goVote.NumPeriods - 1
            oPeriod = goVote.Period(nPeriod)
            ' Periods not marked for analysis get no tables.
            If Not oPeriod.Analyze Then Continue For
            For Each sStrategy As String In colStrategies
                ' Strategy "S" with a periodicity whose enum value is 2 and compression 5 gives
                ' FocusList_S_2_5.
                sTable = "FocusList_" & sStrategy & "_" & CInt(oPeriod.Periodicity) & "_" & oPeriod.Compression
                ' An existing table is kept as it is and its columns are not checked, so the
                ' method can run again and again.
                If Not DAOTableExists(goGlobals.gdbProfile, sTable) Then
                    ' The square brackets let the table name hold characters, such as spaces, that
                    ' a bare name could not.
                    goGlobals.gdbProfile.Execute("CREATE TABLE [" & sTable & "] ([Symbol] TEXT(20), [Country] TEXT(5), [ExchangeName] TEXT(20), [Type] SHORT, [Tag] LONG)")
                End If
            Next
        Next
    End Sub

    Public Sub PreventShadows(ByVal bReRender As Boolean) Implements IOTProcessCallback.PreventShadows
    End Sub

    ''' <summary>
    ''' sDataPath is not used. UCase makes the match ignore case, and any other name, empty
    ''' included, falls through to the program's own store.
    ''' </summary>
    Public Function GetLoadSave(ByVal sDataSource As String, ByVal sDataPath As String) As INSLoadSave Implements IOTProcessCallback.GetLoadSave
        ' The program's own store for its own data (and by default), OmniData's and the CSV files'.
        Select Case UCase(sDataSource)
            Case "OMNIDATA" : Return goGlobals.goLSNSData
            Case "CSV" : Return goGlobals.goLSCSVData
        End Select
        Return goGlobals.goLoadSave
    End Function

    ''' <summary>
    ''' Only the service, ProgID and feed name are set. The user name, password, library, host name
    ''' and timeout stay as the caller passed them.
    ''' </summary>
    Public Sub GetLoginInfo(ByRef sService As String, ByRef sUserName As String, ByRef sPassword As String, ByRef sLibrary As String, ByRef sProgID As String, ByRef sDatafeedName As String, ByRef sHostName As String, ByRef nTimeout As Short) Implements IOTProcessCallback.GetLoginInfo
        ' The feed logs on as DALRIZA.INI's [DalrizaRT] says; the program keeps no account of its own.
        sService = "DalrizaRT"
        sProgID = CVTMDIMain.RTFeedProgId
        sDatafeedName = CVTMDIMain.RTFeedProgId
    End Sub

    Public Sub ClearDataQueue() Implements IOTProcessCallback.ClearDataQueue
    End Sub

    Public Sub UpdateProfile(ByVal sProfilePath As String) Implements IOTProcessCallback.UpdateProfile
    End Sub

    Public Function GetLoadSaveDataSources() As String() Implements IOTProcessCallback.GetLoadSaveDataSources
        ' These names must stay in step with GetLoadSave. "OmniData" and "CSV" match its cases
        ' once upper-cased, and the native name reaches its fallback.
        Return New String() {VTProcess80.modMain.NATIVEDATASOURCE, "OmniData", "CSV"}
    End Function

    Public Sub SetActiveChart(ByVal oChart As INSChart) Implements IOTProcessCallback.SetActiveChart
    End Sub

    Public Sub ChangeSymbolPriority(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nTestPriority As enuSymbolTestPriority) Implements IOTProcessCallback.ChangeSymbolPriority
    End Sub

    Public Sub ChartControlMaximize(ByVal oChartMaximized As INSChart) Implements IOTProcessCallback.ChartControlMaximize
    End Sub

    Public Sub ChartControlRestore(ByVal oChart As INSChart) Implements IOTProcessCallback.ChartControlRestore
    End Sub

    Public Sub ChartControlMinimize(ByVal oChart As INSChart) Implements IOTProcessCallback.ChartControlMinimize
    End Sub

    Public Sub ChartControlClose(ByVal oChart As INSChart) Implements IOTProcessCallback.ChartControlClose
    End Sub

    Public Sub ToggleGroup(ByVal oChart As INSChart) Implements IOTProcessCallback.ToggleGroup
    End Sub

    Public Function GetProductInstallPath(ByVal sProduct As String) As String Implements IOTProcessCallback.GetProductInstallPath
        ' Every product gets the program's own folder, whatever sProduct names.
        Return gsAppPath
    End Function

    ''' <summary>
    ''' The web service's OmniData settings (023 CWebComm) written into Database\VTWeb.INI [OmniData],
    ''' where the data library reads them; asked once more with bRetry when the service gave none.
    ''' </summary>
    Public Sub DownloadWEBIniFile(ByVal bRetry As Boolean) Implements IOTProcessCallback.DownloadWEBIniFile
        Dim oSettings As Specialized.StringDictionary = Nothing
        ' With bRetry False the loop runs once (0 To 0); with True it runs twice (0 To 1).
        For nTry As Integer = 0 To If(bRetry, 1, 0)
            ' Each try builds its own CWebComm, and Using disposes it before the result is
            ' checked.
            Using oWebComm As New VTWeb80.CWebComm
                oSettings = oWebComm.GetOmniDataSettings()
            End Using
            ' The first answer that is not Nothing ends the tries.
            If oSettings IsNot Nothing Then Exit For
        Next
        ' Nothing when the service did not answer; CWebComm has logged why.
        If oSettings Is Nothing Then Exit Sub
        ' Each setting is written as its own key. Keys the service did not send are left in the
        ' INI as they were, and because StringDictionary stores its keys in lower case, the keys
        ' are written in lower case.
        For Each oSetting As DictionaryEntry In oSettings
            CIni.SaveStringToIni(gsAppPath & "\Database\VTWeb.INI", "OmniData", CStr(oSetting.Key), CStr(oSetting.Value))
        Next
    End Sub

    Public Sub ShowSplash(ByVal bShow As Boolean) Implements IOTProcessCallback.ShowSplash
    End Sub

    ''' <summary>
    ''' A data refresh reaches the core as a focus-list change.
    ''' </summary>
    Public Sub frmFocusListRefreshData() Implements IOTProcessCallback.frmFocusListRefreshData
        If moCore IsNot Nothing Then moCore.FocusListChanged()
    End Sub

    Public Sub frmFocusListSetFontSize(ByVal fFontSize As Single, ByVal bAdvanceFLEnabled As Boolean) Implements IOTProcessCallback.frmFocusListSetFontSize
    End Sub

    Public Function QuickChartChartSymbol(ByVal sSymbol As String) As Boolean Implements IOTProcessCallback.QuickChartChartSymbol
    End Function

    ''' <summary>
    ''' Power3 is used when there is no profile INI, and its number is passed to LoadData as the
    ''' default for the Patterns/Power key.
    ''' </summary>
    Public Function GetPatternPower() As enuPatternPower Implements IOTProcessCallback.GetPatternPower
        If goProfileIni Is Nothing Then Return enuPatternPower.enuPatternPower3
        Return CType(goProfileIni.LoadData("Patterns", "Power", CInt(enuPatternPower.enuPatternPower3)), enuPatternPower)
    End Function

    ''' <summary>
    ''' The data source the data settings chose: OmniData once they name its account (the batch
    ''' download's current feed) and its stocks are installed; else the program's own store.
    ''' </summary>
    Public Function GetDefaultDataSource() As String Implements IOTProcessCallback.GetDefaultDataSource
        ' OmniData is chosen only when a batch download object exists, OmniData is its current
        ' feed, and the OmniData stock data is installed. The returned "OmniData" is the same name
        ' GetLoadSave and GetLoadSaveDataSources use.
        If goGlobals.goOmniDataBatchDownload IsNot Nothing AndAlso goGlobals.goOmniDataBatchDownload.IsOmniDataCurrentFeed AndAlso
           goGlobals.goLSNSData.IsInstalled(enuSymbolType.enuSymbolTypeStock, False) Then Return "OmniData"
        Return VTProcess80.modMain.NATIVEDATASOURCE
    End Function

    Public Sub SetChartForDragDropStart(ByVal oChart As INSChart) Implements IOTProcessCallback.SetChartForDragDropStart
    End Sub

    ''' <summary>
    ''' Only Minute and Tick count as intraday; every other main periodicity returns False.
    ''' </summary>
    Public Function IsIntraDayData() As Boolean Implements IOTProcessCallback.IsIntraDayData
        Return goGlobals.MainPeriodicity = enuPeriodicity.Minute OrElse goGlobals.MainPeriodicity = enuPeriodicity.Tick
    End Function

    Public Sub UpdateBarsLoaded(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTProcessCallback.UpdateBarsLoaded
    End Sub

    Public Sub InitializeServerScans() Implements IOTProcessCallback.InitializeServerScans
    End Sub

    Public Function CalculateBTEndDate(ByVal oTP As INSTradePeriodPC, ByVal dMarketDate As Date, ByVal nUpdatePeriodicity As enuPeriodicity, ByVal nUpdateCompression As Short, ByVal nLenFT As Integer) As Date Implements IOTProcessCallback.CalculateBTEndDate
    End Function

    ''' <summary>
    ''' Both ByRef values come back unchanged.
    ''' </summary>
    Public Sub GetMinPeridicity(ByRef nMinPeriodicity As enuPeriodicity, ByRef nMinCompression As Short) Implements IOTProcessCallback.GetMinPeridicity
    End Sub

End Class
