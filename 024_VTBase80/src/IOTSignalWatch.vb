Option Explicit On

Imports System.Runtime.InteropServices
Imports System

''' <summary>
''' This is the automation surface of the host: profiles, focus lists, charts, data references,
''' notifications, strategies and brokers. Many members repeat IOTUtility signatures, but this
''' interface does not inherit from it.
''' </summary>
<Guid("EBA7FB58-4DEA-465A-ADC2-D8582F31913A")> _
Public Interface IOTSignalWatch

    ''' <summary>
    ''' No values are given, so the members take 0, 1 and 2 in declaration order. Inserting or
    ''' reordering members changes the integers that SetDataSettings and RunAutoMode receive.
    ''' </summary>
    <Guid("04A7623D-DFAB-4493-905F-794FEE1BE90B")> _
    Enum enuCheckState
        enuUnchecked
        enuChecked
        enuGreyed
    End Enum

    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
   ''' <summary>
   ''' The Boolean result reports whether the profile opened; bBypassQueue is passed straight in by
   ''' the caller.
   ''' </summary>
   Function OpenProfile(ByVal sProfileName As String, ByVal bBypassQueue As Boolean) As Boolean
   Sub CloseProfile()
   Function SymbolExists(ByVal sSymbol As String) As Boolean
    ''' <summary>
    ''' AddSymbol takes the full symbol identity, but SymbolExists checks the symbol string alone.
    ''' </summary>
    Function AddSymbol(ByVal sSymbol As String, ByVal sCountry As String, _
                      ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
   Function MakeTradeDate(ByVal dDate As Date) As Date
   Function PrevTradeDate(ByVal dDate As Date) As Date
   Function NextTradeDate(ByVal dDate As Date) As Date
   Function GetRTField(ByVal sSymbol As String, ByVal nFieldID As enuField) As String
   Property ChartDate() As Date
   Property ChartBars() As Short
   Sub SetupChart(ByVal sFont As String, ByVal fFontSize As Single, ByVal nChartType As enuChartType, ByVal nColorScheme As enuChartColorScheme, ByVal lWidth As Integer, ByVal lHeight As Integer)
   Sub AddSignalToChart(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dSigDate As Date, ByVal nSignal As enuSignals)
   Function IsCharted(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
   Sub ReplaceChart(ByVal sSymbol As String, ByVal bRequireInProfile As Boolean, ByVal bAddIfNotInProfile As Boolean)
   Function CurrentOrderDetails(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                  ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean
   Sub CloseCharts()
   ''' <summary>
   ''' nNumProfiles is passed separately from asProfiles, so it should match the number of entries
   ''' actually filled.
   ''' </summary>
   Sub EnableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String)
   ''' <summary>
   ''' nNumProfiles and asProfiles follow the same rule as in EnableFLFilter.
   ''' </summary>
   Sub DisableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String)
   Sub SetDataService(ByVal sServiceID As String, ByVal sUserName As String, ByVal sPassword As String, ByVal bEndOfDay As Boolean, ByVal bIntraday As Boolean, ByVal bRealtime As Boolean, ByVal nTab As Short)
   Sub SetDataSettings(ByVal nOnDemand As enuCheckState, ByVal nAllowIntraday As enuCheckState)
   ''' <summary>
   ''' nNumProfiles and asProfiles follow the same rule as in EnableFLFilter. Each step is switched
   ''' by its own enuCheckState, so it can be unchecked, checked or greyed.
   ''' </summary>
   Sub RunAutoMode(ByVal nNumProfiles As Integer, ByRef asProfiles() As String, ByVal nCollectData As enuCheckState, ByVal nUpdatePortfolio As enuCheckState, ByVal nAnalyze As enuCheckState, ByVal nOptionAsNeeded As enuCheckState)
   Sub MainWindowDetails(ByRef oWindow As IWindowInfo)
   Sub MainChartDetails(ByRef oWindow As IWindowInfo)
   Sub CloseOT()
   ReadOnly Property Periodicity() As enuPeriodicity
   ReadOnly Property Compression() As Short
   Property Mode() As enuMode
   Property FLVisible() As Boolean
   ''' <summary>
   ''' This is a parameterized property. It is read per symbol and periodicity/compression, not once
   ''' for the whole profile.
   ''' </summary>
   ReadOnly Property LastDPDate(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
   ReadOnly Property ProfileName() As String
   ReadOnly Property GameProfileName() As String
   ReadOnly Property NewLabProfileName() As String
   ReadOnly Property ProfileDate() As Date
   ''' <summary>
   ''' A read/write parameterized property: it reads or writes one item under a section of the named
   ''' file.
   ''' </summary>
   Property IniFile(ByVal sFile As String, ByVal sSection As String, ByVal sItem As String) As String
   ReadOnly Property AppPath() As String
   ReadOnly Property Version() As Short
   Property Strategy() As String
   Property FLSort() As String
   Property FLList() As String
   ReadOnly Property Initialized() As Boolean
   ReadOnly Property CommandCount() As Integer
   ''' <summary>
   ''' Each Subscribe call returns a handle through sHandle. Keep it for the matching UnSubscribe
   ''' call.
   ''' </summary>
   Sub SubscribeAnalyzeNotification(ByVal oNotifee As INSAnalyzeNotify, ByRef sHandle As String)
   Sub UnSubscribeAnalyzeNotification(ByVal sHandle As String)
   Sub SubscribeOrderNotification(ByVal oNotifee As IOrderEventsNotify, ByRef sHandle As String)
   Sub UnSubscribeOrderNotification(ByVal sHandle As String)
   Sub SubscribeAlertNotification(ByVal oNotifee As IAlertNotify, ByRef sHandle As String)
   ''' <summary>
   ''' The parameter here is named sName, not sHandle as in the other UnSubscribe methods.
   ''' </summary>
   Sub UnSubscribeAlertNotification(ByVal sName As String)
   Sub SubscribeFulcrumNotification(ByVal oNotifee As IFulcrumNotify, ByRef sHandle As String)
   Sub UnSubscribeFulcrumNotification(ByVal sName As String)
   Sub SubscribePositionNotification(ByVal oNotifee As IPositionEventsNotify, ByRef sHandle As String)
   Sub UnSubscribePositionNotification(ByVal sHandle As String)
   Sub SubscribeBrokerNotification(ByVal oNotifee As IBrokerEventsNotify, ByRef sHandle As String)
   Sub UnSubscribeBrokerNotification(ByVal sHandle As String)
   Function GetFLQuery(ByVal sList As String) As String
   ''' <summary>
   ''' The list count comes back in lNumLists, separate from asLists.
   ''' </summary>
   Sub GetFLLists(ByVal bEnabledOnly As Boolean, ByRef lNumLists As Integer, ByRef asLists() As String)
   Function FLListExists(ByVal sList As String, ByVal bEnabledOnly As Boolean) As Boolean
   ''' <summary>
   ''' nNumSymbols gives the count, separate from atSymbols.
   ''' </summary>
   Sub GetListSymbols(ByVal sList As String, ByVal bFilter As Boolean, ByRef atSymbols() As tSymbol, ByRef nNumSymbols As Integer)
   ''' <summary>
   ''' As the Default member, this lets callers write oWatch(sSymbol, sField). The value is typed
   ''' Object, so callers must convert it.
   ''' </summary>
   Default ReadOnly Property GetField(ByVal sSymbol As String, ByVal sField As String) As Object
   Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify) As IOTRTData
   ''' <summary>
   ''' A reference taken with a ticks notify is released through FreeDataReferenceEx with the same
   ''' oNotify and oNotifyTicks.
   ''' </summary>
   Function GetDataReferenceEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData
   Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify)
   ''' <summary>
   ''' Pass the same two notify objects that were given to GetDataReferenceEx.
   ''' </summary>
   Sub FreeDataReferenceEx(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks)
   Function CreatePlottable(ByVal sProgID As String) As INSPlottable
   Function IndicatorLib() As INSIndicatorLib
   ''' <summary>
   ''' Stop names and ProgIDs come back in two ByRef arrays; the Integer result is returned
   ''' alongside them.
   ''' </summary>
   Function GetAllStops(ByRef SasNames() As String, ByRef asProgIDs() As String) As Integer
   Sub CancelProcess()
   Function ProcessIsCancellable() As Boolean
   Sub GetCurrentSignalsAndPatterns(ByRef atSymbolsLong() As tSymbol, ByRef anSignalsLong() As enuSignals, ByRef anPatternsLong() As enuPatternDirection, ByRef atSymbolsShort() As tSymbol, ByRef anSignalsShort() As enuSignals, ByRef anPatternsShort() As enuPatternDirection, ByRef bUseSecondList As Boolean)
   Sub RefreshChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
   Sub RefreshCharts()
   Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String) As INSSymbol
   Function GetMarketDate(ByVal oTP As INSTradePeriodPC) As Date
   Sub EnableTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                     ByVal lAlertID As Integer, ByVal bEnable As Boolean, ByVal nAlertLine As Short)
   Sub RemoveTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                     ByVal lAlertID As Integer, ByVal bRemoveChart As Boolean)
   Sub RemoveFulcrum(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal lFulcrumID As Integer)
   ''' <summary>
   ''' This returns Int32, while IOTUtility.LoadedPCs returns Long.
   ''' </summary>
   Function LoadedPCs(ByRef anPeriodicities() As enuPeriodicity, ByRef anCompressions() As Short) As Int32
   Sub SetBroker(ByVal sBroker As String)
   Sub RefreshRowFL(ByVal sSymbol As String)
   Sub NotificationsAlert(ByVal bEnable As Boolean)
   ''' <summary>
   ''' Compressions come back here as Int32, while every other compression argument in these
   ''' interfaces is Short.
   ''' </summary>
   Function GetProfileTimeframes(ByVal sProfile As String, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Int32, ByRef abAnalysis() As Boolean) As Integer
   Function GetProfileEnabledStrategies(ByVal sProfile As String) As String()
   Function GetProfileLists(ByVal sProfile As String) As String()
   Function InList(ByVal sListName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
   ''' <summary>
   ''' Unlike IOTUtility.GetSymbolInfo, this takes the full symbol identity and fills a
   ''' TypeSymbolInfo structure instead of an INSSymbol.
   ''' </summary>
   Function GetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                          ByRef tSymbolInfo As TypeSymbolInfo) As Boolean
   Function AddGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                     ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean
   Function ChangeGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                     ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean
   Function DeleteGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                     ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean
   Function GetGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                    ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal nGraphType As enuGraphType, _
                    ByVal nTag As Integer) As IOTGraph
   Function SelectGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                     ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean
   Sub RemoveAllSymbols()
   Function ImportMySymbols(ByVal sProfile As String) As Boolean
   Function ImportList(ByVal sProfile As String, ByVal sListName As String) As Boolean
   Function SendEmail(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean) As Boolean
   ''' <summary>
   ''' GetParameterList and SetParameters both use CSFData, so a list read here can be edited and
   ''' passed back.
   ''' </summary>
   Function GetParameterList() As CSFData

   ''' <summary>
   ''' Set the strategy parameters in a strategy based on the values passed in.
   ''' </summary>
   ''' <param name="oData"></param>
   ''' <remarks></remarks>
   Sub SetParameters(ByVal oData As CSFData)

   ''' <summary>
   ''' Saves parameters of the current strategy in memory (Recommended) or on disk for the particular symbol only
   ''' </summary>
   ''' <param name="sStrategy"></param>
   ''' <remarks></remarks>
   Sub SaveStrategy(ByVal sStrategy As String)
   Function GetPerformanceDetailReport(ByVal sStrategy As String) As CSFData
   Sub PerformDalrizaSubCheck()
   Sub RefreshBrokerList()
   ''' <summary>
   ''' The table is named by the caller; DeleteListSymbolsTable removes it by that same name.
   ''' </summary>
   Sub CreateListSymbolsTable(ByVal sTableName As String, ByVal sListName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
   Function CreatePage(ByVal sPageName As String) As Boolean
   Sub DeletePage(ByVal sPageName As String)
   ''' <summary>
   ''' Charts are added to a page by sPageName; CreatePage reports its result as a Boolean, while
   ''' DeletePage returns nothing.
   ''' </summary>
   Function AddChart(ByVal sPageName As String, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nChartWidth As Short, ByVal nChartHeight As Short, ByVal nNumBars As Integer) As Boolean
   Sub SaveChart(ByVal sPageName As String, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sPath As String)
   Function MainHandle() As Integer
   Sub DeleteListSymbolsTable(ByVal sTableName As String)
   ''' <summary>
   ''' Adds all the orders to the collection to be returned.
   ''' </summary>
   ''' <param name="sAccountName">Given account name to return orders.</param>
   ''' <param name="aoOrders">Collection of orders</param>
   ''' <remarks></remarks>
   Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer
   ''' <summary>
   ''' The settings come back through the ByRef structure, and the Boolean result reports the
   ''' outcome.
   ''' </summary>
   Function GetAnalyzeSettings(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean
   Function ResetOpenPositions() As Boolean
   Function RefreshList(ByVal sListID As String) As Boolean
   ''' <summary>
   ''' Set long value to the field of particular symbole in the currently opened list.
   ''' </summary>
   ''' <param name="sSymbol">(String) Name of the symbol in FL</param>
   ''' <param name="sCountry">(String) Country of the symbol</param>
   ''' <param name="sField">(String) Field for which value to be retrieved and returned</param>
   ''' <param name="nValue">(Integer) value to be set</param>
   ''' <returns>(Boolean) - Status if operation is successful</returns>
   ''' <remarks>This method is used to set long value for the field of symbol in FL</remarks>
   Function SetFieldLong(ByVal sSymbol As String, ByVal sCountry As String, ByVal sField As String, ByVal nValue As Integer) As Boolean

   ''' <summary>
   ''' Gets the reference to the Time Zone Manager. Used to set the default Time Zone
   ''' </summary>
   ''' <returns></returns>
   Function TimeZoneMgr() As INSTimeZoneMgr

   ''' <summary>
   ''' Used for the SDK to notify SW that the broker connection has been lost
   ''' </summary>
   Sub BrokerDisconnected()

   ''' <summary>
   ''' Used for the SDK to notify SW that the broker has been reconnected
   ''' </summary>
   Sub BrokerReconnected()

   ''' <summary>
   ''' Signals the SDK that the Elite connection status has changed
   ''' </summary>
   Sub EliteConnectionUpdate(ByVal bConnected As Boolean)

   ''' <summary>
   ''' Gets the SDK Client to check if it has the latest version of the Broker Agreement
   ''' </summary>
   ''' <remarks></remarks>
   Function DoBrokerageAgreementCheck() As Boolean

   ''' <summary>
   ''' The mode flag and the date are set by separate calls.
   ''' </summary>
   Sub SetMarketDateMode(ByVal bFixed As Boolean)
   Sub SetMarketDate(ByVal dMarketDate As Date)

   ''' <summary>
   ''' Switches the Market table between summary and session views
   ''' </summary>
   ''' <param name="sSymbol">Symbol to switch the view on</param>
   ''' <param name="sCountry">Country ID of the table to place the symbol</param>
   ''' <param name="sExchange">Exchange ID of the table to place the symbol</param>
   ''' <param name="nSymbolType">Symbol type of the table to place the symbol</param>
   Sub SwitchSessionsView(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

   ''' <summary>
   ''' Downloads or sends ini file from or to GCS database for Web Start Application
   ''' </summary>
   ''' <param name="bRetry">Flag is true if this is a second process; otherwise not</param>
   ''' <remarks></remarks>
   Sub GetWebINIFile(ByVal bRetry As Boolean)
End Interface
