Option Explicit On

Imports System.Runtime.InteropServices
Imports System
Imports System.Windows.Forms
Imports System.Collections.Generic

''' <summary>
''' Any implementer also receives broker, order, position, order-notification, alert and fulcrum
''' events through the inherited interfaces. It must implement IDisposable too, so the owner should
''' call Dispose when finished with it.
''' </summary>
<Guid("002A6B53-74EE-4A2C-B263-D33B1B947409")>
Public Interface IOTUtility
  Inherits IBrokerEventsNotify, IOrderEventsNotify, IPositionEventsNotify, IOrderNotificationEventsNotify, IAlertNotify, IFulcrumNotify, IDisposable

  ''' <summary>
  ''' Sent from Market Screen to Risk Screen to "relay" the Market screens connect to Risk screen
  ''' </summary>
  ''' <param name="bConnection"></param>
  ''' <remarks></remarks>
  Sub RelayBrokerConnection(ByVal bConnection As Boolean)

  ''' <summary>
  ''' Reloads the FL_POS table and refreshes ORD's order tickets, evaluation of alerts adjusts to improve performance during initial loading pf FL_POS from database
  ''' </summary>
  ''' <remarks></remarks>
  Function ResetOpenPositions() As Boolean

  ''' <summary>
  ''' Called before any FL data is initially loaded- ie only at base startup time
  ''' </summary>
  ''' <param name="oPosition"></param>
  ''' <remarks></remarks>
  Sub SetFLPositionValue(ByVal oPosition As IPosition)

  ''' <summary>
  ''' Gets handle and windows information about the Market window for the Adjustment screenshot for an alert/position
  ''' </summary>
  ''' <param name="oWindow"></param>
  ''' <remarks></remarks>
  Sub MainWindowDetails(ByRef oWindow As IWindowInfo)

  ''' <summary>
  ''' The handle comes back as a 32-bit Integer, as ActiveChartHandle does, not as an IntPtr.
  ''' </summary>
  Function MainHandle() As Integer

  ''' <summary>
  ''' Returns DS if the symbol has previously been loaded
  ''' </summary>
  ''' <returns>Returns the symbol object if it is avaiable locally in memory</returns>
  ''' <remarks></remarks>
  Function GetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByRef oSymbol As INSSymbol) As Boolean
  ''' <summary>
  ''' returns the current periodicity/compression selection
  ''' </summary>
  ''' <param name="nPeriodicity"></param>
  ''' <param name="nCompression"></param>
  ''' <remarks></remarks>
  Sub GetCurrentPC(ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short)

  ''' <summary>
  ''' Get signals and pattern preference in the system selector
  ''' </summary>
  ''' <param name="atSymbolsLong">List of Long symbols</param>
  ''' <param name="anSignalsLong">List of Long symbol's signals</param>
  ''' <param name="anPatternsLong">List of Long symbol's patterns</param>
  ''' <param name="atSymbolsShort">List of Short symbols</param>
  ''' <param name="anSignalsShort">List of Short symbol's signals</param>
  ''' <param name="anPatternsShort">List of Short symbol's patterns</param>
  ''' <param name="bUseSecondList">Flag to show if the user has chosen to use either a second list or even all symbols.
  ''' If True then only return the short part of the lists.</param>
  ''' <remarks></remarks>
  Sub GetCurrentSignalsAndPatterns(ByRef atSymbolsLong() As tSymbol, ByRef anSignalsLong() As enuSignals, ByRef anPatternsLong() As enuPatternDirection, _
                                  ByRef atSymbolsShort() As tSymbol, ByRef anSignalsShort() As enuSignals, ByRef anPatternsShort() As enuPatternDirection, ByRef bUseSecondList As Boolean)
  ''' <summary>
  ''' A chart is identified by symbol, country, exchange and symbol type together; RefreshCharts
  ''' takes no key and covers every chart.
  ''' </summary>
  Sub RefreshChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
  Sub RefreshCharts()
  ''' <summary>
  ''' The stop is created from its ProgID string, and the result is typed as the CStopBase class
  ''' rather than an interface.
  ''' </summary>
  Function CreateStop(ByVal sProgID As String) As CStopBase

  ''' <summary>
  ''' This returns the CIndicatorLibBase class, while IOTSignalWatch.IndicatorLib returns
  ''' INSIndicatorLib, so results from the two are not interchangeable without a cast.
  ''' </summary>
  Function IndicatorLib() As CIndicatorLibBase

  ''' <summary>
  ''' The values are fixed at 1, 2 and 3, and there is no member for 0. An enuSDKCollectionType
  ''' variable left unassigned holds 0 and so matches none of the listed types.
  ''' </summary>
  <Guid("44EE2D88-C46F-45AF-B9A2-BBDAD8F774BC")> _
  Enum enuSDKCollectionType
    enuIndicators = 1
    enuStops = 2
    enuSystems = 3
      ' The same members under the names the brokerage engine uses.
      Stops = enuStops
  End Enum

  ''' <summary>
  ''' Returns a collection of the sdk Objects depending on the nType passed.
  ''' </summary>
  ''' <param name="nType">Type of sdk objects required (Indicator Libraries, Stops, Systems)</param>
  ''' <returns>Returns a collection of the sdk Objects depending on the nType passed</returns>
  ''' <remarks></remarks>
  Function GetSDKCollection(ByVal nType As enuSDKCollectionType) As System.Collections.SortedList

  ''' <summary>
  ''' Each reference obtained here is tied to the oDataNotify passed in.
  ''' </summary>
  Function GetDataReference(ByVal sSymbol As String, sCountry As String, ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify) As IOTRTData
  ''' <summary>
  ''' Pass both the data reference and the same notify object that was given to GetDataReference.
  ''' </summary>
  Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oDataNotify As IOTDataNotify)

  ''' <summary>
  ''' sHandle is filled in by the call; keep it, since it is the only argument
  ''' UnSubscribeAnalyzeNotification takes.
  ''' </summary>
  Sub SubscribeAnalyzeNotification(ByVal oNotify As INSAnalyzeNotify, ByRef sHandle As String)
  Sub UnSubscribeAnalyzeNotification(ByVal sHandle As String)
  ''' <summary>
  ''' To add the graph to the plot for the symbol and PC in this chart
  ''' </summary>
  ''' <param name="sSymbol">the symbol you wish to add the selected Graph</param>
  ''' <param name="sCountry">Country for symbol</param>
  ''' <param name="nSymbolType">Symbol Type for the symbol</param>
  ''' <param name="nPeriodicity">Periodicity on the chart you want the selected Graph to be added to</param>
  ''' <param name="nCompression">Compression on the chart you want the selected Graph to be added to</param>
  ''' <param name="oGraph">Object to add</param>
  ''' <value></value>
  ''' <returns>boolean value to determine if the Graph was added successfully or not.</returns>
  ''' <remarks></remarks>
  Function AddGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                    ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean
  ''' <summary>
  ''' To Change the graph to the plot for the symbol and PC in this chart
  ''' </summary>
  ''' <param name="sSymbol">the symbol you wish to Change the selected Graph</param>
  ''' <param name="sCountry">Country for symbol</param>
  ''' <param name="nSymbolType">Symbol Type for the symbol</param>
  ''' <param name="nPeriodicity">Periodicity on the chart you want the selected Graph to be Changed</param>
  ''' <param name="nCompression">Compression on the chart you want the selected Graph to be Changed</param>
  ''' <param name="oGraph">Graph object to change</param>
  ''' <value></value>
  ''' <returns>boolean value to determine if the Graph was Changed successfully or not.</returns>
  ''' <remarks></remarks>
  Function ChangeGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                    ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean

  ''' <summary>
  ''' To Delete the graph to the plot for the symbol and PC in this chart
  ''' </summary>
  ''' <param name="sSymbol">the symbol you wish to Delete the selected Graph</param>
  ''' <param name="sCountry">Country for symbol</param>
  ''' <param name="nSymbolType">Symbol Type for the symbol</param>
  ''' <param name="nPeriodicity">Periodicity on the chart you want the selected Graph to be Deleted</param>
  ''' <param name="nCompression">Compression on the chart you want the selected Graph to be Deleted</param>
  ''' <param name="oGraph">Graph object to delete</param>
  ''' <value></value>
  ''' <returns>boolean value to determine if the Graph was Deleted successfully or not.</returns>
  ''' <remarks></remarks>
  Function DeleteGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                    ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean

  ''' <summary>
  ''' To get the graph from the plot for the symbol and PC in this chart
  ''' </summary>
  ''' <param name="sSymbol">the symbol you wish to get the selected Graph</param>
  ''' <param name="sCountry">Country for symbol</param>
  ''' <param name="nSymbolType">Symbol Type for the symbol</param>
  ''' <param name="nPeriodicity">Periodicity on the chart you want the selected Graph to be fetched</param>
  ''' <param name="nCompression">Compression on the chart you want the selected Graph to be fetched</param>
  ''' <param name="nTag">nTag in graph to get</param>
  ''' <param name="nGraphType">Type of graph</param>
  ''' <value></value>
  ''' <returns>Graph object.</returns>
  ''' <remarks></remarks>
  Function GetGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                  ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal nGraphType As enuGraphType, _
                  ByVal nTag As Integer) As IOTGraph
  ''' <summary>
  ''' To select the graph object in left hand list for that plot
  ''' </summary>
  ''' <param name="sSymbol">the symbol for the graph you wish to be selected</param>
  ''' <param name="sCountry">Country for symbol</param>
  ''' <param name="nSymbolType">Symbol Type for the symbol</param>
  ''' <param name="nPeriodicity">Periodicity of the chart on which you want the selected Graph is selected</param>
  ''' <param name="nCompression">Compression of the chart on which you want the selected Graph is selected</param>
  ''' <param name="oGraph">the graph to be selected</param>
  ''' <value></value>
  ''' <returns>boolean value to determine if the Graph was selected or not.</returns>
  ''' <remarks></remarks>
  Function SelectGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                    ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean

  ''' <summary>
  ''' The market date comes from a trade period and periodicity/compression object, not from a plain
  ''' date.
  ''' </summary>
  Function GetMarketDate(ByVal oTP As INSTradePeriodPC) As Date

  ''' <summary>
  ''' Trendline alerts are keyed by the symbol identity plus nAlertID; nAlertLine is a Short.
  ''' </summary>
  Sub EnableTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                    ByVal nAlertID As Integer, ByVal bEnable As Boolean, ByVal nAlertLine As Short)
  Sub RemoveTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                    ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)

  ''' <summary>
  ''' Fulcrums are keyed by the symbol identity plus nFulcrumID.
  ''' </summary>
  Sub RemoveFulcrum(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                             ByVal nFulcrumID As Integer)

  ''' <summary>
  ''' The arrays are filled ByRef, one periodicity and one compression per index. The count comes
  ''' back as Long, which is 64-bit here, while IOTSignalWatch.LoadedPCs returns Int32, so code
  ''' bridging the two must narrow the value.
  ''' </summary>
  Function LoadedPCs(ByRef anPeriodicities() As enuPeriodicity, ByRef anCompressions() As Short) As Long
  ''' <summary>
  ''' The broker is chosen by name only. GetSendTradesToElite and SetSendTradesToElite take a broker
  ''' and an account name together.
  ''' </summary>
  Sub SetBroker(ByVal sBroker As String)
  Function SimMode() As Boolean

  ''' <summary>
  ''' Focus list rows are located by symbol alone, with no country or exchange.
  ''' </summary>
  Sub RefreshRowFL(ByVal sSymbol As String)

  ''' <summary>
  ''' Make sure that the symbol is added to the FL
  ''' </summary>
  ''' <param name="oSymbol"></param>
  ''' <returns>true if symbol is already a part of any FL or is added successfully</returns>
  ''' <remarks></remarks>
  Function EnsureSymbolInFL(ByVal oSymbol As INSSymbol) As Boolean
  ''' <summary>
  ''' Unlike RefreshChart, this also names the periodicity and compression of the chart to replace.
  ''' </summary>
  Sub ReplaceChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                   ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16)


  ''' <summary>
  ''' Int16 and Short are the same type, so this matches the Short compression arguments elsewhere.
  ''' </summary>
  Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16)

  'MsgBox etc to pass through to a dialog
  ReadOnly Property Mode() As enuMode
  ''' <summary>
  ''' Like MainHandle, this handle is a 32-bit Integer.
  ''' </summary>
  ReadOnly Property ActiveChartHandle() As Integer

  ReadOnly Property ProUser() As Boolean

  ''' <summary>
  ''' Gets handle and windows information about the Market window of the main chart for snapshots
  ''' </summary>
  ''' <param name="oWindow"></param>
  ''' <remarks></remarks>
  Sub MainChartDetails(ByRef oWindow As IWindowInfo)
  ''' <summary>
  ''' Turns on or off the SDK Alerts Notifications
  ''' </summary>
  ''' <param name="bEnable">True to turn alerts on, False to turn off</param>
  ''' <remarks></remarks>
  Sub NotificationsAlert(ByVal bEnable As Boolean)
  ''' <summary>
  ''' Force the Dalriza account to be in the SDK Broker collection
  ''' </summary>
  ''' <remarks></remarks>
  Sub PerformDalrizaSubCheck()
  ''' <summary>
  ''' Ask the server for a list of active brokers
  ''' </summary>
  ''' <remarks></remarks>
  Sub RefreshBrokerList()

  ''' <summary>
  ''' Relays the Elite connection status to risk only
  ''' </summary>
  ''' <param name="bConnection"></param>
  ''' <remarks></remarks>
  Sub RelayEliteConnection(ByVal bConnection As Boolean)

  ''' <summary>
  ''' It reports its outcome only as a Boolean.
  ''' </summary>
  Function DoBrokerageAgreementCheck() As Boolean

  ''' <summary>
  ''' Forces the load of data state in SDKBroker to be checked for an update
  ''' </summary>
  ''' <param name="sBroker">Broker</param>
  ''' <param name="sAccountName">Account name</param>
  ''' <returns>True if data state is found in the DB</returns>
  ''' <remarks></remarks>
  Function GetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String) As Boolean
  ''' <summary>
  ''' This is the setter that pairs with GetSendTradesToElite, keyed by the same broker and account
  ''' name pair.
  ''' </summary>
  Sub SetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String, ByVal bSend As Boolean)
  ''' <summary>
  ''' The signature is the same as IOTSignalWatch.CurrentOrderDetails. The six trailing ByRef
  ''' arguments are outputs, and the Boolean result reports the outcome.
  ''' </summary>
  Function CurrentOrderDetails(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                     ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean
  ''' <summary>
  ''' The symbol is identified by symbol, country, exchange and type, as in
  ''' IOTSignalWatch.SwitchSessionsView.
  ''' </summary>
  Sub SwitchSessionsView(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
  ReadOnly Property CustNum() As Integer
  ReadOnly Property ProfileName() As String
End Interface
