Imports System.Runtime.InteropServices
''' <summary>
''' Calls with a ByRef sError report failure by returning False. Callers should check the result
''' before relying on any other output.
''' </summary>
<Guid("72A7021C-AEE8-4498-A79F-1B77E3533892")> _
Public Interface INSBrokerage

    ''' <summary>
    ''' The count comes back as the return value. asBrokers is ByRef, so the implementer may
    ''' replace the caller's array.
    ''' </summary>
    Function BrokerList(ByRef asBrokers() As String) As Integer
    ' Populates the sBrokers array with the names of all the brokers installed
    ' attached to the application; currently, "Manual" will be the only option
    ' and will be the default broker specified on the first run of this application.

    Function SetDefaultBroker(ByVal sBroker As String, _
                ByVal sAccountName As String, _
                ByRef sError As String) As Boolean
    ' Sets the default broker and connects to the broker specified.  Return true if connected
    ' to the broker specified upon exit (note that Manual should always be an option and
    ' should always connect.)  If the return value is false, the broker specified was not
    ' connectible and the sError parameter will contain text identifying why not.  If the
    ' return value is true, a broker/account has been successfully connected and no error
    ' text will be present.  The default account names can be retrieved by BrokerAccount.

    Function BrokerageDBPath() As String
    ' Returns the path and database name for the current PortfolioManager object.

    Function Connected(ByVal sBroker As String) As Boolean

    ' Closes the active trade plan (as well as any pending orders related to the account
    ' and symbol specified in the table for the current broker.  Return true if successful,
    ' false = unsuccessful, close broker trade plan
    Function CloseTradePlan(ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                            ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType, _
                            ByRef sError As String) As Boolean

    ' Closes all active trade plans attached to the current account
    Function CloseAllTradePlansInAccount(ByVal sAccountName As String, _
                                        ByRef sError As String) As Boolean

    ' Closes all active trade plans in all accounts in all brokers
    Function CloseAllTradePlans(ByRef sError As String) As Boolean

    ' Creates a trade plan in the default account with the size, template and side
    ' specified by the parameters.  Return true if the add was successful, false if not.
    ' With INSTPTemplates, User selects an entire template set which will then
    ' create an entire set of trade plans.
    Function CreateTradePlan(ByVal sBroker As String, _
                             ByVal sTemplate As String, _
                             ByVal sAccountName As String, _
                             ByVal sSymbol As String, _
                             ByVal sCountry As String, _
                             ByVal nOrderAction As IOrder.enuOrderAction, _
                             ByVal fQuantity As Single, _
                             ByRef sError As String) As Boolean

    ' Created overload of CreateTradePlan similar to above, except:
    ' 1.  Defaults to Default Account and Route
    ' 2.  Does not execute Orders automatically; rather, will return ErrorCode
    Function CreateTradePlanEx(ByVal sBroker As String, _
                             ByVal sTemplate As String, _
                             ByVal sAccountName As String, _
                             ByVal sSymbol As String, _
                             ByVal sCountry As String, _
                             ByVal nOrderAction As IOrder.enuOrderAction, _
                             ByRef sError As String) As Boolean

    ''' <summary>
    ''' Unlike the other account calls, Account has no sError output, so a failed lookup cannot
    ''' report a reason here.
    ''' </summary>
    Function Account(ByVal sBroker As String, _
                    ByVal sAccountName As String) As IAccount

    ' Adds a new account to the database; returns true if successful, false (and sets sError)
    ' if not.

    Function AddAccount(ByVal sBroker As String, _
                        ByVal sAccountName As String, _
                        ByVal sAccountNumber As String, _
                        ByVal dCash As Double, _
                        ByRef tCommissions As ICommissions, _
                        ByVal dMargin As Double, _
                        ByVal bDefaultAccount As Boolean, _
                        ByRef sError As String) As Boolean

    ''' <summary>
    ''' This takes the same broker and account pair as Account and ResetAccount, and reports
    ''' through sError.
    ''' </summary>
    Function DeleteAccount(ByVal sBroker As String, _
                            ByVal sAccountName As String, _
                            ByRef sError As String) As Boolean

    Function ResetAccount(ByVal sBroker As String, _
                            ByVal sAccountName As String, _
                            ByRef sError As String) As Boolean

    ''' <summary>
    ''' Orders are filtered by broker, account and full symbol identity. The count is returned
    ''' beside the ByRef aoOpenOrders array.
    ''' </summary>
    Function OpenOrders(ByVal sBroker As String, _
                        ByVal sAccountName As String, _
                        ByVal sSymbol As String, _
                        ByVal sCountry As String, _
                        ByVal sExchange As String, _
                        ByVal nSymbolType As enuSymbolType, _
                        ByRef aoOpenOrders() As IOrder) As Integer
    ''' <summary>
    ''' This returns an IPositionManager rather than a count or array, so one call covers one
    ''' symbol in one account.
    ''' </summary>
    Function OpenPosition(ByVal sBroker As String, _
                    ByVal sAccountName As String, _
                    ByVal sSymbol As String, _
                    ByVal sCountry As String, _
                    ByVal sExchange As String, _
                    ByVal nSymbolType As enuSymbolType) As IPositionManager
    ''' <summary>
    ''' This names both broker and account, unlike CloseTradePlan, which acts on the current
    ''' broker without naming an account.
    ''' </summary>
    Function ActiveTradeplan(ByVal sBroker As String, _
                            ByVal sAccountName As String, _
                            ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                            ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType) As ITradePlan

    ''' <summary>
    ''' The four ByRef arrays are parallel: entry i in each describes the same symbol. The
    ''' return value gives how many entries are filled.
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sBroker As String, _
                                    ByVal sAccountName As String, _
                                    ByRef asSymbols() As String, _
                                    ByRef asCountries() As String, _
                                    ByRef asExchanges() As String, _
                                    ByRef anSymbolTypes() As enuSymbolType) As Integer
    ' Returns the number of active symbols and the sSymbols array is set to the
    ' symbols of those active trade plans.

    Function AccountNames(ByVal sBroker As String, _
            ByRef asAccountNames() As String) As Integer


    ''' <summary>
    ''' This uses the same parallel-array layout as ActiveTradeplanSymbols, applied to open
    ''' positions.
    ''' </summary>
    Function OpenPositionSymbols(ByVal sBroker As String, _
            ByVal sAccountName As String, _
            ByRef asSymbols() As String, _
            ByRef asCountries() As String, _
            ByRef asExchanges() As String, _
            ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' This uses the same parallel-array layout, applied to open orders.
    ''' </summary>
    Function OpenOrderSymbols(ByVal sBroker As String, _
            ByVal sAccountName As String, _
            ByRef asSymbols() As String, _
            ByRef asCountries() As String, _
            ByRef asExchanges() As String, _
            ByRef anSymbolTypes() As enuSymbolType) As Integer

    ' Returns the number of active symbols and the sSymbols array is set to the
    ' symbols of those open orders related to the active trade plan.

    Function NumActiveTradeplans(ByVal sBroker As String, _
                                 ByVal sAccountName As String) As Integer

    ''' <summary>
    ''' Each count is scoped to a single broker and account.
    ''' </summary>
    Function NumOpenPositions(ByVal sBroker As String, _
                                 ByVal sAccountName As String) As Integer
    Function NumOpenOrders(ByVal sBroker As String, _
                                 ByVal sAccountName As String) As Integer

    ''' <summary>
    ''' Long, active and pending are separate counts, so callers should not assume they add up
    ''' to NumOpenPositions.
    ''' </summary>
    Function NumPositionsLong(ByVal sBroker As String, _
                        ByVal sAccountName As String) As Integer
    Function NumPositionsActive(ByVal sBroker As String, _
                        ByVal sAccountName As String) As Integer
    Function NumPositionsPending(ByVal sBroker As String, _
                        ByVal sAccountName As String) As Integer

    ''' <summary>
    ''' These are keyed by broker alone, so each broker keeps its own default account and
    ''' default route.
    ''' </summary>
    Function DefaultAccount(ByVal sBroker As String) As String
    Function DefaultRoute(ByVal sBroker As String) As String

    ' Displays the current position list...
    Sub ShowPositions(ByVal sBroker As String)

    ReadOnly Property CurrentBroker() As String

    ' Returns the last trade plan state information from the database
    Function TradeplanState(ByVal sBroker As String, _
                            ByVal sAccountName As String, _
                            ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                            ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType, _
                            ByVal nPeriodicity As enuPeriodicity, _
                            ByVal nCompression As Short) As ITradePlan.TypeTradePlanState

End Interface
