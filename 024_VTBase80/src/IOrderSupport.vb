Imports System
Imports System.Runtime.InteropServices


'****************************************************
'The IOrderSupport Interface manages account and order information.
'Accounts can either be supported or not supported. Supported accounts are capable of 
'having orders and positions. Non supported accounts serve as containers for orders 
'that were imported from a file and cannot be kept by the application because the account doesnt
'exist in the current broker implementation. Only supported accounts can be added via the
'IOrderSupport Interface.
'Properties and methods related to orders, their composition, are also part of the IOrderSupport interface.
'The properties can be set and retrieved. The methods take an argument specifying if the property should be retrieved
'for a single account or for all supported accounts in general.
'****************************************************
<Guid("B0C070B1-7378-4DB4-BCAB-29AA12C6C520")> Public Interface IOrderSupport

    'Methods:

    '----------------------------------
    'AddAccountSupport   (string sAccountName, double dMargin, double dCurrentEquity, double dCurrentBuyingPower, double dStartingBalance, double dAllocated)
    '''<summary>
    '''Used to associate an account with this algorithm. Together, the algorithm and this account can be used to test, optimize and trade.
    '''</summary>
    '''<param name="sAccountName">Default account number for manual algorithm-based trading </param>
    '''<param name="dMargin">Minimum required margin that the broker sets on the account type </param>
    '''<param name="dCurrentEquity">Amount is used during live trading. It informs the application how much money is available for trading</param>
    '''<param name="dCurrentBuyingPower"> Amount is used during live trading. It informs the application how much money is available for positions and trades. This may not always be simply current equity - margin requirement. For example, for a FOREX broker, buying power would probably be leveraged beyond current equity</param>
    '''<param name="dStartingBalance">Account Current Equity is initialized to this setting amount for trading, TESTING and OPTIMIZING purposes</param>
    '''<param name="dAllocated">This amount is used to test the algorithm and reflects the allocation weight for the selected account.
    '''This input wasimplemented to support the general concept of a portfolio.  This setting allows for basic support of a multi-account, or portfolio level, approach to testing. For example, a portfolio could be set up with three accounts each allocated a 1/3 ($180, $180, $200k) at different profitability factors (50%, 50%, 20%).  This scenario might demonstrate a portfolio rotation between managers, sectors, strategies or whatever approach best suits your trading style. Although a full portfolio approach to backtesting is not yet possible, this setting amount as input does provide a reasonable approach to performance differential, for the purpose of general backtesting
    '''</param> 

    '''<seealso cref="GetAccountSupport">GetAccountSupport</seealso>  
    '''<seealso cref="GetAccountSupportByIndex">GetAccountSupportByIndex</seealso>  
    '''<seealso cref="RemoveAccountSupport">RemoveAccountSupport</seealso>  
    '''<seealso cref="AddOrderTypeSupport">AddOrderTypeSupport</seealso> 
    Sub AddAccountSupport(ByVal sAccountName As String, ByVal dMargin As Double, ByVal dCurrentEquity As Double, ByVal dCurrentBuyingPower As Double, ByVal dStartingBalance As Double, ByVal dAllocated As Double)


    '----------------------------------
    'AddToEasyToBorrowList (List(Of string) listSymbols, enuSymbolType nSymbolType)
    '''<summary>
    '''currently unused but the method is provided by IOrderSupport. This property suggestively implies that a list of symbols not eligible for short exists for every broker.
    '''</summary>
    '''<param name="listSymbols">Not Used </param>
    '''<param name="nSymbolType">Not Used </param>
    '''<seealso cref="IsEasyToBorrow">IsEasyToBorrow</seealso> 
    Sub AddToEasyToBorrowList(ByVal listSymbols As System.Collections.Generic.List(Of String), ByVal nSymbolType As enuSymbolType)

    '--------------------------------------
    'RemoveAccountSupport (string sAccountName)
    '''<summary>
    ''' Removes support for an account. 
    '''</summary>
    '''<seealso cref="AddAccountSupport">AddAccountSupport</seealso>
    '''<param name="sAccountName">Default account number for manual algorithm-based trading </param>
    Sub RemoveAccountSupport(ByVal sAccountName As String)

    '--------------------------------------
    'GetAccountName (int nIndex)
    '''<summary>
    ''' Returns the name of the supported account at the given index.
    '''</summary>
    '''<param name="nIndex">Index into the list of supported accounts</param>
    '''<seealso cref="AddAccountSupport">AddAccountSupport</seealso>
    Function GetAccountName(ByVal nIndex As Integer) As String

    '--------------------------------------
    'GetAccountNames (ref string[] asAccountNames)
    '''<summary>
    ''' Fills an array with the names of the supported accounts and returns their number.
    '''</summary>
    '''<param name="asAccountNames">Reference to an array of account names that will be populated</param>
    '''<seealso cref="AddAccountSupport">AddAccountSupport</seealso>
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer

    '--------------------------------------
    'GetAccountSupport (string sAccountName, ref double dMargin, ref double dCurrentEquity, ref double dCurrentBuyingPower, ref double dStartingBalance, ref double dAllocated)
    '''<summary>
    ''' Retrieves the settings of a supported account by its name.
    '''</summary>
    '''<param name="sAccountName">Default account number for manual algorithm-based trading </param>
    '''<seealso cref="AddAccountSupport">AddAccountSupport</seealso>
    '''<seealso cref="GetAccountSupportByIndex">GetAccountSupportByIndex</seealso>
    Sub GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)

    '--------------------------------------
    'GetAccountSupportByIndex (int nIndex, ref double dMargin, ref double dCurrentEquity, ref double dCurrentBuyingPower, ref double dStartingBalance, ref double dAllocated)
    '''<summary>
    ''' Retrieves the settings of a supported account by its index.
    '''</summary>
    '''<param name="nIndex">Index into the list of supported accounts</param>
    '''<seealso cref="AddAccountSupport">AddAccountSupport</seealso>
    '''<seealso cref="GetAccountSupport">GetAccountSupport</seealso>
    Sub GetAccountSupportByIndex(ByVal nIndex As Integer, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)

    '-----------------------------------------
    'IsAccountSupported   (string sAccountName)
    '<summary>
    ''' returns true if the account is supported
    '''</summary>
    '''<seealso cref="AddAccountSupport">AddAccountSupport</seealso>
    '''<param name="sAccountName">Default account number for manual algorithm-based trading </param>
    Function IsAccountSupported(ByVal sAccountName As String) As Boolean

    '---------------------------------------------
    ' IsEasyToBorrow  (string sSymbol, enuSymbolType nSymbolType)
    '''<summary>
    ''' currently unimplemented property. Checks if the symbol is eligible for short ordering, subject to broker availability.
    '''</summary> 
    '''<seealso cref="AddToEasyToBorrowList">AddToEasyToBorrowList</seealso>
    '''<param name="sSymbol">The security and/or underlyer equity or ETF symbol (ie: SPY)</param> 
    '''<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio,. </param>  
    Function IsEasyToBorrow(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean

    '--------------------------------------
    'AddOrderTypeSupport(enuSymbolType nSymbolType, IOrder.enuOrderType nOrderType, IOrder.enuOrderAction[] anOrderActions, string[] asOrderRoutes, IOrder.enuTimeInForce[] anOrderTIFs, bool bAllowTimeTrigger)
    '''<summary>
    ''' Defines a new order available to the system with order actions, routes, TIFs, of allowed symbol types.
    '''</summary>
    '''<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio.  </param>  
    '''<param name="nOrderType">Defines whether a security (of type nSymbolType) can be bought or sold via a Market,Limit,Stop, or StopLimit order.  </param>  
    '''<param name="anOrderActions">A security can be Bought, Sold, Sold Short or BuyToCover. Certain broker implementations prohibit selling long without selling the whole position thus the need for an anOrderActions array to manage permissible orders of a given type.  </param> 
    '''<param name="asOrderRoutes">Defines the trading destination to which the order is sent... an array for multiple destinations. Not all destinations support every symbol type so the need to reduce or expand the options for trade display is necessary.  </param>  
    '''<param name="anOrderTIFs">Defines the time in force of an order per security (stock) or future type -- a simple enumeration</param>
    '''<param name="bAllowTimeTrigger"> Time triggering allows trade initiation according to a specific time of day or days in force. Some brokers do not support time triggering think Daily / 6AM or moving average stop orders generated at pre-market» </param>  
    '''<seealso cref="IsOrderTypeSupported">IsOrderTypeSupported</seealso>
    '''<seealso cref="GetOrderTypeSupport">GetOrderTypeSupport</seealso>
    '''<seealso cref="GetOrderTypeSupportByIndex">GetOrderTypeSupportByIndex</seealso> 
    '''<seealso cref="IsOrderActionSupported">IsOrderActionSupported</seealso> 
    '''<seealso cref="IsOrderRouteSupported">IsOrderRouteSupported</seealso>
    '''<seealso cref="IsOrderTIFSupported">IsOrderTIFSupported</seealso>
    '''<seealso cref="IsTimeTriggerSupported"/>
    '''<seealso cref="GetOrderType">GetOrderType</seealso> 
    '''<seealso cref="GetOrderTypes">GetOrderTypes</seealso>
    '''<seealso cref="RemoveOrderTypeSupport">RemoveOrderTypeSupport</seealso>
    Sub AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal anOrderActions() As IOrder.enuOrderAction, ByVal asOrderRoutes() As String, ByVal anOrderTIFs() As IOrder.enuTimeInForce, ByVal bAllowTimeTrigger As Boolean)

    '--------------------------------------
    'RemoveOrderTypeSupport (enuSymbolType nSymbolType, IOrder.enuOrderType nOrderType)
    '<summary>
    ''' Removes support for the combination specified by Order Type and Symbol Type
    '''</summary>
    '''<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio.  </param>  
    '''<param name="nOrderType">Defines whether a security (of type nSymbolType) can be bought or sold via a Market,Limit,Stop, or StopLimit order.  </param>  
    Sub RemoveOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType)

    '--------------------------------------
    'IsOrderTypeSupported    (enuSymbolType nSymbolType, IOrder.enuOrderType nOrderType)
    '<summary>
    ''' Checks if the Order Type is supported for the Symbol Type
    '''</summary>
    '''<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio.  </param>  
    '''<param name="nOrderType">Defines whether a security (of type nSymbolType) can be bought or sold via a Market,Limit,Stop, or StopLimit order.  </param>  
    '''<seealso cref="AddOrderTypeSupport">AddOrderTypeSupport</seealso>
    Function IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean

    '-------------------------------------
    'IsOrderActionSupported     (enuSymbolType nSymbolType, IOrder.enuOrderType nOrderType, IOrder.enuOrderAction nOrderAction)
    '<summary>
    ''' Checks if the Order Action is supported for the Symbol Type - Order Type pair
    '''</summary>
    '''<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio.  </param>  
    '''<param name="nOrderType">Defines whether a security (of type nSymbolType) can be bought or sold via a Market,Limit,Stop, or StopLimit order.  </param>  
    '''<param name="nOrderAction">An Order Action determines the direction the order will be sent to the broker, either BUY/SELL, or SELLSHORT/BUYTOCLOSE. </param>
    '''<seealso cref="AddOrderTypeSupport">AddOrderTypeSupport</seealso>
    Function IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderAction As IOrder.enuOrderAction) As Boolean

    '-------------------------------------------
    'IsOrderRouteSupported   (enuSymbolType nSymbolType, IOrder.enuOrderType nOrderType, string sOrderRoute)
    '<summary>
    ''' Checks if the Order Route is supported for the Symbol Type - Order Type pair
    '''</summary>
    '''<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio.  </param>  
    '''<param name="nOrderType">Defines whether a security (of type nSymbolType) can be bought or sold via a Market,Limit,Stop, or StopLimit order.  </param>  
    '''<seealso cref="AddOrderTypeSupport">AddOrderTypeSupport</seealso>
    Function IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal sOrderRoute As String) As Boolean

    '-----------------------------------
    'IsOrderTIFSupported     (enuSymbolType nSymbolType, IOrder.enuOrderType nOrderType, IOrder.enuTimeInForce nOrderTIF)
    '<summary>
    ''' Checks if the Order TIF is supported for the Symbol Type - Order Type pair
    '''</summary>
    '''<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio.  </param>  
    '''<param name="nOrderType">Defines whether a security (of type nSymbolType) can be bought or sold via a Market,Limit,Stop, or StopLimit order.  </param>  
    '''<param name="nOrderTIF">Time in force (TIF) determines how long an order lives in the marketplace of orders. There are currently two main types of Time in Force: DAY Orders, and Good Till Cancelled aka GTC. Certain orders may allow expiration dates beyond the current day, e.g. Day+30.</param> 
    '''<seealso cref="AddOrderTypeSupport">AddOrderTypeSupport</seealso>
    Function IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderTIF As IOrder.enuTimeInForce) As Boolean

    '---------------------------------------------------------
    'IsTimeTriggerSupported     (enuSymbolType nSymbolType, IOrder.enuOrderType nOrderType)
    '<summary>
    ''' Checks if Time Triggered order is supported for the Symbol Type - Order Type pair
    '''</summary>
    '''<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio.  </param>  
    '''<param name="nOrderType">Defines whether a security (of type nSymbolType) can be bought or sold via a Market,Limit,Stop, or StopLimit order.  </param>  
    '''<seealso cref="AddOrderTypeSupport">AddOrderTypeSupport</seealso>
    Function IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean

    '------------------------------------------------
    'IsOptionTypeCondition   (enuSymbolType nSymbolType, ITradeCondition oCondition)
    '<summary>
    ''' An internal method that checks if the Trade Condition is an option condition for the symbol type
    '''</summary>
    '''<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio.  </param>  
    '''<param name="oCondition">A Trade Condition object</param>
    Function IsOptionTypeCondition(ByVal nSymbolType As enuSymbolType, ByVal oCondition As ITradeCondition) As Boolean

    '-------------------------------------------
    'GetOrderType   (enuSymbolType nSymbolType, int nIndex) 
    '<summary>
    ''' Get the supported order type's enumeration from the list of supported order types 
    '''</summary>
    '''<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio.  </param>  
    '''<param name="nIndex">An index into the enumerations array. An internal method of accessing the collection of order types.</param>
    '''<seealso cref="AddOrderTypeSupport">AddOrderTypeSupport</seealso>
    Function GetOrderType(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer) As IOrder.enuOrderType

    '--------------------------------------------
    'GetOrderTypes  (enuSymbolType nSymbolType, ref IOrder.enuOrderType[] anOrderTypes) 
    '<summary>
    ''' Gets the array of supported order types (enumerations) based on the Symbol Type
    '''</summary>
    '''<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio.  </param>  
    '''<param name="anOrderTypes">Reference to an array of Order Type enumerations that will be populated according to the Symbol Type</param>
    '''<seealso cref="AddOrderTypeSupport">AddOrderTypeSupport</seealso>
    Function GetOrderTypes(ByVal nSymbolType As enuSymbolType, ByRef anOrderTypes() As IOrder.enuOrderType) As Integer

    '-------------------------------------------------
    'GetOrderTypeSupport (enuSymbolType nSymbolType, IOrder.enuOrderType nOrderType, ref IOrder.enuOrderAction[] anOrderActions, ref string[] asOrderRoutes, ref IOrder.enuTimeInForce[] anOrderTIFs, ref bool bAllowTimeTrigger)
    '<summary>
    ''' Sets the Order Types, Order Actions, Routes, TIFs and TimeTriggering information based on Symbol Type
    '''</summary>
    '''<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio.  </param>  
    '''<param name="nOrderType">Defines whether a security (of type nSymbolType) can be bought or sold via a Market,Limit,Stop, or StopLimit order.  </param>  
    '''<param name="anOrderActions">An Order Action determines the direction the order will be sent to the broker, either BUY/SELL, or SELLSHORT/BUYTOCLOSE. </param>
    '''<param name="asOrderRoutes">Reference to an array of Order Routes that will be populated based on Symbol Type</param>
    '''<param name="anOrderTIFs">Reference to an array of Order TIFs that will be populated based on Symbol Type</param>
    '''<param name="bAllowTimeTrigger">Reference to a Boolean which indicates whether Time Triggering is enabled based on Symbol Type</param>
    '''<seealso cref="AddOrderTypeSupport">AddOrderTypeSupport</seealso>
    '''<seealso cref="GetOrderTypeSupportByIndex">GetOrderTypeSupportByIndex</seealso>
    Sub GetOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)

    '----------------------------------------------------------
    'GetOrderTypeSupportByIndex  (enuSymbolType nSymbolType, int nIndex, ref IOrder.enuOrderAction[] anOrderActions, ref string[] asOrderRoutes, ref IOrder.enuTimeInForce[] anOrderTIFs, ref bool bAllowTimeTrigger)
    '<summary>
    ''' Experimental method which uses the Index instead of Order Type enumeration to set the Order Actions, Routes, TIFs and TimeTriggering information based on Symbol Type
    '''</summary>
    '''<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio.  </param>  
    '''<param name="nIndex">An index into the enumerations array. An internal method of accessing the collection of order types.</param>
    '''<param name="anOrderActions">An Order Action determines the direction the order will be sent to the broker, either BUY/SELL, or SELLSHORT/BUYTOCLOSE. </param>
    '''<param name="asOrderRoutes">Reference to an array of Order Routes that will be populated based on Symbol Type</param>
    '''<param name="anOrderTIFs">Reference to an array of Order TIFs that will be populated based on Symbol Type</param>
    '''<param name="bAllowTimeTrigger">Reference to a Boolean which indicates whether Time Triggering is enabled based on Symbol Type</param>
    '''<seealso cref="GetOrderTypeSupport">GetOrderTypeSupport</seealso>
    Sub GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)

    '----------------------------------------------------------
    'SymbolTypeSupported  (enuSymbolType nSymbolType)
    '<summary>
    ''' Checks if any order type is supported for the Symbol Type
    '''</summary>
    '''<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio.  </param>  
    '''<seealso cref="AddOrderTypeSupport">AddOrderTypeSupport</seealso>
    Function SymbolTypeSupported(ByVal nSymbolType As enuSymbolType) As Boolean


    'Properties:

    '----------------------------------------------
    ' NumSupportedAccounts  (int: read only) 
    '<summary>
    ''' The Number of Accounts currently supported. Only broker's account may be supported. 
    '''</summary>
    '''<value>a read-only number</value> 
    ReadOnly Property NumSupportedAccounts() As Integer

    '----------------------------------
    ' NumSupportedOrderTypes (nSymbolType As enuSymbolType) (int: read-only)
    '<summary>
    ''' The Number of Order Types currently supported. The Order Types list is array based so the total number is automatically set, combined with symbol type. 
    '''</summary>
    '''<param name="nSymbolType">A symbol can be of type : Buy And Hold History, Stock, Mutual Fund,Index, Future, Pairs, Option or FXCM: Folio.  </param>  
    '''<seealso cref="AddOrderTypeSupport">AddOrderTypeSupport</seealso>
    ReadOnly Property NumSupportedOrderTypes(ByVal nSymbolType As enuSymbolType) As Integer

    '---------------------------------
    ' Broker    (string)
    '<summary>
    ''' The broker's name. This is for informational purposes only. Defines the brokerage service through which security trading is facilitated
    '''</summary>
    '''<value>A value which defines the brokerage service through which security trading is facilitated</value> 
    Property Broker() As String

    '------------------------------
    ' DefaultRoute  (string)
    '<summary>
    ''' The broker's default Order Route. Informational use 
    '''</summary>
    '''<value>a value used for informational purposes only</value> 
    ''' <seealso cref="AddOrderTypeSupport">AddOrderTypeSupport</seealso>
    Property DefaultRoute() As String

    '-------------------------------
    ' PaperBased (bool)
    '<summary>
    ''' Determines if the broker or the organization is a paper only place. If this is true, the broker accounts are paper only. 
    '''</summary>
    '''<value>True or False</value> 
    Property PaperBased() As Boolean

    '------------------------------------
    ' AllorNone  (bool)
    '<summary>
    ''' Not sure. Possibly vestigial 
    '''</summary>
    '''<value>True or False</value> 
    Property AllorNone() As Boolean

    '----------------------------------------------
    ' MaxLeverage  (float)
    '<summary>
    ''' Potentially creates integration with a Margin Modeulebase class to apply a max leverage. 
    '''</summary>
    '''<value>a float</value> 
    Property MaxLeverage() As Single

End Interface
