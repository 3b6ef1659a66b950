''' <summary>
''' The core as the program's signal watch (IOTSignalWatch): the brokerage engine (037, through its
''' COTUtility) and the web service client (023) reach the running program through it. It answers
''' from what the core holds: the open profile and its focus list, the main time frame (goGlobals),
''' the main window and its chart window, the market date, the trade graphics of each chart and the
''' subscribers of the broker's events (CBrokerageEvents). The symbol objects and data come from the
''' data server's part (020 VTProcess80: CSymbol and the data pack manager CDPMgr), made by their
''' ProgIds when that part is in the program's folder.
''' The lists, strategies and analysis (025/018/020) are reached through CVTMDIMain.Lists, the
''' chart book (039 CBook) through CVTMDIMain.ChartBook. The members whose job no part holds say so
''' (NotInProgram).
''' </summary>
Partial Public Class CVTMDIMain
    Implements IOTSignalWatch

    Private Const SYMBOL_PROGID As String = "VTProcess80.CSymbol"
    Private Const DPMGR_PROGID As String = "VTProcess80.CDPMgr"

    ''' <summary>
    ''' The data pack manager of the data server (020), Nothing while that part is not installed.
    ''' </summary>
    Private moDPMgr As IOTDPMgr
    Private moBrokerEvents As CBrokerageEvents
    Private moIndicatorLib As INSIndicatorLib
    Private ReadOnly mcolAnalyzeNotify As New Dictionary(Of String, INSAnalyzeNotify)
    ''' <summary>
    ''' The real-time data GetRTField answers from, by symbol: held, so that the feed goes on
    ''' moving it.
    ''' </summary>
    Private ReadOnly mcolRTFieldData As New Dictionary(Of String, IOTRTData)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' The trade graphics (orders, stops, targets) that the brokerage puts on each chart, by
    ''' symbol and time frame; the chart draws them.
    ''' </summary>
    Private ReadOnly mcolGraphs As New Dictionary(Of String, List(Of IOTGraph))(StringComparer.OrdinalIgnoreCase)
    Private msChartSymbol As String = String.Empty
    Private msBroker As String = String.Empty
    Private mbBrokerConnected As Boolean
    Private mbEliteConnected As Boolean
    Private mbNotificationsAlert As Boolean
    Private mbFixedMarketDate As Boolean
    Private mdMarketDate As Date
    Private mdChartDate As Date
    Private mnChartBars As Short
    Private mbFLVisible As Boolean = True

    ''' <summary>
    ''' The sinks of the broker's events that the brokerage engine was given.
    ''' </summary>
    Friend ReadOnly Property BrokerEvents() As CBrokerageEvents
        Get
            Return moBrokerEvents
        End Get
    End Property

    ''' <summary>
    ''' The default broker the brokerage engine last named (SetBroker).
    ''' </summary>
    Friend ReadOnly Property Broker() As String
        Get
            Return msBroker
        End Get
    End Property

    ''' <summary>
    ''' The brokerage engine's start: it gets the signal watch (the core), the data server's data
    ''' pack manager when installed, the sinks of its events and the customer number of the licence.
    ''' The licence checks stay with the engine (CSecurity): only Paper and the simulation clients
    ''' are there without a licence.
    ''' </summary>
    Private Sub InitializeBrokerage()
        Dim nCustNum As Integer = VTBrokerageEngine80.modBrokerageEngine.goSecurity.CustomerNumber

        moDPMgr = TryCast(CreateInstalled(DPMGR_PROGID), IOTDPMgr)
        moBrokerEvents = New CBrokerageEvents(Me)
        goBrokerManager.Initialize(Me, moDPMgr, moBrokerEvents, moBrokerEvents, moBrokerEvents, moBrokerEvents, moBrokerEvents, moBrokerEvents, nCustNum)
        ' The strategies' trade plan blocks work with the brokerage's global trade plan manager.
        VTVotingEngine80.modMain.goTradePlanManager = goBrokerManager.GlobalTradePlanManager
        VTVotingEngine80.modMain.goFulcrumManager = goBrokerManager.GlobalTradePlanManager.FulcrumManager
        Log("Brokerage started; default broker {0}", msBroker)
    End Sub

    ''' <summary>
    ''' An object of the program made by its ProgId, or Nothing (logged) when its part is not in the
    ''' program's folder.
    ''' </summary>
    Private Shared Function CreateInstalled(ByVal sProgId As String) As Object
        If FindProgIdType(sProgId) Is Nothing Then
            Log("[Info] {0} is not installed.", sProgId)
            Return Nothing
        End If
        Return CreateObject(sProgId)
    End Function

    ''' <summary>
    ''' For the members whose part is not in the program's folder.
    ''' </summary>
    Private Shared Function NotInProgram(ByVal sMember As String, ByVal sPart As String) As Exception
        Log("[Info] IOTSignalWatch.{0}: {1} is not in the program yet", sMember, sPart)
        Return New NotSupportedException(TL("%1 needs %2, which is not installed yet.", sMember, sPart))
    End Function

#Region "Profile and focus list"

    ''' <summary>
    ''' The file of a profile that a client names: by its name in the PROFILES folder, else by its
    ''' path; empty when there is none.
    ''' </summary>
    Private Function ProfileFile(ByVal sProfile As String) As String
        For Each sPath As String In {IO.Path.Combine(ProfilesFolder, sProfile & PROFILE_EXT), sProfile}
            If IO.File.Exists(sPath) Then Return sPath
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' A profile by its name in the PROFILES folder, or by its path. False when there is none.
    ''' </summary>
    Private Function SignalWatch_OpenProfile(ByVal sProfileName As String, ByVal bBypassQueue As Boolean) As Boolean Implements IOTSignalWatch.OpenProfile
        Dim sPath As String = ProfileFile(sProfileName)
        If sPath.Length = 0 Then Return False
        OpenProfile(sPath)
        Return String.Equals(msProfilePath, sPath, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub SignalWatch_CloseProfile() Implements IOTSignalWatch.CloseProfile
        CloseProfile()
    End Sub

    ''' <summary>
    ''' The path of the open profile; empty while none is open.
    ''' </summary>
    Private ReadOnly Property SignalWatch_ProfileName() As String Implements IOTSignalWatch.ProfileName
        Get
            Return msProfilePath
        End Get
    End Property

    ''' <summary>
    ''' The game and lab profiles are those of the game and lab modes, which the program is not in.
    ''' </summary>
    Private ReadOnly Property SignalWatch_GameProfileName() As String Implements IOTSignalWatch.GameProfileName
        Get
            Return String.Empty
        End Get
    End Property

    Private ReadOnly Property SignalWatch_NewLabProfileName() As String Implements IOTSignalWatch.NewLabProfileName
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' The fields of the symbol's row in the open profile's focus list (any country when sCountry is
    ''' empty); Nothing when no profile is open or the symbol is not in it.
    ''' </summary>
    Private Function FocusListRow(ByVal sSymbol As String, ByVal sCountry As String) As Dictionary(Of String, Object)
        If msProfilePath.Length = 0 Then Return Nothing
        Dim rs As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset(FOCUS_LIST_TABLE)
        Try
            Do While Not rs.EOF
                If String.Equals(CStr(rs.Fields("Symbol").Value), sSymbol, StringComparison.OrdinalIgnoreCase) AndAlso
                   (String.IsNullOrEmpty(sCountry) OrElse String.Equals(CStr(rs.Fields("Country").Value), sCountry, StringComparison.OrdinalIgnoreCase)) Then
                    Dim oRow As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    For Each oField As DAO.Field In rs.Fields
                        oRow(oField.Name) = oField.Value
                    Next
                    Return oRow
                End If
                rs.MoveNext()
            Loop
        Finally
            rs.Close()
        End Try
        Return Nothing
    End Function

    Private Function SignalWatch_SymbolExists(ByVal sSymbol As String) As Boolean Implements IOTSignalWatch.SymbolExists
        Return FocusListRow(sSymbol, "") IsNot Nothing
    End Function

    ''' <summary>
    ''' Adds the symbol to the open profile's focus list when it lacks it. False while no profile is
    ''' open.
    ''' </summary>
    Private Function SignalWatch_AddSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOTSignalWatch.AddSymbol
        If msProfilePath.Length = 0 Then Return False
        Dim oRow As Dictionary(Of String, Object) = FocusListRow(sSymbol, sCountry)
        If oRow IsNot Nothing AndAlso String.Equals(CStr(oRow("ExchangeName")), sExchange, StringComparison.OrdinalIgnoreCase) Then Return True

        Dim rs As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset(FOCUS_LIST_TABLE)
        rs.AddNew()
        rs.Fields("Symbol").Value = sSymbol.ToUpperInvariant()
        rs.Fields("Country").Value = sCountry
        rs.Fields("ExchangeName").Value = sExchange
        rs.Fields("Type").Value = CShort(nSymbolType)
        rs.Update()
        rs.Close()
        Log("Symbol {0} added to {1}", sSymbol, msProfilePath)
        Return True
    End Function

    Private Sub SignalWatch_RemoveAllSymbols() Implements IOTSignalWatch.RemoveAllSymbols
        If msProfilePath.Length = 0 Then Exit Sub
        goGlobals.gdbProfile.Execute("DELETE FROM [" & FOCUS_LIST_TABLE & "]")
        RefreshAllCharts()
    End Sub

    ''' <summary>
    ''' Adds the symbols of another profile that the open one lacks.
    ''' </summary>
    Private Function SignalWatch_ImportMySymbols(ByVal sProfile As String) As Boolean Implements IOTSignalWatch.ImportMySymbols
        If msProfilePath.Length = 0 OrElse ProfileFile(sProfile).Length = 0 Then Return False
        ImportSymbols(ProfileFile(sProfile))
        Return True
    End Function

    ''' <summary>
    ''' A field of the symbol's focus list row; Nothing when the symbol or the field is not there.
    ''' </summary>
    Private ReadOnly Property SignalWatch_GetField(ByVal sSymbol As String, ByVal sField As String) As Object Implements IOTSignalWatch.GetField
        Get
            Dim oRow As Dictionary(Of String, Object) = FocusListRow(sSymbol, "")
            Dim oValue As Object = Nothing
            If oRow IsNot Nothing Then oRow.TryGetValue(sField, oValue)
            Return oValue
        End Get
    End Property

    ''' <summary>
    ''' Sets a field of the symbol's focus list row; False when the symbol or the field is not there.
    ''' </summary>
    Private Function SignalWatch_SetFieldLong(ByVal sSymbol As String, ByVal sCountry As String, ByVal sField As String, ByVal nValue As Integer) As Boolean Implements IOTSignalWatch.SetFieldLong
        Dim oRow As Dictionary(Of String, Object) = FocusListRow(sSymbol, sCountry)
        If oRow Is Nothing OrElse Not oRow.ContainsKey(sField) Then Return False

        Dim rs As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset(FOCUS_LIST_TABLE)
        Try
            Do While Not rs.EOF
                If String.Equals(CStr(rs.Fields("Symbol").Value), sSymbol, StringComparison.OrdinalIgnoreCase) AndAlso
                   String.Equals(CStr(rs.Fields("Country").Value), CStr(oRow("Country")), StringComparison.OrdinalIgnoreCase) Then
                    rs.Edit()
                    rs.Fields(sField).Value = nValue
                    rs.Update()
                    Exit Do
                End If
                rs.MoveNext()
            Loop
        Finally
            rs.Close()
        End Try
        RefreshAllCharts()
        Return True
    End Function

    ''' <summary>
    ''' The symbol's name, country, exchange and type as the focus list holds them.
    ''' </summary>
    Private Function SignalWatch_GetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tSymbolInfo As TypeSymbolInfo) As Boolean Implements IOTSignalWatch.GetSymbolInfo
        Dim oRow As Dictionary(Of String, Object) = FocusListRow(sSymbol, sCountry)
        If oRow Is Nothing Then Return False
        tSymbolInfo.sName = CStr(oRow("Symbol"))
        tSymbolInfo.sCountry = CStr(oRow("Country"))
        tSymbolInfo.sExchange = CStr(oRow("ExchangeName"))
        tSymbolInfo.nSymbolType = CType(CInt(oRow("Type")), enuSymbolType)
        Return True
    End Function

    ''' <summary>
    ''' The program's symbol object (020 CSymbol) of a symbol of the open profile, with the exchange
    ''' and type the focus list holds for it. Nothing when the symbol is not in the profile or the
    ''' data server's part is not installed.
    ''' </summary>
    Private Function SignalWatch_GetSymbol(ByVal sSymbol As String, ByVal sCountry As String) As INSSymbol Implements IOTSignalWatch.GetSymbol
        Dim oRow As Dictionary(Of String, Object) = FocusListRow(sSymbol, sCountry)
        If oRow Is Nothing Then Return Nothing
        Dim oSymbol As INSSymbol = TryCast(CreateInstalled(SYMBOL_PROGID), INSSymbol)
        If oSymbol Is Nothing Then Return Nothing
        oSymbol.Initialize(CStr(oRow("Symbol")), CStr(oRow("Country")), CStr(oRow("ExchangeName")), CType(CInt(oRow("Type")), enuSymbolType))
        Return oSymbol
    End Function

#End Region

#Region "Time frame, mode and market date"

    ''' <summary>
    ''' The main time frame changes; the charts show it.
    ''' </summary>
    Private Sub SignalWatch_PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTSignalWatch.PeriodicityCompression
        goGlobals.MainPeriodicity = nPeriodicity
        goGlobals.MainCompression = nCompression
        RefreshAllCharts()
    End Sub

    Private ReadOnly Property SignalWatch_Periodicity() As enuPeriodicity Implements IOTSignalWatch.Periodicity
        Get
            Return goGlobals.MainPeriodicity
        End Get
    End Property

    Private ReadOnly Property SignalWatch_Compression() As Short Implements IOTSignalWatch.Compression
        Get
            Return goGlobals.MainCompression
        End Get
    End Property

    Private Property SignalWatch_Mode() As enuMode Implements IOTSignalWatch.Mode
        Get
            Return goGlobals.Mode
        End Get
        Set(ByVal nMode As enuMode)
            goGlobals.Mode = nMode
        End Set
    End Property

    ''' <summary>
    ''' The time frames loaded: the main one, while a profile is open.
    ''' </summary>
    Private Function SignalWatch_LoadedPCs(ByRef anPeriodicities() As enuPeriodicity, ByRef anCompressions() As Short) As Int32 Implements IOTSignalWatch.LoadedPCs
        If msProfilePath.Length = 0 Then Return 0
        anPeriodicities = New enuPeriodicity() {goGlobals.MainPeriodicity}
        anCompressions = New Short() {goGlobals.MainCompression}
        Return 1
    End Function

    Private Sub SignalWatch_SetMarketDateMode(ByVal bFixed As Boolean) Implements IOTSignalWatch.SetMarketDateMode
        mbFixedMarketDate = bFixed
    End Sub

    Private Sub SignalWatch_SetMarketDate(ByVal dMarketDate As Date) Implements IOTSignalWatch.SetMarketDate
        mdMarketDate = dMarketDate
    End Sub

    ''' <summary>
    ''' The fixed market date when one is set, else the program's now (goGlobals.OT_Now), as a bar
    ''' date of the trade period when one is given.
    ''' </summary>
    Private Function SignalWatch_GetMarketDate(ByVal oTP As INSTradePeriodPC) As Date Implements IOTSignalWatch.GetMarketDate
        Dim dDate As Date = If(mbFixedMarketDate, mdMarketDate, goGlobals.OT_Now())
        If oTP Is Nothing Then Return dDate
        Return oTP.MakeTradeDate(dDate)
    End Function

    Private ReadOnly Property SignalWatch_ProfileDate() As Date Implements IOTSignalWatch.ProfileDate
        Get
            Return SignalWatch_GetMarketDate(Nothing)
        End Get
    End Property

    ''' <summary>
    ''' The trade period of the main time frame in the default market (goTradePeriodMgr, which the
    ''' data server's part sets up).
    ''' </summary>
    Private Function MainTradePeriod(ByVal sMember As String) As INSTradePeriodPC
        If goTradePeriodMgr Is Nothing Then Throw NotInProgram(sMember, "020 VTProcess80 (trade periods)")
        Return goTradePeriodMgr.GetReference("", goTradePeriodMgr.DefaultCountry, goTradePeriodMgr.DefaultExchange, goGlobals.MainPeriodicity, goGlobals.MainCompression)
    End Function

    Private Function SignalWatch_MakeTradeDate(ByVal dDate As Date) As Date Implements IOTSignalWatch.MakeTradeDate
        Return MainTradePeriod("MakeTradeDate").MakeTradeDate(dDate)
    End Function

    Private Function SignalWatch_PrevTradeDate(ByVal dDate As Date) As Date Implements IOTSignalWatch.PrevTradeDate
        Return MainTradePeriod("PrevTradeDate").PrevTradeDate(dDate)
    End Function

    Private Function SignalWatch_NextTradeDate(ByVal dDate As Date) As Date Implements IOTSignalWatch.NextTradeDate
        Return MainTradePeriod("NextTradeDate").NextTradeDate(dDate)
    End Function

#End Region

#Region "Main window and charts"

    Private Sub SignalWatch_MainWindowDetails(ByRef oWindow As IWindowInfo) Implements IOTSignalWatch.MainWindowDetails
        oWindow = moUI.GetIWindowInfo()
    End Sub

    Private Function SignalWatch_MainHandle() As Integer Implements IOTSignalWatch.MainHandle
        Return moUI.GetIWindowInfo().Handle
    End Function

    ''' <summary>
    ''' The chart window; Nothing while it is closed.
    ''' </summary>
    Private Sub SignalWatch_MainChartDetails(ByRef oWindow As IWindowInfo) Implements IOTSignalWatch.MainChartDetails
        oWindow = Nothing
        moWindows.TryGetValue(CHARTS_WINDOW_ID, oWindow)
    End Sub

    Private Sub SignalWatch_CloseCharts() Implements IOTSignalWatch.CloseCharts
        CloseAllCharts()
    End Sub

    Private Sub SignalWatch_CloseOT() Implements IOTSignalWatch.CloseOT
        CloseVT(enumShutdownMethod.enuExitOT)
    End Sub

    Private Property SignalWatch_ChartDate() As Date Implements IOTSignalWatch.ChartDate
        Get
            Return mdChartDate
        End Get
        Set(ByVal dDate As Date)
            mdChartDate = dDate
            RefreshAllCharts()
        End Set
    End Property

    Private Property SignalWatch_ChartBars() As Short Implements IOTSignalWatch.ChartBars
        Get
            Return mnChartBars
        End Get
        Set(ByVal nBars As Short)
            mnChartBars = nBars
            RefreshAllCharts()
        End Set
    End Property

    Private Property SignalWatch_FLVisible() As Boolean Implements IOTSignalWatch.FLVisible
        Get
            Return mbFLVisible
        End Get
        Set(ByVal bVisible As Boolean)
            mbFLVisible = bVisible
            RefreshAllCharts()
        End Set
    End Property

    ''' <summary>
    ''' Whether the chart window is open on the symbol in that time frame.
    ''' </summary>
    Private Function SignalWatch_IsCharted(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IOTSignalWatch.IsCharted
        Return moWindows.ContainsKey(CHARTS_WINDOW_ID) AndAlso
               String.Equals(msChartSymbol, sSymbol, StringComparison.OrdinalIgnoreCase) AndAlso
               goGlobals.MainPeriodicity = nPeriodicity AndAlso goGlobals.MainCompression = nCompression
    End Function

    ''' <summary>
    ''' The chart window shows the symbol (opened when it is closed). With bRequireInProfile a
    ''' symbol the profile lacks is charted only with bAddIfNotInProfile, which adds it.
    ''' </summary>
    Public Sub ReplaceChart(ByVal sSymbol As String, ByVal bRequireInProfile As Boolean, ByVal bAddIfNotInProfile As Boolean) Implements IVTMDIMain.ReplaceChart, IOTSignalWatch.ReplaceChart
        If sSymbol Is Nothing OrElse sSymbol.Trim.Length = 0 Then Exit Sub
        sSymbol = sSymbol.Trim.ToUpperInvariant()
        If bRequireInProfile AndAlso FocusListRow(sSymbol, "") Is Nothing Then
            If Not bAddIfNotInProfile OrElse Not SignalWatch_AddSymbol(sSymbol, "US", "", enuSymbolType.enuSymbolTypeStock) Then
                Log("[Info] ReplaceChart: {0} is not in the profile", sSymbol)
                Exit Sub
            End If
        End If

        msChartSymbol = sSymbol
        If Not moWindows.ContainsKey(CHARTS_WINDOW_ID) Then mnuViewChartsClick()
        ShowChartSymbol(CHARTS_WINDOW_ID)
        Log("Charted {0}", sSymbol)
    End Sub

    ''' <summary>
    ''' The chart window (opened when closed) draws in the font, chart type and colour scheme given
    ''' (its template as the program holds it; Normal is Chart Options' Light scheme, Reversed its
    ''' Dark one, the other schemes keep the colours as Custom does), lWidth by lHeight inside.
    ''' </summary>
    Private Sub SignalWatch_SetupChart(ByVal sFont As String, ByVal fFontSize As Single, ByVal nChartType As enuChartType, ByVal nColorScheme As enuChartColorScheme, ByVal lWidth As Integer, ByVal lHeight As Integer) Implements IOTSignalWatch.SetupChart
        If Not moWindows.ContainsKey(CHARTS_WINDOW_ID) Then mnuViewChartsClick()
        Dim oView As CChartView = moChartViews(CHARTS_WINDOW_ID)
        Dim oTemplate As Object = oView.Chart.Template
        oTemplate.Font = New Font(sFont, fFontSize)
        oTemplate.ChartType = nChartType
        If nColorScheme = enuChartColorScheme.enuChartColorSchemeNormal OrElse nColorScheme = enuChartColorScheme.enuChartColorSchemeReversed Then oTemplate.ApplyColorScheme(nColorScheme = enuChartColorScheme.enuChartColorSchemeReversed)
        oTemplate.Refresh()
        oView.Window.ClientSize = New Size(lWidth, lHeight)
    End Sub

    ''' <summary>
    ''' A signal mark (003 CDrawSignal) at the symbol's bar of the date in that time frame, at its
    ''' low for a long signal, else at its high: on the chart that shows the symbol, else with the
    ''' graphs kept for its chart. Nothing without such a bar.
    ''' </summary>
    Private Sub SignalWatch_AddSignalToChart(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dSigDate As Date, ByVal nSignal As enuSignals) Implements IOTSignalWatch.AddSignalToChart
        Dim oRow As Dictionary(Of String, Object) = FocusListRow(sSymbol, "")
        Dim tDPSymbol As tSymbol
        If oRow Is Nothing OrElse moDPMgr Is Nothing Then Exit Sub
        Dim oDP As CNSDPBase = TryCast(moDPMgr.GetDPEx(CStr(oRow("Symbol")), CStr(oRow("Country")), CStr(oRow("ExchangeName")), CType(CInt(oRow("Type")), enuSymbolType), tDPSymbol, nPeriodicity, nCompression, False), CNSDPBase)
        Dim nRec As Integer = If(oDP Is Nothing, -1, oDP.FindRecordByDate(dSigDate))
        If nRec < 0 Then Exit Sub
        Dim fPrice As Single = If(nSignal = enuSignals.enuSignalsLong OrElse nSignal = enuSignals.enuSignalsReinforcingLong, oDP.Low(nRec), oDP.High(nRec))
        Dim oSignal As New VTGraphs80.CDrawSignal With {.Signal = nSignal}
        oSignal.SetPoints(oDP.TBO(nRec), fPrice, oDP.TBO(nRec), fPrice)

        For Each oPair As KeyValuePair(Of Short, VTProcess80.CRTData) In moChartData
            If String.Equals(oPair.Value.Symbol, sSymbol, StringComparison.OrdinalIgnoreCase) Then
                CType(moChartViews(oPair.Key).Chart, IOTGraphManager).AddGraph(oSignal, enuPCDChartZone.enuChartZonePrices)
                Exit Sub
            End If
        Next
        Dim abSettings() As Byte = CType(CType(oSignal, IOTGraph).GetSettings(), Byte())
        Using oStream As New IO.MemoryStream, oWriter As New IO.BinaryWriter(oStream)
            oWriter.Write(Convert.FromBase64String(goProfileIni.LoadData(INI_SECT_CHART_GRAPHS, CStr(oRow("Symbol")), "")))
            oWriter.Write(CInt(enuGraphType.enuGraphTypeSignal))
            oWriter.Write(abSettings.Length)
            oWriter.Write(abSettings)
            oWriter.Flush()
            goProfileIni.SaveData(INI_SECT_CHART_GRAPHS, CStr(oRow("Symbol")), Convert.ToBase64String(oStream.ToArray()))
        End Using
    End Sub

    Private Sub SignalWatch_RefreshChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IOTSignalWatch.RefreshChart
        If String.Equals(msChartSymbol, sSymbol, StringComparison.OrdinalIgnoreCase) Then RefreshAllCharts()
    End Sub

    Private Sub SignalWatch_RefreshCharts() Implements IOTSignalWatch.RefreshCharts
        RefreshAllCharts()
    End Sub

    ''' <summary>
    ''' The symbol's focus list row shows new values (positions, prices): the chart window redraws.
    ''' </summary>
    Private Sub SignalWatch_RefreshRowFL(ByVal sSymbol As String) Implements IOTSignalWatch.RefreshRowFL
        RefreshAllCharts()
    End Sub

    ''' <summary>
    ''' An alert line, or a fulcrum, of the symbol's chart was switched or taken off: the chart
    ''' redraws it from the alert and fulcrum managers.
    ''' </summary>
    Private Sub SignalWatch_EnableTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal lAlertID As Integer, ByVal bEnable As Boolean, ByVal nAlertLine As Short) Implements IOTSignalWatch.EnableTrendlineAlert
        Log("Alert {0} of {1} {2}", lAlertID, sSymbol, If(bEnable, "enabled", "disabled"))
        SignalWatch_RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    Private Sub SignalWatch_RemoveTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal lAlertID As Integer, ByVal bRemoveChart As Boolean) Implements IOTSignalWatch.RemoveTrendlineAlert
        Log("Alert {0} of {1} removed", lAlertID, sSymbol)
        SignalWatch_RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    Private Sub SignalWatch_RemoveFulcrum(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal lFulcrumID As Integer) Implements IOTSignalWatch.RemoveFulcrum
        Log("Fulcrum {0} of {1} removed", lFulcrumID, sSymbol)
        SignalWatch_RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    ''' <summary>
    ''' The Market table of the chart window switches between its summary and session views.
    ''' </summary>
    Private Sub SignalWatch_SwitchSessionsView(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IOTSignalWatch.SwitchSessionsView
        SignalWatch_RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    Friend Sub RefreshAllCharts()
        For Each oWindow As IWindowInfo In moWindows.Values
            oWindow.Refresh()
        Next
    End Sub

#End Region

#Region "Trade graphics of the charts"

    Private Shared Function GraphKey(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
        Return String.Join("|", sSymbol, sCountry, sExchange, CInt(nSymbolType), CInt(nPeriodicity), nCompression)
    End Function

    Private Function Graphs(ByVal sKey As String) As List(Of IOTGraph)
        Dim colGraphs As List(Of IOTGraph) = Nothing
        If Not mcolGraphs.TryGetValue(sKey, colGraphs) Then
            colGraphs = New List(Of IOTGraph)
            mcolGraphs.Add(sKey, colGraphs)
        End If
        Return colGraphs
    End Function

    Private Function SignalWatch_AddGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean Implements IOTSignalWatch.AddGraph
        Dim colGraphs As List(Of IOTGraph) = Graphs(GraphKey(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression))
        If oGraph Is Nothing OrElse colGraphs.Contains(oGraph) Then Return False
        colGraphs.Add(oGraph)
        SignalWatch_RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)
        Return True
    End Function

    Private Function SignalWatch_ChangeGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean Implements IOTSignalWatch.ChangeGraph
        If Not Graphs(GraphKey(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)).Contains(oGraph) Then Return False
        oGraph.Refresh()
        SignalWatch_RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)
        Return True
    End Function

    Private Function SignalWatch_DeleteGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean Implements IOTSignalWatch.DeleteGraph
        If Not Graphs(GraphKey(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)).Remove(oGraph) Then Return False
        SignalWatch_RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)
        Return True
    End Function

    ''' <summary>
    ''' The chart's graphic of that type with that tag; Nothing when there is none.
    ''' </summary>
    Private Function SignalWatch_GetGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal nGraphType As enuGraphType, ByVal nTag As Integer) As IOTGraph Implements IOTSignalWatch.GetGraph
        For Each oGraph As IOTGraph In Graphs(GraphKey(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression))
            If oGraph.Type = nGraphType AndAlso Object.Equals(oGraph.GetTag(), CObj(nTag)) Then Return oGraph
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The graphic becomes the chart's selected one.
    ''' </summary>
    Private Function SignalWatch_SelectGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean Implements IOTSignalWatch.SelectGraph
        Dim colGraphs As List(Of IOTGraph) = Graphs(GraphKey(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression))
        If Not colGraphs.Contains(oGraph) Then Return False
        For Each oOther As IOTGraph In colGraphs
            oOther.Selected = oOther Is oGraph
        Next
        SignalWatch_RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)
        Return True
    End Function

#End Region

#Region "Data, plottables and processing"

    ''' <summary>
    ''' The symbol's live data from the data server's data pack manager (020); Nothing while that part
    ''' is not installed. A reference taken with a listener is the data server's, which tells the
    ''' listener of the symbol's ticks (oNotify) and trades (oNotifyTicks).
    ''' </summary>
    Private Function SignalWatch_GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify) As IOTRTData Implements IOTSignalWatch.GetDataReference
        Return SignalWatch_GetDataReferenceEx(sSymbol, sCountry, sExchange, nSymbolType, oNotify, Nothing)
    End Function

    Private Function SignalWatch_GetDataReferenceEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData Implements IOTSignalWatch.GetDataReferenceEx
        Dim oRTData As IOTRTData = Nothing
        Dim tDPSymbol As tSymbol
        If moDPMgr Is Nothing Then Return Nothing
        If oNotify IsNot Nothing OrElse oNotifyTicks IsNot Nothing Then Return VTProcess80.modMain.goDataServer.GetReferenceEx(sSymbol, sCountry, sExchange, nSymbolType, oNotify, oNotifyTicks)
        moDPMgr.GetDataReference(sSymbol, sCountry, sExchange, nSymbolType, tDPSymbol, goGlobals.MainPeriodicity, goGlobals.MainCompression, False, oRTData)
        Return oRTData
    End Function

    Private Sub SignalWatch_FreeDataReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify) Implements IOTSignalWatch.FreeDataReference
        SignalWatch_FreeDataReferenceEx(oData, oNotify, Nothing)
    End Sub

    Private Sub SignalWatch_FreeDataReferenceEx(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) Implements IOTSignalWatch.FreeDataReferenceEx
        If moDPMgr IsNot Nothing Then VTProcess80.modMain.goDataServer.FreeReference(oData, oNotify, oNotifyTicks)
    End Sub

    ''' <summary>
    ''' A live field of a symbol of the open profile as text; empty without data. The symbol's data
    ''' is taken from the data server at the first call (opened on the feed while it is connected)
    ''' and held, so the fields follow the feed.
    ''' </summary>
    Private Function SignalWatch_GetRTField(ByVal sSymbol As String, ByVal nFieldID As enuField) As String Implements IOTSignalWatch.GetRTField
        Dim oRow As Dictionary(Of String, Object) = FocusListRow(sSymbol, "")
        Dim oRTData As IOTRTData = Nothing
        If oRow Is Nothing Then Return String.Empty
        If Not mcolRTFieldData.TryGetValue(sSymbol, oRTData) Then
            oRTData = VTProcess80.modMain.goDataServer.GetReference(CStr(oRow("Symbol")), CStr(oRow("Country")), CStr(oRow("ExchangeName")), CType(CInt(oRow("Type")), enuSymbolType))
            mcolRTFieldData.Add(sSymbol, oRTData)
        End If
        Return oRTData.GetRTFieldString(nFieldID)
    End Function

    ''' <summary>
    ''' The date of the symbol's last bar in the time frame; Date.MinValue without data.
    ''' </summary>
    Private ReadOnly Property SignalWatch_LastDPDate(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date Implements IOTSignalWatch.LastDPDate
        Get
            Dim oRow As Dictionary(Of String, Object) = FocusListRow(sSymbol, "")
            Dim tDPSymbol As tSymbol
            If oRow Is Nothing OrElse moDPMgr Is Nothing Then Return Date.MinValue
            Dim oDP As CNSDPBase = TryCast(moDPMgr.GetDPEx(CStr(oRow("Symbol")), CStr(oRow("Country")), CStr(oRow("ExchangeName")), CType(CInt(oRow("Type")), enuSymbolType), tDPSymbol, nPeriodicity, nCompression, False), CNSDPBase)
            If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Return Date.MinValue
            Return oDP.Date(oDP.NumRec - 1)
        End Get
    End Property

    ''' <summary>
    ''' A plottable (indicator, stop, system) of the program by its ProgId.
    ''' </summary>
    Private Function SignalWatch_CreatePlottable(ByVal sProgID As String) As INSPlottable Implements IOTSignalWatch.CreatePlottable
        Return TryCast(CreateInstalled(sProgID), INSPlottable)
    End Function

    ''' <summary>
    ''' The program's indicator library (021 VTIndi80).
    ''' </summary>
    Private Function SignalWatch_IndicatorLib() As INSIndicatorLib Implements IOTSignalWatch.IndicatorLib
        If moIndicatorLib Is Nothing Then moIndicatorLib = New VTIndi80.CIndicatorLib
        Return moIndicatorLib
    End Function

    ''' <summary>
    ''' The stops the plug-in loader holds (018 modSDK: those of Dlls\VTStops80.dll, Plugins, SDK
    ''' and the scripts): their names and ProgIDs.
    ''' </summary>
    Private Function SignalWatch_GetAllStops(ByRef SasNames() As String, ByRef asProgIDs() As String) As Integer Implements IOTSignalWatch.GetAllStops
        SasNames = VTVotingEngine80.modSDK.gcolAllStops.Keys.Cast(Of String).ToArray()
        asProgIDs = VTVotingEngine80.modSDK.gcolAllStops.Values.Cast(Of String).ToArray()
        Return SasNames.Length
    End Function

    Private Sub SignalWatch_CancelProcess() Implements IOTSignalWatch.CancelProcess
        goProcess.CancelProcess()
    End Sub

    Private Function SignalWatch_ProcessIsCancellable() As Boolean Implements IOTSignalWatch.ProcessIsCancellable
        Return goProcess.ProcessIsCancelable
    End Function

    ''' <summary>
    ''' The current signals and patterns of the open profile's symbols as the analysis stored them
    ''' (the latest whole-record signal statistics of each symbol at the main time frame, table
    ''' SignalStats): the symbols with a long signal (a new, reinforcing, pending or trading one)
    ''' and those with a short one, each with its signal and pattern direction.
    ''' </summary>
    Private Sub SignalWatch_GetCurrentSignalsAndPatterns(ByRef atSymbolsLong() As tSymbol, ByRef anSignalsLong() As enuSignals, ByRef anPatternsLong() As enuPatternDirection, ByRef atSymbolsShort() As tSymbol, ByRef anSignalsShort() As enuSignals, ByRef anPatternsShort() As enuPatternDirection, ByRef bUseSecondList As Boolean) Implements IOTSignalWatch.GetCurrentSignalsAndPatterns
        Dim colLatest As New Dictionary(Of String, Object())(StringComparer.OrdinalIgnoreCase)
        If msProfilePath.Length > 0 AndAlso DAOTableExists(goGlobals.gdbProfile, "SignalStats") Then
            Dim rs As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset("SELECT * FROM [SignalStats] ORDER BY [SIGRUNDATE]")
            Do While Not rs.EOF
                If CStr(ScreenForNull(rs.Fields("Name").Value, "")).Length = 0 AndAlso CInt(rs.Fields("Periodicity").Value) = goGlobals.MainPeriodicity AndAlso CInt(rs.Fields("Compression").Value) = goGlobals.MainCompression Then
                    colLatest(CStr(rs.Fields("SYMBOL").Value)) = New Object() {New tSymbol With {.sSymbol = CStr(rs.Fields("SYMBOL").Value), .sCountry = CStr(rs.Fields("COUNTRY").Value), .sExchange = CStr(rs.Fields("EXCHANGE").Value), .nSymbolType = CType(CInt(rs.Fields("SYMBOLTYPE").Value), enuSymbolType)},
                                                                               CType(CInt(ScreenForNull(rs.Fields("SIG").Value, 0)), enuSignals), CType(CInt(ScreenForNull(rs.Fields("PD").Value, enuPatternDirection.enuNone)), enuPatternDirection)}
                End If
                rs.MoveNext()
            Loop
            rs.Close()
        End If
        Dim aoLong As Object()() = colLatest.Values.Where(Function(a) a(1) > 0 AndAlso (a(1) And (enuSignals.enuSignalsLong Or enuSignals.enuSignalsReinforcingLong Or enuSignals.enuSignalsTradingLong Or enuSignals.enuSignalsPendingLong)) <> 0).ToArray()
        Dim aoShort As Object()() = colLatest.Values.Where(Function(a) a(1) > 0 AndAlso (a(1) And (enuSignals.enuSignalsShort Or enuSignals.enuSignalsReinforcingShort Or enuSignals.enuSignalsTradingShort Or enuSignals.enuSignalsPendingShort)) <> 0).ToArray()
        atSymbolsLong = aoLong.Select(Function(a) CType(a(0), tSymbol)).ToArray()
        anSignalsLong = aoLong.Select(Function(a) CType(a(1), enuSignals)).ToArray()
        anPatternsLong = aoLong.Select(Function(a) CType(a(2), enuPatternDirection)).ToArray()
        atSymbolsShort = aoShort.Select(Function(a) CType(a(0), tSymbol)).ToArray()
        anSignalsShort = aoShort.Select(Function(a) CType(a(1), enuSignals)).ToArray()
        anPatternsShort = aoShort.Select(Function(a) CType(a(2), enuPatternDirection)).ToArray()
        bUseSecondList = False
    End Sub

    ''' <summary>
    ''' The strategy manager's details of the order at the last bar of a symbol of the open profile
    ''' in that time frame (018 CStrategyManager.CurrentOrderDetails), from the symbol's data and
    ''' the signals of its analysis (run as needed when it holds none). False without the symbol,
    ''' its data or its signals.
    ''' </summary>
    Private Function SignalWatch_CurrentOrderDetails(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean Implements IOTSignalWatch.CurrentOrderDetails
        Dim oRow As Dictionary(Of String, Object) = FocusListRow(sSymbol, sCountry)
        If oRow Is Nothing OrElse goVote Is Nothing Then Return False
        Dim oAnalyze As VTProcess80.CAnalyze = VTProcess80.modMain.goAnalyzeServer.GetReference(CStr(oRow("Symbol")), CStr(oRow("Country")), CStr(oRow("ExchangeName")), CType(CInt(oRow("Type")), enuSymbolType), Nothing)
        ' The analysis's data is the data server's reference of the symbol.
        Dim oData As VTProcess80.CRTData = VTProcess80.modMain.goDataServer.GetReference(CStr(oRow("Symbol")), CStr(oRow("Country")), CStr(oRow("ExchangeName")), CType(CInt(oRow("Type")), enuSymbolType), Nothing)
        Try
            If oAnalyze.SignalsPC("", nPeriodicity, nCompression) Is Nothing Then oAnalyze.RunAnalysisAsNeeded(nPeriodicity, nCompression)
            Return CType(goVote, CStrategyBlockBase).CurrentOrderDetails(oData.DPObject(nPeriodicity, nCompression), oAnalyze.SignalsPC("", nPeriodicity, nCompression), nPeriodicity, nCompression, dSignalDate, dEntryDate, nAdvisor, sClosestStop, fClosestStopLevel, sChartTemplate)
        Finally
            VTProcess80.modMain.goDataServer.FreeReference(oData, Nothing)
            VTProcess80.modMain.goAnalyzeServer.FreeReference(oAnalyze, Nothing)
        End Try
    End Function

    Private Sub SignalWatch_SubscribeAnalyzeNotification(ByVal oNotifee As INSAnalyzeNotify, ByRef sHandle As String) Implements IOTSignalWatch.SubscribeAnalyzeNotification
        sHandle = Guid.NewGuid.ToString("N")
        mcolAnalyzeNotify.Add(sHandle, oNotifee)
    End Sub

    Private Sub SignalWatch_UnSubscribeAnalyzeNotification(ByVal sHandle As String) Implements IOTSignalWatch.UnSubscribeAnalyzeNotification
        If sHandle IsNot Nothing Then mcolAnalyzeNotify.Remove(sHandle)
    End Sub

#End Region

#Region "Brokerage"

    Private Sub SignalWatch_SubscribeOrderNotification(ByVal oNotifee As IOrderEventsNotify, ByRef sHandle As String) Implements IOTSignalWatch.SubscribeOrderNotification
        sHandle = moBrokerEvents.Subscribe(oNotifee)
    End Sub

    Private Sub SignalWatch_UnSubscribeOrderNotification(ByVal sHandle As String) Implements IOTSignalWatch.UnSubscribeOrderNotification
        moBrokerEvents.UnSubscribe(sHandle)
    End Sub

    Private Sub SignalWatch_SubscribeAlertNotification(ByVal oNotifee As IAlertNotify, ByRef sHandle As String) Implements IOTSignalWatch.SubscribeAlertNotification
        sHandle = moBrokerEvents.Subscribe(oNotifee)
    End Sub

    Private Sub SignalWatch_UnSubscribeAlertNotification(ByVal sName As String) Implements IOTSignalWatch.UnSubscribeAlertNotification
        moBrokerEvents.UnSubscribe(sName)
    End Sub

    Private Sub SignalWatch_SubscribeFulcrumNotification(ByVal oNotifee As IFulcrumNotify, ByRef sHandle As String) Implements IOTSignalWatch.SubscribeFulcrumNotification
        sHandle = moBrokerEvents.Subscribe(oNotifee)
    End Sub

    Private Sub SignalWatch_UnSubscribeFulcrumNotification(ByVal sName As String) Implements IOTSignalWatch.UnSubscribeFulcrumNotification
        moBrokerEvents.UnSubscribe(sName)
    End Sub

    Private Sub SignalWatch_SubscribePositionNotification(ByVal oNotifee As IPositionEventsNotify, ByRef sHandle As String) Implements IOTSignalWatch.SubscribePositionNotification
        sHandle = moBrokerEvents.Subscribe(oNotifee)
    End Sub

    Private Sub SignalWatch_UnSubscribePositionNotification(ByVal sHandle As String) Implements IOTSignalWatch.UnSubscribePositionNotification
        moBrokerEvents.UnSubscribe(sHandle)
    End Sub

    Private Sub SignalWatch_SubscribeBrokerNotification(ByVal oNotifee As IBrokerEventsNotify, ByRef sHandle As String) Implements IOTSignalWatch.SubscribeBrokerNotification
        sHandle = moBrokerEvents.Subscribe(oNotifee)
    End Sub

    Private Sub SignalWatch_UnSubscribeBrokerNotification(ByVal sHandle As String) Implements IOTSignalWatch.UnSubscribeBrokerNotification
        moBrokerEvents.UnSubscribe(sHandle)
    End Sub

    ''' <summary>
    ''' The brokerage engine made sBroker the default broker.
    ''' </summary>
    Private Sub SignalWatch_SetBroker(ByVal sBroker As String) Implements IOTSignalWatch.SetBroker
        msBroker = sBroker
        Log("Broker: {0}", sBroker)
        RefreshAllCharts()
    End Sub

    ''' <summary>
    ''' The brokers were set up anew (Edit > Broker Settings, a licence that came in): the broker
    ''' menu items follow them.
    ''' </summary>
    Private Sub SignalWatch_RefreshBrokerList() Implements IOTSignalWatch.RefreshBrokerList
        Log("Broker list refreshed; default broker {0}", msBroker)
        RefreshAllCharts()
    End Sub

    Private Sub SignalWatch_BrokerDisconnected() Implements IOTSignalWatch.BrokerDisconnected
        mbBrokerConnected = False
        Log("Broker {0} disconnected", msBroker)
    End Sub

    Private Sub SignalWatch_BrokerReconnected() Implements IOTSignalWatch.BrokerReconnected
        mbBrokerConnected = True
        Log("Broker {0} reconnected", msBroker)
    End Sub

    Private Sub SignalWatch_EliteConnectionUpdate(ByVal bConnected As Boolean) Implements IOTSignalWatch.EliteConnectionUpdate
        mbEliteConnected = bConnected
        Log("Elite Trader {0}", If(bConnected, "connected", "disconnected"))
    End Sub

    ''' <summary>
    ''' The alert of new order notifications is switched on or off.
    ''' </summary>
    Private Sub SignalWatch_NotificationsAlert(ByVal bEnable As Boolean) Implements IOTSignalWatch.NotificationsAlert
        mbNotificationsAlert = bEnable
        Log("Order notifications alert {0}", If(bEnable, "on", "off"))
    End Sub

    ''' <summary>
    ''' The subscription check before a licensed broker is used: the licence is asked anew
    ''' (037 CSecurity, which asks the licence server).
    ''' </summary>
    Private Sub SignalWatch_PerformDalrizaSubCheck() Implements IOTSignalWatch.PerformDalrizaSubCheck
        VTBrokerageEngine80.modBrokerageEngine.goSecurity.Initialize()
    End Sub

    ''' <summary>
    ''' Whether the registered user has signed the brokerage agreement, as the web service (023)
    ''' answers.
    ''' </summary>
    Private Function SignalWatch_DoBrokerageAgreementCheck() As Boolean Implements IOTSignalWatch.DoBrokerageAgreementCheck
        Using oWebComm As New VTWeb80.CWebComm
            Return oWebComm.HasBrokerageAgreement(VTBrokerageEngine80.modBrokerageEngine.goSecurity.UserName, String.Empty)
        End Using
    End Function

    Private Function SignalWatch_GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer Implements IOTSignalWatch.GetSimulationOrdersFromPortfolio
        Return goBrokerManager.GetSimulationOrdersFromPortfolio(sAccountName, aoOrders)
    End Function

    ''' <summary>
    ''' Sends an e-mail through the web service (023).
    ''' </summary>
    Private Function SignalWatch_SendEmail(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean) As Boolean Implements IOTSignalWatch.SendEmail
        Using oWebComm As New VTWeb80.CWebComm
            Return oWebComm.SendEMail(nCustNum, sFrom, sFromName, sTo, sToName, sSubject, sBody, bHighPriority)
        End Using
    End Function

#End Region

#Region "Program"

    Private ReadOnly Property SignalWatch_AppPath() As String Implements IOTSignalWatch.AppPath
        Get
            Return msAppPath
        End Get
    End Property

    Private ReadOnly Property SignalWatch_Initialized() As Boolean Implements IOTSignalWatch.Initialized
        Get
            Return mbInitialized
        End Get
    End Property

    ''' <summary>
    ''' An item of an ini file (of the program's folder when the path is relative).
    ''' </summary>
    Private Property SignalWatch_IniFile(ByVal sFile As String, ByVal sSection As String, ByVal sItem As String) As String Implements IOTSignalWatch.IniFile
        Get
            Return CIni.LoadStringFromIni(IO.Path.Combine(msAppPath, sFile), sSection, sItem, String.Empty)
        End Get
        Set(ByVal sValue As String)
            CIni.SaveStringToIni(IO.Path.Combine(msAppPath, sFile), sSection, sItem, sValue)
        End Set
    End Property

#End Region

#Region "Members whose part is not in the program yet"

    Private ReadOnly Property SignalWatch_Version() As Short Implements IOTSignalWatch.Version
        Get
            Return CShort(goGlobals.PRODUCT_DISPLAY_VER)
        End Get
    End Property

    Private ReadOnly Property SignalWatch_CommandCount() As Integer Implements IOTSignalWatch.CommandCount
        Get
            Return goOTProcessCallback.ProcessSymbolCmdCount()
        End Get
    End Property

    Private Property SignalWatch_Strategy() As String Implements IOTSignalWatch.Strategy
        Get
            Return goVote.BestStrategy
        End Get
        Set(ByVal sValue As String)
            goVote.BestStrategy = sValue
        End Set
    End Property

    Private Property SignalWatch_FLSort() As String Implements IOTSignalWatch.FLSort
        Get
            Throw NotInProgram("FLSort", "039 VTCore80 (focus list)")
        End Get
        Set(ByVal sValue As String)
            Throw NotInProgram("FLSort", "039 VTCore80 (focus list)")
        End Set
    End Property

    ''' <summary>
    ''' The focus list's chosen symbol list, by its name: the open profile's [OmniScans] ActiveList
    ''' keeps its ID (which the reports' list filter reads, 019 COrders). A list that is not there
    ''' is not set.
    ''' </summary>
    Private Property SignalWatch_FLList() As String Implements IOTSignalWatch.FLList
        Get
            If msProfilePath.Length = 0 Then Return String.Empty
            Dim sListID As String = goProfileIni.LoadData("OmniScans", "ActiveList", "0")
            Dim oList As GalteRix.CSymbolList = FindScanList(sListID)
            Return If(oList Is Nothing, sListID, oList.ListName)
        End Get
        Set(ByVal sValue As String)
            Dim oList As GalteRix.CSymbolList = FindScanList(sValue)
            If msProfilePath.Length = 0 OrElse oList Is Nothing Then
                Log("[Info] FLList: no profile is open or no list is named {0}", sValue)
                Exit Property
            End If
            goProfileIni.SaveData("OmniScans", "ActiveList", oList.ListID)
        End Set
    End Property

    Private Sub SignalWatch_EnableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String) Implements IOTSignalWatch.EnableFLFilter
        Throw NotInProgram("EnableFLFilter", "039 VTCore80 (focus list)")
    End Sub

    Private Sub SignalWatch_DisableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String) Implements IOTSignalWatch.DisableFLFilter
        Throw NotInProgram("DisableFLFilter", "039 VTCore80 (focus list)")
    End Sub

    Private Sub SignalWatch_SetDataService(ByVal sServiceID As String, ByVal sUserName As String, ByVal sPassword As String, ByVal bEndOfDay As Boolean, ByVal bIntraday As Boolean, ByVal bRealtime As Boolean, ByVal nTab As Short) Implements IOTSignalWatch.SetDataService
        SetDataService(sServiceID, sUserName, sPassword)
    End Sub

    Private Sub SignalWatch_SetDataSettings(ByVal nOnDemand As IOTSignalWatch.enuCheckState, ByVal nAllowIntraday As IOTSignalWatch.enuCheckState) Implements IOTSignalWatch.SetDataSettings
        Throw NotInProgram("SetDataSettings", "026 NSDataSettings (on-demand and intraday data settings; no part holds them)")
    End Sub

    Private Sub SignalWatch_RunAutoMode(ByVal nNumProfiles As Integer, ByRef asProfiles() As String, ByVal nCollectData As IOTSignalWatch.enuCheckState, ByVal nUpdatePortfolio As IOTSignalWatch.enuCheckState, ByVal nAnalyze As IOTSignalWatch.enuCheckState, ByVal nOptionAsNeeded As IOTSignalWatch.enuCheckState) Implements IOTSignalWatch.RunAutoMode
        RunAutoMode(asProfiles.Take(nNumProfiles).ToArray(), nCollectData <> IOTSignalWatch.enuCheckState.enuUnchecked, nUpdatePortfolio <> IOTSignalWatch.enuCheckState.enuUnchecked, nAnalyze <> IOTSignalWatch.enuCheckState.enuUnchecked, nOptionAsNeeded <> IOTSignalWatch.enuCheckState.enuUnchecked)
    End Sub

    Private Function SignalWatch_GetFLQuery(ByVal sList As String) As String Implements IOTSignalWatch.GetFLQuery
        Return ScanListQuery(sList)
    End Function

    Private Sub SignalWatch_GetFLLists(ByVal bEnabledOnly As Boolean, ByRef lNumLists As Integer, ByRef asLists() As String) Implements IOTSignalWatch.GetFLLists
        asLists = ScanListNames(bEnabledOnly) : lNumLists = asLists.Length
    End Sub

    Private Function SignalWatch_FLListExists(ByVal sList As String, ByVal bEnabledOnly As Boolean) As Boolean Implements IOTSignalWatch.FLListExists
        Return ScanListNames(bEnabledOnly).Contains(sList, StringComparer.OrdinalIgnoreCase)
    End Function

    Private Sub SignalWatch_GetListSymbols(ByVal sList As String, ByVal bFilter As Boolean, ByRef atSymbols() As tSymbol, ByRef nNumSymbols As Integer) Implements IOTSignalWatch.GetListSymbols
        nNumSymbols = 0 : If FindScanList(sList) IsNot Nothing Then FindScanList(sList).GetSymbolsUsedInVb60(atSymbols, nNumSymbols)
    End Sub

    Private Function SignalWatch_InList(ByVal sListName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOTSignalWatch.InList
        Return InScanList(sListName, sSymbol, sCountry, sExchange, nSymbolType)
    End Function

    ''' <summary>
    ''' The symbols of a shipped symbol list (as File > Import Symbols imports it) into the profile;
    ''' False when the profile or the list is not there.
    ''' </summary>
    Private Function SignalWatch_ImportList(ByVal sProfile As String, ByVal sListName As String) As Boolean Implements IOTSignalWatch.ImportList
        Dim sPath As String = ProfileFile(sProfile)
        If sPath.Length = 0 OrElse Not IO.File.Exists(ShippedList(sListName)) Then Return False
        If String.Equals(sPath, msProfilePath, StringComparison.OrdinalIgnoreCase) Then
            ImportSymbols(ShippedList(sListName))
            Return True
        End If
        Dim oDB As DAO.Database = VCheck.modGlobals.goDBEngine.OpenDatabase(sPath)
        Try
            ImportSymbols(ShippedList(sListName), oDB)
        Finally
            oDB.Close()
        End Try
        Return True
    End Function

    Private Function SignalWatch_RefreshList(ByVal sListID As String) As Boolean Implements IOTSignalWatch.RefreshList
        Return FindScanList(sListID) IsNot Nothing AndAlso moOmniScans.AnalyzeList(FindScanList(sListID), True, "")
    End Function

    ''' <summary>
    ''' The profile's table sTableName of the symbols of the symbol list (019 COrders, as the
    ''' reports make it); nothing without the list.
    ''' </summary>
    Private Sub SignalWatch_CreateListSymbolsTable(ByVal sTableName As String, ByVal sListName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTSignalWatch.CreateListSymbolsTable
        Dim oList As GalteRix.CSymbolList = FindScanList(sListName)
        If oList IsNot Nothing Then Call New VTReportingEngine80.COrders().CreateListSymbolsTable(enuScanList.enuScanListSpecific, oList.ListID, nPeriodicity, nCompression, sTableName, moOmniScans)
    End Sub

    Private Sub SignalWatch_DeleteListSymbolsTable(ByVal sTableName As String) Implements IOTSignalWatch.DeleteListSymbolsTable
        DAODeleteTable(goGlobals.gdbProfile, sTableName)
    End Sub

    Private Function SignalWatch_GetProfileTimeframes(ByVal sProfile As String, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Int32, ByRef abAnalysis() As Boolean) As Integer Implements IOTSignalWatch.GetProfileTimeframes
        Return ProfileTimeframes(sProfile, anPeriodicity, anCompression, abAnalysis)
    End Function

    Private Function SignalWatch_GetProfileEnabledStrategies(ByVal sProfile As String) As String() Implements IOTSignalWatch.GetProfileEnabledStrategies
        Return EnabledStrategies(sProfile)
    End Function

    Private Function SignalWatch_GetProfileLists(ByVal sProfile As String) As String() Implements IOTSignalWatch.GetProfileLists
        Return ProfileScanLists(sProfile)
    End Function

    Private Function SignalWatch_GetParameterList() As CSFData Implements IOTSignalWatch.GetParameterList
        Return goVote.GetSFParameterList()
    End Function

    Private Sub SignalWatch_SetParameters(ByVal oData As CSFData) Implements IOTSignalWatch.SetParameters
        goVote.SetSFParameters(oData)
    End Sub

    Private Sub SignalWatch_SaveStrategy(ByVal sStrategy As String) Implements IOTSignalWatch.SaveStrategy
        CType(goVote, VTVotingEngine80.CStrategyManager).Strategy(sStrategy).SaveSettings("", False)
    End Sub

    Private Function SignalWatch_GetPerformanceDetailReport(ByVal sStrategy As String) As CSFData Implements IOTSignalWatch.GetPerformanceDetailReport
        Throw NotInProgram("GetPerformanceDetailReport", "018 VTVotingEngine80 (strategies)")
    End Function

    Private Function SignalWatch_GetAnalyzeSettings(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean Implements IOTSignalWatch.GetAnalyzeSettings
        Return goProfile IsNot Nothing AndAlso goProfile.GetAnalyzeSettings(Nothing, nPeriodicity, nCompression, tSettings)
    End Function

    Private Function SignalWatch_ResetOpenPositions() As Boolean Implements IOTSignalWatch.ResetOpenPositions
        Throw NotInProgram("ResetOpenPositions", "039 VTCore80 (focus list positions)")
    End Function

    Private Function SignalWatch_TimeZoneMgr() As INSTimeZoneMgr Implements IOTSignalWatch.TimeZoneMgr
        Return goTradePeriodMgr.TimeZoneMgr
    End Function

    Private Sub SignalWatch_GetWebINIFile(ByVal bRetry As Boolean) Implements IOTSignalWatch.GetWebINIFile
        goOTProcessCallback.DownloadWEBIniFile(bRetry)
    End Sub

#End Region

End Class
