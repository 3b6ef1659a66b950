' Declares the contract for the object that owns trade plans and their templates. Plans are
' created, edited, cloned, read from binary, validated and closed, and they are keyed by symbol,
' country, exchange and symbol type, with an account name added where plans are grouped by
' account. Template members create, edit, cache, list and save templates. Drawing members take a
' chart ID string, so one manager can serve many charts. Many methods report failure through a
' Boolean result plus a ByRef sError string. Because the interface inherits IDisposable, holders
' should call Dispose when finished with it.
Imports System.Runtime.InteropServices

<Guid("26336D95-5C0A-46AA-B063-32A3F4E57676")> _
Public Interface ITradePlanManager
    Inherits IDisposable

    <Guid("BF86DBED-3BD4-471f-ABC8-A9E3E3A30399")> _
    Enum enuInvestmentMethod
        enuBasketPercOfBP
        enuBasketDollar
        enuSymbolDollar
        enuSymbolPercOfBP
    End Enum

    ''' <summary>
    ''' Write-only and typed As Object: callers can hand the value in but never read it back through
    ''' this interface, and any member use on it is late-bound.
    ''' </summary>
    WriteOnly Property BrokerageDB() As Object
    ReadOnly Property DefaultTemplate() As String
    ''' <summary>
    ''' As the Default property it can be written manager(sChartID). The same chart ID string is the
    ''' key taken by DrawIntoBuffers, DrawBuffers, DestroyPlot and ChevronAreaWidth.
    ''' </summary>
    Default ReadOnly Property GraphObject(ByVal sChartID As String) As CGraphBase
    Function HasActiveTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function NumActiveTradeplans(ByVal sAccountName As String) As Integer
    ''' <summary>
    ''' The four arrays are ByRef, so the implementation can resize or replace them. Callers read
    ''' them after the call, together with the Integer result.
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, _
                                    ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function ActiveTradePlan(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function ActiveTradePlanClone(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function TradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    ''' <summary>
    ''' Returns ITradePlan.TypeTradePlanState, a type nested in ITradePlan. This is not the separate
    ''' ITradePlanState interface, so the two must not be confused when changing either.
    ''' </summary>
    Function TradePlanState(ByVal oDP As CNSDPBase, ByVal fAdjuster As Single) As ITradePlan.TypeTradePlanState
    ''' <summary>
    ''' CreateTradePlan, CreateTradePlanAuto and CreateTradePlanFromFulcrum each take a data
    ''' provider, an entry record index and an entry price. The Auto, FromFulcrum and AutoEx forms
    ''' also take a template name, an account and a quantity. AutoEx identifies the instrument by
    ''' symbol and country strings instead of a data provider.
    ''' </summary>
    Function CreateTradePlan(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal nOrderAction As IOrder.enuOrderAction, ByVal sProfile As String, _
                          ByVal bDragging As Boolean, ByRef sError As String) As Boolean
    Function CreateTradePlanAuto(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, _
                          ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bApplyToPosition As Boolean, ByRef sError As String) As Boolean
    Function CreateTradePlanFromFulcrum(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, _
                ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bEdit As Boolean, ByRef sError As String) As Boolean
    Function CreateTradePlanAutoEx(ByVal sProfile As String, ByVal sTemplate As String, ByVal sSymbol As String, _
                                    ByVal sCountry As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, _
                                    ByVal fQuantity As Single, ByRef sError As String) As Boolean
    Function EditTradePlan(ByVal oDP As CNSDPBase, ByVal dCurrentPrice As Double, ByVal bAddStop As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Both read from the reader's current position and advance it, so reads must match the written
    ''' fields in order and type. TradePlanFromPriorBinary also takes a version string in
    ''' sVersionFrom.
    ''' </summary>
    Function TradePlanFromBinary(ByVal oBin As IO.BinaryReader) As ITradePlan
    Function TradePlanFromPriorBinary(ByVal oBin As IO.BinaryReader, ByVal sVersionFrom As String) As ITradePlan
    Function CloneTradePlan(ByVal oTradePlan As ITradePlan) As ITradePlan
    Function CloneTemplate(ByVal oTemplate As ITradePlanTemplate) As ITradePlanTemplate
    Sub RemovePlansByAccount(ByVal sAccountName As String)
    Sub ClearCompletedPlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseAnyEditSession()
    ''' <summary>
    ''' Same ByRef array pattern as ActiveTradeplanSymbols: the Integer result comes back with an
    ''' array the implementation may have replaced.
    ''' </summary>
    Function CompletedPlans(ByVal sAccountName As String, ByRef aoTradePlans() As ITradePlan) As Integer
    Function UnapplyTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                              ByRef sError As String) As Boolean
    Function CloseAllTradePlans(ByRef sError As String) As Boolean
    Function CloseAllTradePlansInAccount(ByVal sAccount As String, ByRef sError As String) As Boolean
    Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                            ByVal bUI As Boolean, ByRef sError As String) As Boolean
    Function EmptyTemplate() As ITradePlanTemplate
    Function CreateTemplate(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Three overloads. The first names a stored template and returns errors in sError. The other
    ''' two take the template ByRef, so the caller's variable may hold a different object
    ''' afterwards. The widest overload also returns an entry type ByRef and takes a
    ''' CStrategyBlockBase.DelegateAddStrategyFinderParameter delegate.
    ''' </summary>
    Function EditTemplate(ByVal sTemplate As String, ByVal bFulcrum As Boolean, ByRef sError As String) As Boolean
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByVal bFulcrum As Boolean) As Boolean
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByVal sStrategyName As String, ByVal bFulcrum As Boolean, _
                            ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean
    Function SaveTemplate(ByVal oTemplate As ITradePlanTemplate, ByRef sError As String) As Boolean
    Sub CacheTemplates()
    Sub UpdateTemplateInCache(ByVal sTemplateName As String, ByVal oTemplate As ITradePlanTemplate)
    ''' <summary>
    ''' Each overload pair differs only by an enuTemplateTarget argument.
    ''' </summary>
    Function TemplateNames() As List(Of String)
    Function TemplateNames(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of String)
    Function Templates() As List(Of ITradePlanTemplate)
    Function Templates(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of ITradePlanTemplate)
    ''' <summary>
    ''' Orders are addressed by step, condition and order index within the plan for oDP. AdjustOrder
    ''' and CancelOrder are Subs with no failure channel, whereas ReplaceOrder returns Boolean with
    ''' sError.
    ''' </summary>
    Sub AdjustOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, _
                    ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean)
    Function ReplaceOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, _
                         ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean, ByRef sError As String) As Boolean
    Sub CancelOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nConditionIndex As Integer, _
                    ByVal nOrderIndex As Integer)
    ''' <summary>
    ''' fThreshold and fStopLevel are ByRef Singles, so the implementation can write values back
    ''' into the caller's variables. Here stops are addressed by step and condition, but RemoveStop
    ''' and ShowStopDetails use step and stop index.
    ''' </summary>
    Sub AdjustStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, _
                    ByVal bThreshold As Boolean, ByRef fThreshold As Single, ByRef fStopLevel As Single)
    Function ReplaceStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, _
                         ByVal bThreshold As Boolean, ByRef fThreshold As Single, ByRef fStopLevel As Single, ByRef sError As String) As Boolean
    Sub RemoveStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)
    Sub ShowStopDetails(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)
    Function TradePlanTemplate(ByVal sTemplateName As String) As ITradePlanTemplate
    Function TemplateFromBinary(ByVal oBin As IO.BinaryReader) As ITradePlanTemplate
    Function ManageTemplates(ByVal bModal As Boolean, ByRef sError As String) As Boolean
    Sub UpdateSDKCollections()
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    Sub DrawBuffers(ByVal sChartID As String)
    Sub DestroyPlot(ByVal sChartID As String)
    Sub ProcessTradePlans(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub SynchTradePlans()
    Sub ClearVBAFolder()
    ReadOnly Property FulcrumManager As IFulcrumManager
    ''' <summary>
    ''' Failure is reported in two forms: an ITradePlan.enuValidationError in nError for code to
    ''' branch on, and text in sError.
    ''' </summary>
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByVal oOrderSupport As IOrderSupport, ByVal bValidateQuantity As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    ''' <summary>
    ''' ByRef, so after the call the caller's variable may refer to a different ITradePlan.
    ''' </summary>
    Sub TranslatePlan(ByRef oTradePlan As ITradePlan)
    ''' <summary>
    ''' oTradePlan is ByRef as in TranslatePlan, so the caller's reference may change. Only the
    ''' Boolean result reports success.
    ''' </summary>
    Function ApplyTradePlanToPosition(ByVal oPositionMgr As IPositionManager, ByVal oDP As CNSDPBase, ByRef oTradePlan As ITradePlan) As Boolean
    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer
    Function GetPositionInfo(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase) As List(Of CPositionInfo)

    ''' <summary>
    ''' The option-chain members take COTDPBase rather than the CNSDPBase used by the plan members.
    ''' </summary>
    Sub DumpOptionChain(ByVal oDP As COTDPBase, ByVal sPath As String, ByVal dDate As Date)
    Sub ShowOptionChain(ByVal oDP As COTDPBase, ByRef oWindowinfo As IWindowInfo)
    Function ShowOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    Sub ShowTradeThrottle()
    Sub ShowQuickTrade(ByVal oDP As CNSDPBase)
    Sub UpdateQuickTrade(ByVal oDP As CNSDPBase)
    Sub CloseTradeThrottle(ByVal bWarn As Boolean)
    Sub RefreshTradeThrottle()
    ''' <summary>
    ''' Every array is ByRef, so the implementation may replace any of them. The caller reads them
    ''' after the call.
    ''' </summary>
    Sub DisplayBasketUI(ByVal sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef asName() As String)
    Sub CloseBasketPositions(ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType)
    Function UpdateOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    Function TradeIDs() As List(Of Long)

#Region "Spreads"
    ''' <summary>
    ''' Spread members take an existing plan or template rather than a symbol key. FindOptionPlan
    ''' also takes a record index, a direction flag and an initial quantity.
    ''' </summary>
    Sub CreateSpreadPlan(ByVal oTradePlan As ITradePlan, ByVal bTemplateStyle As Boolean)
    Function FindOptionPlan(ByVal oTemplate As ITradePlanTemplate, ByVal oDP As COTDPBase, ByVal nRec As Integer, ByVal bLong As Boolean, ByVal fInitialQuantity As Single) As ITradePlan
#End Region

End Interface
