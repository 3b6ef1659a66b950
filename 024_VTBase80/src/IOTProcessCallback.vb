' Declares the calls that lower layers make back into the host application: resolving symbols and
' group statistics, queueing analysis and command requests, loading data, focus-list updates,
' chart window control, profile and import tasks, and startup and registration screens. Results
' come back as return values or through ByRef parameters. Unlike the other interfaces here, it
' carries no Guid attribute, so this declaration sets no fixed COM interface identity for it.
Option Explicit On

Imports System
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Public Interface IOTProcessCallback
    Sub AutoModeTimerFormClosed()
    Sub AutoModeTimerTick()
    Property mdiWindowState() As Short
    ''' <summary>
    ''' Results come back only through the ByRef structures tSettings and stats; the symbol is named
    ''' by symbol, country, exchange and type, the same tuple that several members here take.
    ''' </summary>
    Sub CalculateGroupStatisticsPC(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nSymbolClass As enuSymbolClass, ByVal sCorrSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sStrategy As String, ByVal bUpdateFL As Boolean, ByRef tSettings As TypeGroupTraderSettings, ByRef stats As TSTATS)
    ''' <summary>
    ''' IsGroupSymbol returns a Boolean and writes nSymbolClass and sCorrSymbol ByRef; these have
    ''' the same types that CalculateGroupStatisticsPC takes as inputs.
    ''' </summary>
    Function IsGroupSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef nSymbolClass As enuSymbolClass, ByRef sCorrSymbol As String) As Boolean
    ''' <summary>
    ''' ResolveSymbolEx fills two tSymbol structures through ByRef parameters and returns a Boolean.
    ''' </summary>
    Function ResolveSymbolEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByRef tSymbol As tSymbol) As Boolean
    Sub ProcessCommands(ByVal bProcessCommands As Boolean, ByVal bProcessSymbols As Boolean)
    Sub QueueAnalysis(ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ''' <summary>
    ''' vtData is typed Object, so any payload passes the compiler's checks, and the command and the
    ''' nRequire value travel together.
    ''' </summary>
    Sub CmdRequest(ByVal nCmd As enuCommandId, ByVal vtData As Object, ByVal nRequire As enuProcessRequire)
    Sub CmdRequestAddSymbolToAnalyze(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nCommand As enuSymbolCommand, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal nTrainingPass As enuNeuralNetworkPass)
    ''' <summary>
    ''' This overload takes the same arguments in the same order as CmdRequestAddSymbolToAnalyze,
    ''' with nPeriodicity and nCompression inserted after nSymbolType.
    ''' </summary>
    Sub CmdRequestAddSymbolToAnalyzeEx(ByVal sList As String, _
                                       ByVal sGroup As String, _
                                       ByVal sSymbol As String, _
                                       ByVal sCountry As String, _
                                       ByVal sExchange As String, _
                                       ByVal nSymbolType As enuSymbolType, _
                                       ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                       ByVal nCommand As enuSymbolCommand, _
                                       ByVal nPriority As enuSymbolTestPriority, _
                                       ByVal nRequires As enuProcessRequire, _
                                       ByVal nTrainingPass As enuNeuralNetworkPass)
    ''' <summary>
    ''' Takes an IOTRTData together with a periodicity and compression, a date range, a record
    ''' count, a priority, requirements, and two Booleans for deleting and downloading data.
    ''' </summary>
    Sub CmdRequestAddDataItem(ByVal nCommand As enuCommandId, _
                                ByVal oRTData As IOTRTData, _
                                ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                ByVal dStartDate As Date, _
                                ByVal dEndDate As Date, _
                                ByVal nNumRecs As Integer, _
                                ByVal nPriority As enuSymbolTestPriority, _
                                ByVal nRequires As enuProcessRequire, _
                                ByVal bDeleteData As Boolean, _
                                ByVal bDownloadData As Boolean)
    Function NeedToRunSignalOnSymbol(ByVal oSymbol As INSSymbol, ByVal nSubSet As enumRunType, ByVal dtSettings As Date) As Boolean
    ''' <summary>
    ''' LoadOTData returns an Integer; LoadOTDataNET instead takes an IPeriod in place of
    ''' periodicity and compression, returns an IOTDP, and can write back bAdjustNumRec and
    ''' dStartDate through ByRef.
    ''' </summary>
    Function LoadOTData(ByVal oSymbol As INSSymbol, ByVal dMarketDate As Date, ByVal nDataType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function LoadOTDataNET(ByVal oSymbol As INSSymbol, ByVal dMarketDate As Date, ByVal nDataType As enuSymbolType, ByVal oPeriod As IPeriod, ByRef bAdjustNumRec As Boolean, ByRef dStartDate As Date) As IOTDP
    Sub frmFocusListDataChanged()
    Sub frmFocusListDateOfSignals(ByVal dDate As Date)
    ''' <summary>
    ''' Several frmFocusList members name a row by symbol, country, exchange and type, in the same
    ''' order as the symbol-based members above.
    ''' </summary>
    Sub frmFocusListFreeObjectReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchangeName As String, ByVal nSymbolType As enuSymbolType)
    Sub frmFocusListRefreshRow(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)
    Sub frmFocusListApplyChartOptions()
    ''' <summary>
    ''' Returns a Boolean for a symbol within the list given by sListID, with bAdd passed in the
    ''' same call.
    ''' </summary>
    Function frmFocusListSymbolExists(ByVal sSymbol As String, ByVal bAdd As Boolean, ByVal sListID As String) As Boolean
    Sub frmFocusListUpdateSymbolFilter(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)
    Sub frmFocusListUpdateTimeframeSignals()
    Sub frmFocusListCheckKeyDown(ByVal nKeyCode As Integer, ByVal nShift As Integer)
    Sub StartupRealtime(ByVal nStartupType As enuRTStartup)
    Sub ManageTemplates()
    Sub ViewDataPeriod()
    Sub EditTradeplans()
    Sub ImportPriorSettings(ByVal bOnStartup As Boolean)
    Sub ShowRepairForm()
    Sub CloseAllCharts()
    Sub ShowRegistration()
    Function Edition(ByVal bMainProductOnly As Boolean) As String
    Sub SetupChartControls()
    Sub UpdateChartDate()
    Property ChartDays() As Integer
    Property ChartDate() As Date
    Function FormatSubscriptionsInfo() As String
    Sub SubmitLogs()
    Sub ShowDeleteProfile()
    Property FLVisible() As Boolean
    Sub FLRefresh()
    Sub FLSetFocus()
    ''' <summary>
    ''' ValidProfileToImport and ImportSymbols each take a path and return a Boolean, and bAlertUI
    ''' is passed with the validity check.
    ''' </summary>
    Function ValidProfileToImport(ByVal sPath As String, ByVal bAlertUI As Boolean) As Boolean
    Function ImportSymbols(ByVal sPath As String, ByVal nImportList As enuScanList, ByVal sListID As String) As Boolean
    Sub ChartBookReload(ByVal bAllCharts As Boolean, ByVal sSpecificSymbol As String)
    ''' <summary>
    ''' Symbol, country and exchange are ByRef, so the implementation can change the caller's values
    ''' as well as return a Boolean.
    ''' </summary>
    Function AddNewSymbol(ByVal nSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String) As Boolean
    Sub EditPatterns()
    Sub EditPrintSetup()
    Function ProcessSymbolCmdCount() As Integer
    Function DetermineAnalysisPriority(ByVal oAnalyze As IAnalyze) As enuSymbolTestPriority
    ''' <summary>
    ''' A bar count and a date are passed together with an enuDeleteData option and the grid they
    ''' apply to.
    ''' </summary>
    Sub DoBatchDelete(ByVal nCurrentGrid As enuFLGrid, ByVal nOptionDeleteData As enuDeleteData, ByVal nNumBars As Integer, ByVal dDate As Date)
    ''' <summary>
    ''' Takes ten positional arguments, six of them Boolean, so swapping two flags still compiles;
    ''' nSubSet is a Short here, while NeedToRunSignalOnSymbol takes a parameter of the same name as
    ''' enumRunType.
    ''' </summary>
    Sub RunTestsAndSignals(ByVal bDoTests As Boolean, ByVal bDoSignals As Boolean, ByVal dDateMarket As Date, ByVal dDateSignals As Date, ByVal nSubSet As Short, ByVal bLabMode As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass, ByVal bGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, ByVal bCacheData As Boolean)
    Sub UpdateAllStrategyTables()
    Sub PreventShadows(ByVal bReRender As Boolean)
    Function GetLoadSave(ByVal sDataSource As String, ByVal sDataPath As String) As INSLoadSave
    ''' <summary>
    ''' Returns all eight values through ByRef parameters, including the credentials and a Short
    ''' timeout.
    ''' </summary>
    Sub GetLoginInfo(ByRef sService As String, ByRef sUserName As String, ByRef sPassword As String, ByRef sLibrary As String, ByRef sProgID As String, ByRef sDatafeedName As String, ByRef sHostName As String, ByRef nTimeout As Short)
    Sub ClearDataQueue()
    Sub UpdateProfile(ByVal sProfilePath As String)
    Function GetLoadSaveDataSources() As String()
    Sub SetActiveChart(ByVal oChart As INSChart)
    Sub ChangeSymbolPriority(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nTestPriority As enuSymbolTestPriority)
    Sub ChartControlMaximize(ByVal oChartMaximized As INSChart)
    Sub ChartControlRestore(ByVal oChart As INSChart)
    Sub ChartControlMinimize(ByVal oChart As INSChart)
    Sub ChartControlClose(ByVal oChart As INSChart)
    Sub ToggleGroup(ByVal oChart As INSChart)
    Function GetProductInstallPath(ByVal sProduct As String) As String
    Sub DownloadWEBIniFile(ByVal bRetry As Boolean)
    Sub ShowSplash(ByVal bShow As Boolean)
    Sub frmFocusListRefreshData()
    Sub frmFocusListSetFontSize(ByVal fFontSize As Single, ByVal bAdvanceFLEnabled As Boolean)
    Function QuickChartChartSymbol(ByVal sSymbol As String) As Boolean
    Function GetPatternPower() As enuPatternPower
    Function GetDefaultDataSource() As String
    Sub SetChartForDragDropStart(ByVal oChart As INSChart)
    Function IsIntraDayData() As Boolean
    Sub UpdateBarsLoaded(ByVal nPeriodicity As enuPeriodicity, _
                        ByVal nCompression As Short)
    Sub InitializeServerScans()
    ''' <summary>
    ''' Returns a Date computed from a trade period, a market date, an update periodicity and
    ''' compression, and an Integer length.
    ''' </summary>
    Function CalculateBTEndDate(ByVal oTP As INSTradePeriodPC, _
                                        ByVal dMarketDate As Date, _
                                        ByVal nUpdatePeriodicity As enuPeriodicity, _
                                        ByVal nUpdateCompression As Short, _
                                        ByVal nLenFT As Integer) As Date
    ''' <summary>
    ''' Returns its result only through two ByRef parameters, the same periodicity-and-compression
    ''' pair used throughout these interfaces.
    ''' </summary>
    Sub GetMinPeridicity(ByRef nMinPeriodicity As enuPeriodicity, _
                         ByRef nMinCompression As Short)
End Interface
