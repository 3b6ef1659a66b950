Imports System.IO

''' <summary>
''' The trade plan manager of a broker client (and the program's global one): it owns the
''' client's trade plans, their templates, the fulcrums, the chart objects that draw plans and the
''' folder of the plans' compiled scripts. The trade plans, templates and their editors are the
''' trade plan engine's own classes, which this version does not hold: no plan or template can be
''' made, so a client's plan list stays empty, lookups find nothing, closing all plans has
''' nothing to close and whatever would make or edit a plan answers that it is not available.
''' </summary>
Public Class CTradePlanManager
    Implements ITradePlanManager, INSAnalyzeNotify

    Friend Shared ReadOnly NOT_AVAILABLE As String = TL("Trade plans are not available in this version.")

    Private Const VBA_FOLDER As String = "\Brokerage\TradePlans\"

    Private moBrokerClient As IBrokerClient
    Private moDataManager As IDataManager
    Private moAnalyzeManager As IAnalyzeManager
    Private moOTUtility As IOTUtility
    Private moSWLiveTradeServer As CSWLiveTradeServerAPI
    Private moThreadSynch As frmThreadSynch
    Private moBrokerageDB As dao.Database
    Private moFulcrumManager As IFulcrumManager

    ''' <summary>
    ''' A client's manager gets the client, its data and analysis managers and the trade server
    ''' link; the program's global manager gets Nothing for those.
    ''' </summary>
    Public Sub New(ByVal oBrokerClient As IBrokerClient, ByVal oDataManager As IDataManager, ByVal oAnalyzeManager As IAnalyzeManager, ByVal oOTUtility As IOTUtility, ByVal oSWLiveTradeServer As CSWLiveTradeServerAPI, ByVal oThreadSynch As frmThreadSynch, ByVal oBrokerageDB As dao.Database)
        moBrokerClient = oBrokerClient
        moDataManager = oDataManager
        moAnalyzeManager = oAnalyzeManager
        moOTUtility = oOTUtility
        moSWLiveTradeServer = oSWLiveTradeServer
        moThreadSynch = oThreadSynch
        moBrokerageDB = oBrokerageDB
        moFulcrumManager = New CFulcrumManager
        modTradePlanEngine.RegisterManager(Me)
    End Sub

    Private Sub Dispose() Implements IDisposable.Dispose
        modTradePlanEngine.UnregisterManager(Me)
        If moFulcrumManager IsNot Nothing Then moFulcrumManager.Dispose()
        moFulcrumManager = Nothing
        moBrokerClient = Nothing
        moDataManager = Nothing
        moAnalyzeManager = Nothing
        moOTUtility = Nothing
        moSWLiveTradeServer = Nothing
        moThreadSynch = Nothing
        moBrokerageDB = Nothing
    End Sub

    Private WriteOnly Property BrokerageDB() As Object Implements ITradePlanManager.BrokerageDB
        Set(ByVal oValue As Object)
            moBrokerageDB = CType(oValue, dao.Database)
        End Set
    End Property

    Private ReadOnly Property FulcrumManager() As IFulcrumManager Implements ITradePlanManager.FulcrumManager
        Get
            Return moFulcrumManager
        End Get
    End Property

    ''' <summary>
    ''' The folder of the compiled trade plan scripts of the signed-on user
    ''' (Brokerage\TradePlans\&lt;user&gt; in the program's folder). It is made when missing and
    ''' emptied, so no script of an earlier session is left behind.
    ''' </summary>
    Private Sub ClearVBAFolder() Implements ITradePlanManager.ClearVBAFolder
        Dim sFolder As String = VTUtility80.modAppUtils.AppPath & VBA_FOLDER & Environment.UserName

        Directory.CreateDirectory(sFolder)
        For Each sFile As String In Directory.GetFiles(sFolder)
            File.Delete(sFile)
        Next
    End Sub

    ''' <summary>
    ''' The scripts a plan may call (strategies, stops, indicators) are read when a plan is
    ''' made; with no plans there is nothing to refresh.
    ''' </summary>
    Private Sub UpdateSDKCollections() Implements ITradePlanManager.UpdateSDKCollections
    End Sub

    Private ReadOnly Property DefaultTemplate() As String Implements ITradePlanManager.DefaultTemplate
        Get
            Return ""
        End Get
    End Property
    Private ReadOnly Property GraphObject(ByVal sChartID As String) As CGraphBase Implements ITradePlanManager.GraphObject
        Get
            Return Nothing
        End Get
    End Property
    Private Function HasActiveTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements ITradePlanManager.HasActiveTradePlan
        Return False
    End Function
    Private Function NumActiveTradeplans(ByVal sAccountName As String) As Integer Implements ITradePlanManager.NumActiveTradeplans
        Return 0
    End Function
    Private Function ActiveTradeplanSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer Implements ITradePlanManager.ActiveTradeplanSymbols
        Return 0
    End Function
    Private Function ActiveTradePlan(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan Implements ITradePlanManager.ActiveTradePlan
        Return Nothing
    End Function
    Private Function ActiveTradePlanClone(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan Implements ITradePlanManager.ActiveTradePlanClone
        Return Nothing
    End Function
    Private Function TradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan Implements ITradePlanManager.TradePlan
        Return Nothing
    End Function
    Private Function TradePlanState(ByVal oDP As CNSDPBase, ByVal fAdjuster As Single) As ITradePlan.TypeTradePlanState Implements ITradePlanManager.TradePlanState
        Return New ITradePlan.TypeTradePlanState
    End Function
    Private Function CreateTradePlan(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal nOrderAction As IOrder.enuOrderAction, ByVal sProfile As String, ByVal bDragging As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTradePlan
        sError = NOT_AVAILABLE
        Return False
    End Function
    Private Function CreateTradePlanAuto(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bApplyToPosition As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTradePlanAuto
        sError = NOT_AVAILABLE
        Return False
    End Function
    Private Function CreateTradePlanFromFulcrum(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bEdit As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTradePlanFromFulcrum
        sError = NOT_AVAILABLE
        Return False
    End Function
    Private Function CreateTradePlanAutoEx(ByVal sProfile As String, ByVal sTemplate As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTradePlanAutoEx
        sError = NOT_AVAILABLE
        Return False
    End Function
    Private Function EditTradePlan(ByVal oDP As CNSDPBase, ByVal dCurrentPrice As Double, ByVal bAddStop As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.EditTradePlan
        sError = NOT_AVAILABLE
        Return False
    End Function
    Private Function TradePlanFromBinary(ByVal oBin As IO.BinaryReader) As ITradePlan Implements ITradePlanManager.TradePlanFromBinary
        Return Nothing
    End Function
    Private Function TradePlanFromPriorBinary(ByVal oBin As IO.BinaryReader, ByVal sVersionFrom As String) As ITradePlan Implements ITradePlanManager.TradePlanFromPriorBinary
        Return Nothing
    End Function
    Private Function CloneTradePlan(ByVal oTradePlan As ITradePlan) As ITradePlan Implements ITradePlanManager.CloneTradePlan
        Return Nothing
    End Function
    Private Function CloneTemplate(ByVal oTemplate As ITradePlanTemplate) As ITradePlanTemplate Implements ITradePlanManager.CloneTemplate
        Return Nothing
    End Function
    Private Sub RemovePlansByAccount(ByVal sAccountName As String) Implements ITradePlanManager.RemovePlansByAccount
    End Sub
    Private Sub ClearCompletedPlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements ITradePlanManager.ClearCompletedPlan
    End Sub
    Private Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements ITradePlanManager.CloseEditSession
    End Sub
    Private Sub CloseAnyEditSession() Implements ITradePlanManager.CloseAnyEditSession
    End Sub
    Private Function CompletedPlans(ByVal sAccountName As String, ByRef aoTradePlans() As ITradePlan) As Integer Implements ITradePlanManager.CompletedPlans
        Return 0
    End Function
    ''' <summary>
    ''' With no plan applied to the symbol there is nothing to take off: the broker clients go on
    ''' closing its position.
    ''' </summary>
    Private Function UnapplyTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean Implements ITradePlanManager.UnapplyTradePlan
        Return True
    End Function
    Private Function CloseAllTradePlans(ByRef sError As String) As Boolean Implements ITradePlanManager.CloseAllTradePlans
        Return True
    End Function
    Private Function CloseAllTradePlansInAccount(ByVal sAccount As String, ByRef sError As String) As Boolean Implements ITradePlanManager.CloseAllTradePlansInAccount
        Return True
    End Function
    Private Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bUI As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.CloseTradePlan
        sError = TL("There is no trade plan for %1 to close.", sSymbol)
        Return False
    End Function
    Private Function EmptyTemplate() As ITradePlanTemplate Implements ITradePlanManager.EmptyTemplate
        Return Nothing
    End Function
    Private Function CreateTemplate(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget, ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTemplate
        sError = NOT_AVAILABLE
        Return False
    End Function
    Private Function EditTemplate(ByVal sTemplate As String, ByVal bFulcrum As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.EditTemplate
        sError = NOT_AVAILABLE
        Return False
    End Function
    Private Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByVal bFulcrum As Boolean) As Boolean Implements ITradePlanManager.EditTemplate
        Return False
    End Function
    Private Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByVal sStrategyName As String, ByVal bFulcrum As Boolean, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean Implements ITradePlanManager.EditTemplate
        Return False
    End Function
    Private Function SaveTemplate(ByVal oTemplate As ITradePlanTemplate, ByRef sError As String) As Boolean Implements ITradePlanManager.SaveTemplate
        sError = NOT_AVAILABLE
        Return False
    End Function
    Private Sub CacheTemplates() Implements ITradePlanManager.CacheTemplates
    End Sub
    Private Sub UpdateTemplateInCache(ByVal sTemplateName As String, ByVal oTemplate As ITradePlanTemplate) Implements ITradePlanManager.UpdateTemplateInCache
    End Sub
    Private Function TemplateNames() As List(Of String) Implements ITradePlanManager.TemplateNames
        Return New List(Of String)
    End Function
    Private Function TemplateNames(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of String) Implements ITradePlanManager.TemplateNames
        Return New List(Of String)
    End Function
    Private Function Templates() As List(Of ITradePlanTemplate) Implements ITradePlanManager.Templates
        Return New List(Of ITradePlanTemplate)
    End Function
    Private Function Templates(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of ITradePlanTemplate) Implements ITradePlanManager.Templates
        Return New List(Of ITradePlanTemplate)
    End Function
    Private Sub AdjustOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean) Implements ITradePlanManager.AdjustOrder
    End Sub
    Private Function ReplaceOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.ReplaceOrder
        sError = NOT_AVAILABLE
        Return False
    End Function
    Private Sub CancelOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nConditionIndex As Integer, ByVal nOrderIndex As Integer) Implements ITradePlanManager.CancelOrder
    End Sub
    Private Sub AdjustStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByRef fThreshold As Single, ByRef fStopLevel As Single) Implements ITradePlanManager.AdjustStop
    End Sub
    Private Function ReplaceStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByRef fThreshold As Single, ByRef fStopLevel As Single, ByRef sError As String) As Boolean Implements ITradePlanManager.ReplaceStop
        sError = NOT_AVAILABLE
        Return False
    End Function
    Private Sub RemoveStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer) Implements ITradePlanManager.RemoveStop
    End Sub
    Private Sub ShowStopDetails(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer) Implements ITradePlanManager.ShowStopDetails
        MsgBox(NOT_AVAILABLE, MsgBoxStyle.Information)
    End Sub
    Private Function TradePlanTemplate(ByVal sTemplateName As String) As ITradePlanTemplate Implements ITradePlanManager.TradePlanTemplate
        Return Nothing
    End Function
    Private Function TemplateFromBinary(ByVal oBin As IO.BinaryReader) As ITradePlanTemplate Implements ITradePlanManager.TemplateFromBinary
        Return Nothing
    End Function
    Private Function ManageTemplates(ByVal bModal As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.ManageTemplates
        sError = NOT_AVAILABLE
        Return False
    End Function
    Private Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String) Implements ITradePlanManager.DrawIntoBuffers
    End Sub
    Private Sub DrawBuffers(ByVal sChartID As String) Implements ITradePlanManager.DrawBuffers
    End Sub
    Private Sub DestroyPlot(ByVal sChartID As String) Implements ITradePlanManager.DestroyPlot
    End Sub
    Private Sub ProcessTradePlans(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements ITradePlanManager.ProcessTradePlans
    End Sub
    Private Sub SynchTradePlans() Implements ITradePlanManager.SynchTradePlans
    End Sub
    Private Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByVal oOrderSupport As IOrderSupport, ByVal bValidateQuantity As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean Implements ITradePlanManager.ValidateTradePlan
        sError = NOT_AVAILABLE
        Return False
    End Function
    Private Sub TranslatePlan(ByRef oTradePlan As ITradePlan) Implements ITradePlanManager.TranslatePlan
    End Sub
    Private Function ApplyTradePlanToPosition(ByVal oPositionMgr As IPositionManager, ByVal oDP As CNSDPBase, ByRef oTradePlan As ITradePlan) As Boolean Implements ITradePlanManager.ApplyTradePlanToPosition
        Return False
    End Function
    Private Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer Implements ITradePlanManager.ChevronAreaWidth
        Return 0
    End Function
    Private Function GetPositionInfo(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase) As List(Of CPositionInfo) Implements ITradePlanManager.GetPositionInfo
        Return New List(Of CPositionInfo)
    End Function
    Private Sub DumpOptionChain(ByVal oDP As COTDPBase, ByVal sPath As String, ByVal dDate As Date) Implements ITradePlanManager.DumpOptionChain
    End Sub
    Private Sub ShowOptionChain(ByVal oDP As COTDPBase, ByRef oWindowinfo As IWindowInfo) Implements ITradePlanManager.ShowOptionChain
        MsgBox(NOT_AVAILABLE, MsgBoxStyle.Information)
    End Sub
    Private Function ShowOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean Implements ITradePlanManager.ShowOptionFinder
        Return False
    End Function
    Private Sub ShowTradeThrottle() Implements ITradePlanManager.ShowTradeThrottle
        MsgBox(NOT_AVAILABLE, MsgBoxStyle.Information)
    End Sub
    Private Sub ShowQuickTrade(ByVal oDP As CNSDPBase) Implements ITradePlanManager.ShowQuickTrade
        MsgBox(NOT_AVAILABLE, MsgBoxStyle.Information)
    End Sub
    Private Sub UpdateQuickTrade(ByVal oDP As CNSDPBase) Implements ITradePlanManager.UpdateQuickTrade
    End Sub
    Private Sub CloseTradeThrottle(ByVal bWarn As Boolean) Implements ITradePlanManager.CloseTradeThrottle
    End Sub
    Private Sub RefreshTradeThrottle() Implements ITradePlanManager.RefreshTradeThrottle
    End Sub
    Private Sub DisplayBasketUI(ByVal sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef asName() As String) Implements ITradePlanManager.DisplayBasketUI
        MsgBox(NOT_AVAILABLE, MsgBoxStyle.Information)
    End Sub
    ''' <summary>
    ''' The client closes its positions in the basket's symbols, in every account (their open
    ''' orders are cancelled first).
    ''' </summary>
    Private Sub CloseBasketPositions(ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType) Implements ITradePlanManager.CloseBasketPositions
        Dim sError As String = String.Empty
        If moBrokerClient Is Nothing OrElse asSymbol Is Nothing Then Exit Sub
        For nSymbol As Integer = 0 To asSymbol.Length - 1
            For Each oAccount As IAccount In moBrokerClient.AccountCollection.Accounts
                moBrokerClient.CloseEntirePosition(oAccount.AccountName, asSymbol(nSymbol), asCountry(nSymbol), asExchange(nSymbol), anSymbolType(nSymbol), True, sError)
            Next
        Next
    End Sub
    Private Function UpdateOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean Implements ITradePlanManager.UpdateOptionFinder
        Return False
    End Function
    Private Function TradeIDs() As List(Of Long) Implements ITradePlanManager.TradeIDs
        Return New List(Of Long)
    End Function
    Private Sub CreateSpreadPlan(ByVal oTradePlan As ITradePlan, ByVal bTemplateStyle As Boolean) Implements ITradePlanManager.CreateSpreadPlan
    End Sub
    Private Function FindOptionPlan(ByVal oTemplate As ITradePlanTemplate, ByVal oDP As COTDPBase, ByVal nRec As Integer, ByVal bLong As Boolean, ByVal fInitialQuantity As Single) As ITradePlan Implements ITradePlanManager.FindOptionPlan
        Return Nothing
    End Function

#Region " INSAnalyzeNotify "

    ' A bar's vote (lab mode, the analysis) evaluates the trade plans of the symbol: there are none here.
    Private ReadOnly Property NotifyName() As String Implements INSAnalyzeNotify.Name
        Get
            Return "TradePlanManager"
        End Get
    End Property

    Private Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As enuSignals, ByVal nPevSignalEnum As enuSignals) Implements INSAnalyzeNotify.NotifyVote
    End Sub

    Private Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef atPatternInfo() As TypePatternInfo) Implements INSAnalyzeNotify.NotifyPattern
    End Sub

    Private Sub NotifyThrottle() Implements INSAnalyzeNotify.NotifyThrottle
    End Sub

#End Region

End Class
