Imports System.IO

''' <summary>
''' The trade plan manager of a broker client (and the program's global one): it owns the
''' client's trade plans (a plan applied to an account's position in a symbol), the templates
''' (kept in AppPath\Brokerage\Templates, one NAME.tpl file each in the template's binary form), the
''' loaded stops the plans' stop conditions are made of, the fulcrums, the chart objects that draw
''' plans and the folder of the plans' compiled scripts.
''' </summary>
Public Class CTradePlanManager
    Implements ITradePlanManager, INSAnalyzeNotify

    Friend Shared ReadOnly NOT_AVAILABLE As String = TL("Trade plans are not available in this version.")

    Private Const VBA_FOLDER As String = "\Brokerage\TradePlans\"
    Private Const TEMPLATE_FOLDER As String = "\Brokerage\Templates\"
    Private Const TEMPLATE_EXTENSION As String = ".tpl"

    Private moBrokerClient As IBrokerClient
    Private moDataManager As IDataManager
    Private moAnalyzeManager As IAnalyzeManager
    Private moOTUtility As IOTUtility
    Private moSWLiveTradeServer As CSWLiveTradeServerAPI
    Private moThreadSynch As frmThreadSynch
    Private moBrokerageDB As dao.Database
    Private moFulcrumManager As IFulcrumManager

    ' The loaded stops by name (what a stop condition is made of), the templates of AppPath by name
    ' (one set for all the managers), the plans applied to positions and the charts the plans are
    ' drawn on (by chart ID).
    Private mcolStops As New SortedList(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly mcolTemplates As New SortedList(Of String, ITradePlanTemplate)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mcolPlans As New List(Of CAppliedPlan)
    Private ReadOnly mcolCharts As New Dictionary(Of String, CTradePlanGraph)
    ' The trade throttle and quick trade windows while they are open.
    Private mfrmThrottle As frmTradeThrottle
    Private mfrmQuickTrade As frmQuickTrade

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
        UpdateSDKCollections()
        CacheTemplates()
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
    ''' The stops a plan's stop condition may use: those of the program's stops library
    ''' (AppPath\Dlls\VTStops80.dll) and of the plug-ins (AppPath\Plugins), by name.
    ''' </summary>
    Private Sub UpdateSDKCollections() Implements ITradePlanManager.UpdateSDKCollections
        Dim colStops As New SortedList(StringComparer.OrdinalIgnoreCase)
        Dim colFiles As New List(Of String) From {VTUtility80.modAppUtils.AppPath & "\Dlls\VTStops80.dll"}
        If Directory.Exists(VTUtility80.modAppUtils.AppPath & "\Plugins") Then colFiles.AddRange(Directory.GetFiles(VTUtility80.modAppUtils.AppPath & "\Plugins", "*.dll"))
        For Each sFile As String In colFiles
            If Not File.Exists(sFile) Then Continue For
            Dim atTypes() As Type
            Try
                atTypes = Reflection.Assembly.LoadFrom(sFile).GetTypes
            Catch ex As Reflection.ReflectionTypeLoadException
                atTypes = ex.Types
            Catch ex As Exception When TypeOf ex Is BadImageFormatException OrElse TypeOf ex Is IOException
                Log(TL("The stops of '%1' can't be loaded: %2", sFile, ex.Message))
                Continue For
            End Try
            For Each tType As Type In atTypes
                If tType Is Nothing OrElse tType.IsAbstract OrElse Not tType.IsSubclassOf(GetType(CStopBase)) OrElse tType.GetConstructor(Type.EmptyTypes) Is Nothing Then Continue For
                Dim oStop As CStopBase = CType(Activator.CreateInstance(tType), CStopBase)
                If Not colStops.Contains(oStop.Name) Then colStops.Add(oStop.Name, oStop)
            Next
        Next
        mcolStops = colStops
    End Sub

    ''' <summary>The loaded stops by name.</summary>
    Friend ReadOnly Property Stops() As SortedList
        Get
            Return mcolStops
        End Get
    End Property

    ''' <summary>The template a strategy block starts with: the first by name (none when there is none).</summary>
    Private ReadOnly Property DefaultTemplate() As String Implements ITradePlanManager.DefaultTemplate
        Get
            Return If(mcolTemplates.Count > 0, mcolTemplates.Keys(0), "")
        End Get
    End Property

    ''' <summary>A plan was applied or taken off: the charts and the trade throttle show the plans again.</summary>
    Private Sub PlansChanged()
        If moOTUtility IsNot Nothing Then moOTUtility.RefreshCharts()
        RefreshTradeThrottle()
    End Sub

    ''' <summary>The plans drawn on the chart sChartID (Nothing before the chart drew any).</summary>
    Private ReadOnly Property GraphObject(ByVal sChartID As String) As CGraphBase Implements ITradePlanManager.GraphObject
        Get
            Dim oGraph As CTradePlanGraph = Nothing
            If sChartID IsNot Nothing Then mcolCharts.TryGetValue(sChartID, oGraph)
            Return oGraph
        End Get
    End Property

    ''' <summary>The plans applied to the symbol's positions (in any account when sAccountName is Nothing).</summary>
    Friend Function AppliedPlans(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of CAppliedPlan)
        Return mcolPlans.FindAll(Function(oApplied) oApplied.IsFor(sAccountName, sSymbol, sCountry, sExchange, nSymbolType))
    End Function

    ''' <summary>Every plan applied, account by account.</summary>
    Friend ReadOnly Property Plans() As List(Of CAppliedPlan)
        Get
            Return mcolPlans
        End Get
    End Property

    ''' <summary>The quantity of the applied plan's position that the client holds (0 for none).</summary>
    Friend Function PositionQuantity(ByVal oApplied As CAppliedPlan) As Single
        Return moBrokerClient.OpenPositionCollection.SubPositionsByAccount(oApplied.AccountName).Where(Function(o) oApplied.IsFor(o.AccountName, o.Symbol, o.Country, o.Exchange, o.SymbolType)).Sum(Function(o) Math.Abs(o.AggregateQuantity))
    End Function

    Private Function HasActiveTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements ITradePlanManager.HasActiveTradePlan
        Return AppliedPlans(Nothing, sSymbol, sCountry, sExchange, nSymbolType).Count > 0
    End Function
    Private Function NumActiveTradeplans(ByVal sAccountName As String) As Integer Implements ITradePlanManager.NumActiveTradeplans
        Return mcolPlans.FindAll(Function(oApplied) oApplied.AccountName = sAccountName).Count
    End Function
    Private Function ActiveTradeplanSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer Implements ITradePlanManager.ActiveTradeplanSymbols
        Dim colApplied As List(Of CAppliedPlan) = mcolPlans.FindAll(Function(oApplied) oApplied.AccountName = sAccountName)
        asSymbols = colApplied.ConvertAll(Function(o) o.Symbol).ToArray
        asCountries = colApplied.ConvertAll(Function(o) o.Country).ToArray
        asExchanges = colApplied.ConvertAll(Function(o) o.Exchange).ToArray
        anSymbolTypes = colApplied.ConvertAll(Function(o) o.SymbolType).ToArray
        Return colApplied.Count
    End Function
    Private Function ActiveTradePlan(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan Implements ITradePlanManager.ActiveTradePlan
        Dim colApplied As List(Of CAppliedPlan) = AppliedPlans(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
        Return If(colApplied.Count > 0, colApplied(0).Plan, Nothing)
    End Function
    Private Function ActiveTradePlanClone(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan Implements ITradePlanManager.ActiveTradePlanClone
        Return CloneTradePlan(ActiveTradePlan(sAccountName, sSymbol, sCountry, sExchange, nSymbolType))
    End Function
    Private Function TradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan Implements ITradePlanManager.TradePlan
        Return ActiveTradePlan(Nothing, sSymbol, sCountry, sExchange, nSymbolType)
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
    ''' <summary>
    ''' A plan from the template sTemplate for fQuantity of sSymbol in the account, trading in
    ''' nOrderAction's direction: the orders of its first step that go at once (market orders,
    ''' at the open or close) are placed through the client, and the plan is applied to the
    ''' position they open.
    ''' </summary>
    Private Function CreateTradePlanAutoEx(ByVal sProfile As String, ByVal sTemplate As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTradePlanAutoEx
        Dim oTemplate As ITradePlanTemplate = TradePlanTemplate(sTemplate)
        Dim oSymbol As INSSymbol = Nothing
        Dim nError As ITradePlan.enuValidationError

        If oTemplate Is Nothing Then
            sError = TL("There is no trade plan template '%1'.", sTemplate)
            Return False
        End If
        If moBrokerClient Is Nothing OrElse moOTUtility Is Nothing OrElse Not moOTUtility.GetSymbolInfo(sSymbol, sCountry, oSymbol) OrElse oSymbol Is Nothing Then
            sError = TL("The symbol '%1' can't be traded here.", sSymbol)
            Return False
        End If
        If fQuantity <= 0 Then
            sError = TL("The quantity must be above 0.")
            Return False
        End If
        If Not oTemplate.Validate(moBrokerClient.OrderSupport, nError, sError) Then Return False

        Dim bLong As Boolean = (nOrderAction = IOrder.enuOrderAction.enuBuy OrElse nOrderAction = IOrder.enuOrderAction.enuCover)
        Dim oPlan As CTradePlan = CType(CloneTradePlan(If(bLong, oTemplate.LongPlan, oTemplate.ShortPlan)), CTradePlan)
        oPlan.SetPlanDirection(nOrderAction)
        oPlan.InitialQuantity = fQuantity
        oPlan.SymbolType = oSymbol.SymbolType
        oPlan.Started = True
        Dim oApplied As New CAppliedPlan(sAccountName, oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType, oPlan)
        mcolPlans.Add(oApplied)
        For Each oCondition As ITradeCondition In oPlan.Steps(0).Conditions
            If oCondition.ConditionType <> ITradeCondition.enuConditionType.enuOrder Then Continue For
            For Each oOrder As ITradePlanOrder In oCondition.Orders
                If Not PlaceOrder(oApplied, oOrder, sError) Then
                    mcolPlans.Remove(oApplied)
                    Return False
                End If
            Next
        Next
        PlansChanged()
        Return True
    End Function

    ''' <summary>
    ''' An order of an applied plan placed through the client for its share of the plan's
    ''' quantity, of the plan's order type (an order at the open or close is filled by the client
    ''' there).
    ''' </summary>
    Private Function PlaceOrder(ByVal oApplied As CAppliedPlan, ByVal oOrder As ITradePlanOrder, ByRef sError As String) As Boolean
        Dim fQuantity As Single = oApplied.Plan.InitialQuantity * oOrder.QuantityPercent / 100
        Dim sToken As String = ""

        If Not PlaceOrder(oApplied.AccountName, oApplied.Symbol, oApplied.SymbolType, oOrder.OrderAction, oOrder.OrderType, oOrder.OrderTIF, oOrder.OrderRoute, fQuantity, oOrder.StopOffset, oOrder.LimitOffset, sToken) Then
            sError = sToken
            Return False
        End If
        oOrder.Quantity = fQuantity
        oOrder.OrderToken = sToken
        oOrder.OrderSubmitted = True
        oOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderSubmitted
        oOrder.DateSubmitted = Now
        Return True
    End Function

    ''' <summary>
    ''' An order placed through the client on daily bars (stop and limit prices as its type takes
    ''' them; no time in force or route: until cancelled, the default route). sToken is the
    ''' order's token, or why it was refused.
    ''' </summary>
    Friend Function PlaceOrder(ByVal sAccountName As String, ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType, ByVal nAction As IOrder.enuOrderAction, ByVal nType As IOrder.enuOrderType, ByVal nTIF As IOrder.enuTimeInForce, ByVal sRoute As String, ByVal fQuantity As Single, ByVal dStopPrice As Double, ByVal dLimitPrice As Double, ByRef sToken As String) As Boolean
        Dim tOrder As New IBrokerClient.TypePlaceOrderDetails

        If moBrokerClient Is Nothing Then
            sToken = TL("No broker is connected.")
            Return False
        End If
        tOrder.sAccountName = sAccountName
        tOrder.sSymbol = sSymbol
        tOrder.nSymbolType = nSymbolType
        tOrder.nPeriodicity = enuPeriodicity.enuPeriodDaily
        tOrder.nCompression = 1
        tOrder.nOrderAction = nAction
        tOrder.nOrderType = nType
        tOrder.nOrderTIF = If(nTIF = IOrder.enuTimeInForce.enuNone, IOrder.enuTimeInForce.itfGoodTillCancel, nTIF)
        tOrder.sOrderRoute = If(String.IsNullOrEmpty(sRoute), COrderUtils.DefaultRoute, sRoute)
        tOrder.fQuantity = fQuantity
        If COrderUtils.IsStopOrder(nType) Then tOrder.dStopPrice = dStopPrice
        If COrderUtils.IsLimitOrder(nType) Then tOrder.dLimitPrice = dLimitPrice
        Return moBrokerClient.PlaceOrder(tOrder, sToken)
    End Function

    ''' <summary>The plan's position is closed through the client, and the plan taken off.</summary>
    Friend Function ClosePlan(ByVal oApplied As CAppliedPlan, ByRef sError As String) As Boolean
        If moBrokerClient Is Nothing OrElse Not moBrokerClient.CloseEntirePosition(oApplied.AccountName, oApplied.Symbol, oApplied.Country, oApplied.Exchange, oApplied.SymbolType, True, sError) Then Return False
        mcolPlans.Remove(oApplied)
        PlansChanged()
        Return True
    End Function

    ''' <summary>Each of the plans closes its position (all are tried); False when one could not.</summary>
    Private Function ClosePlans(ByVal colPlans As List(Of CAppliedPlan), ByRef sError As String) As Boolean
        Dim bAll As Boolean = True
        For Each oApplied As CAppliedPlan In colPlans
            If Not ClosePlan(oApplied, sError) Then bAll = False
        Next
        Return bAll
    End Function
    Private Function EditTradePlan(ByVal oDP As CNSDPBase, ByVal dCurrentPrice As Double, ByVal bAddStop As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.EditTradePlan
        sError = NOT_AVAILABLE
        Return False
    End Function
    Private Function TradePlanFromBinary(ByVal oBin As IO.BinaryReader) As ITradePlan Implements ITradePlanManager.TradePlanFromBinary
        Dim oPlan As New CTradePlan
        oPlan.FromBinary(oBin, mcolStops, moOTUtility)
        Return oPlan
    End Function
    ''' <summary>
    ''' A plan a strategy file of an earlier version holds; its plans are in the binary form
    ''' this version writes.
    ''' </summary>
    Private Function TradePlanFromPriorBinary(ByVal oBin As IO.BinaryReader, ByVal sVersionFrom As String) As ITradePlan Implements ITradePlanManager.TradePlanFromPriorBinary
        Return TradePlanFromBinary(oBin)
    End Function
    Private Function CloneTradePlan(ByVal oTradePlan As ITradePlan) As ITradePlan Implements ITradePlanManager.CloneTradePlan
        If oTradePlan Is Nothing Then Return Nothing
        Return CType(oTradePlan, CTradePlan).Clone(mcolStops, moOTUtility)
    End Function
    Private Function CloneTemplate(ByVal oTemplate As ITradePlanTemplate) As ITradePlanTemplate Implements ITradePlanManager.CloneTemplate
        If oTemplate Is Nothing Then Return Nothing
        Return oTemplate.Clone(mcolStops, moOTUtility)
    End Function
    Private Sub RemovePlansByAccount(ByVal sAccountName As String) Implements ITradePlanManager.RemovePlansByAccount
        mcolPlans.RemoveAll(Function(oApplied) oApplied.AccountName = sAccountName)
        PlansChanged()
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
    ''' The plans applied to the symbol's positions are taken off (before the broker client
    ''' closes the position), and no longer drawn.
    ''' </summary>
    Private Function UnapplyTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean Implements ITradePlanManager.UnapplyTradePlan
        For Each oApplied As CAppliedPlan In AppliedPlans(Nothing, sSymbol, sCountry, sExchange, nSymbolType)
            mcolPlans.Remove(oApplied)
        Next
        PlansChanged()
        Return True
    End Function
    Private Function CloseAllTradePlans(ByRef sError As String) As Boolean Implements ITradePlanManager.CloseAllTradePlans
        Return ClosePlans(New List(Of CAppliedPlan)(mcolPlans), sError)
    End Function
    Private Function CloseAllTradePlansInAccount(ByVal sAccount As String, ByRef sError As String) As Boolean Implements ITradePlanManager.CloseAllTradePlansInAccount
        Return ClosePlans(mcolPlans.FindAll(Function(oApplied) oApplied.AccountName = sAccount), sError)
    End Function
    Private Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bUI As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.CloseTradePlan
        Dim colPlans As List(Of CAppliedPlan) = AppliedPlans(Nothing, sSymbol, sCountry, sExchange, nSymbolType)
        If colPlans.Count = 0 Then
            sError = TL("There is no trade plan for %1 to close.", sSymbol)
            Return False
        End If
        Return ClosePlans(colPlans, sError)
    End Function
    Private Function EmptyTemplate() As ITradePlanTemplate Implements ITradePlanManager.EmptyTemplate
        Return New CTradePlanTemplate
    End Function
    ''' <summary>A new template for nTarget, made in the editor and kept.</summary>
    Private Function CreateTemplate(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget, ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTemplate
        Dim oTemplate As ITradePlanTemplate = New CTradePlanTemplate With {.Target = nTarget}
        Return EditTemplate(oTemplate, False) AndAlso SaveTemplate(oTemplate, sError)
    End Function
    ''' <summary>The template sTemplate edited and kept (under its new name, when renamed).</summary>
    Private Function EditTemplate(ByVal sTemplate As String, ByVal bFulcrum As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.EditTemplate
        Dim oTemplate As ITradePlanTemplate = TradePlanTemplate(sTemplate)
        If oTemplate Is Nothing Then
            sError = TL("There is no trade plan template '%1'.", sTemplate)
            Return False
        End If
        If Not EditTemplate(oTemplate, bFulcrum) OrElse Not SaveTemplate(oTemplate, sError) Then Return False
        If Not String.Equals(oTemplate.TemplateName, sTemplate, StringComparison.OrdinalIgnoreCase) Then DeleteTemplate(sTemplate)
        Return True
    End Function
    ''' <summary>The template editor on oTemplate: True when its edit was kept (OK).</summary>
    Private Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByVal bFulcrum As Boolean) As Boolean Implements ITradePlanManager.EditTemplate
        Using oEditor As New frmTemplateEditor(Me, oTemplate, False, ITradePlan.enuEntryType.clEnterBoth)
            Return oEditor.ShowDialog() = DialogResult.OK
        End Using
    End Function
    ''' <summary>
    ''' The strategy block's template (the default template's when it has none) in the editor,
    ''' with the sides the block enters; a read-only block's is only shown.
    ''' </summary>
    Private Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByVal sStrategyName As String, ByVal bFulcrum As Boolean, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean Implements ITradePlanManager.EditTemplate
        If oTemplate Is Nothing Then oTemplate = New CTradePlanTemplate
        Using oEditor As New frmTemplateEditor(Me, oTemplate, True, nEntryType)
            If oEditor.ShowDialog() <> DialogResult.OK OrElse bBlockReadOnly Then Return False
            nEntryType = oEditor.EntryType
            Return True
        End Using
    End Function
    ''' <summary>
    ''' A valid template is kept in the templates folder (NAME.tpl, in its binary form) and
    ''' offered from now on; one of the same name is replaced.
    ''' </summary>
    Private Function SaveTemplate(ByVal oTemplate As ITradePlanTemplate, ByRef sError As String) As Boolean Implements ITradePlanManager.SaveTemplate
        Dim nError As ITradePlan.enuValidationError
        If Not oTemplate.ValidateForStrategies(nError, sError) Then Return False
        If oTemplate.TemplateName.IndexOfAny(Path.GetInvalidFileNameChars) >= 0 Then
            sError = TL("A template's name can't hold any of the characters %1.", "\ / : * ? "" < > |")
            Return False
        End If
        Directory.CreateDirectory(TemplatesFolder)
        File.WriteAllBytes(TemplatesFolder & oTemplate.TemplateName & TEMPLATE_EXTENSION, modTradePlanEngine.BinaryOf(AddressOf oTemplate.ToBinary))
        UpdateTemplateInCache(oTemplate.TemplateName, oTemplate)
        Return True
    End Function

    ''' <summary>The template of that name is no longer kept nor offered.</summary>
    Friend Sub DeleteTemplate(ByVal sTemplateName As String)
        File.Delete(TemplatesFolder & sTemplateName & TEMPLATE_EXTENSION)
        UpdateTemplateInCache(sTemplateName, Nothing)
    End Sub
    ''' <summary>The templates of the templates folder are read again.</summary>
    Private Sub CacheTemplates() Implements ITradePlanManager.CacheTemplates
        mcolTemplates.Clear()
        If Not Directory.Exists(TemplatesFolder) Then Exit Sub
        For Each sFile As String In Directory.GetFiles(TemplatesFolder, "*" & TEMPLATE_EXTENSION)
            Try
                Using oReader As New BinaryReader(File.OpenRead(sFile))
                    Dim oTemplate As ITradePlanTemplate = TemplateFromBinary(oReader)
                    mcolTemplates(oTemplate.TemplateName) = oTemplate
                End Using
            Catch ex As EndOfStreamException
                Log(TL("The trade plan template '%1' can't be read.", sFile))
            End Try
        Next
    End Sub

    Friend Shared ReadOnly Property TemplatesFolder() As String
        Get
            Return VTUtility80.modAppUtils.AppPath & TEMPLATE_FOLDER
        End Get
    End Property

    Private Sub UpdateTemplateInCache(ByVal sTemplateName As String, ByVal oTemplate As ITradePlanTemplate) Implements ITradePlanManager.UpdateTemplateInCache
        If oTemplate Is Nothing Then
            mcolTemplates.Remove(sTemplateName)
        Else
            mcolTemplates(sTemplateName) = CloneTemplate(oTemplate)
        End If
    End Sub
    Private Function TemplateNames() As List(Of String) Implements ITradePlanManager.TemplateNames
        Return New List(Of String)(mcolTemplates.Keys)
    End Function
    Private Function TemplateNames(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of String) Implements ITradePlanManager.TemplateNames
        Return Templates(nTarget).ConvertAll(Function(oTemplate) oTemplate.TemplateName)
    End Function
    Private Function Templates() As List(Of ITradePlanTemplate) Implements ITradePlanManager.Templates
        Return New List(Of ITradePlanTemplate)(mcolTemplates.Values).ConvertAll(AddressOf CloneTemplate)
    End Function
    Private Function Templates(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of ITradePlanTemplate) Implements ITradePlanManager.Templates
        Return Templates().FindAll(Function(oTemplate) oTemplate.Target = nTarget)
    End Function
    Private Sub AdjustOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean) Implements ITradePlanManager.AdjustOrder
    End Sub
    Private Function ReplaceOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.ReplaceOrder
        sError = NOT_AVAILABLE
        Return False
    End Function
    Private Sub CancelOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nConditionIndex As Integer, ByVal nOrderIndex As Integer) Implements ITradePlanManager.CancelOrder
    End Sub
    ''' <summary>
    ''' The stop of the condition nCondition of step nStep of oDP's symbol's plans moves to
    ''' fStopLevel (a stop's line dragged on the chart): it fires at that level from now on, and
    ''' its stop orders go there.
    ''' </summary>
    Private Sub AdjustStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByRef fThreshold As Single, ByRef fStopLevel As Single) Implements ITradePlanManager.AdjustStop
        For Each oCondition As ITradeCondition In StopConditions(oDP, nStep, nCondition).Values
            oCondition.Adjusting = True
            oCondition.AdjustedOffset = fStopLevel
            For Each oOrder As ITradePlanOrder In oCondition.Orders
                If COrderUtils.IsStopOrder(oOrder.OrderType) Then oOrder.StopOffset = fStopLevel
            Next
        Next
        PlansChanged()
    End Sub
    ''' <summary>
    ''' As AdjustStop; the stop orders the client holds open are replaced through it at the new
    ''' level. False, with the client's reason, when it refuses one.
    ''' </summary>
    Private Function ReplaceStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByRef fThreshold As Single, ByRef fStopLevel As Single, ByRef sError As String) As Boolean Implements ITradePlanManager.ReplaceStop
        Dim bAll As Boolean = True
        AdjustStop(oDP, nStep, nCondition, bThreshold, fThreshold, fStopLevel)
        For Each oCondition As ITradeCondition In StopConditions(oDP, nStep, nCondition).Values
            For Each oOrder As ITradePlanOrder In oCondition.Orders.FindAll(Function(o) o.OrderSubmitted AndAlso Not o.OrderFilled AndAlso COrderUtils.IsStopOrder(o.OrderType))
                Dim oOpen As IOrder = moBrokerClient.OpenOrderCollection.OrderByToken(oOrder.OrderToken)
                If oOpen Is Nothing Then Continue For
                Dim tOrder As New IBrokerClient.TypePlaceOrderDetails With {.sAccountName = oOpen.AccountName, .sSymbol = oOpen.Symbol, .nSymbolType = oOpen.SymbolType, .nOrderAction = oOpen.OrderAction, .nOrderType = oOpen.OrderType, .nOrderTIF = oOpen.TimeInForce, .fQuantity = oOpen.Quantity, .dLimitPrice = oOpen.LimitPrice, .dStopPrice = fStopLevel, .dTrailOffset = oOpen.TrailOffset}
                If moBrokerClient.ReplaceOrder(oOpen.OrderNumber, tOrder, sError) Then oOrder.SubmittedStopPrice = fStopLevel Else bAll = False
            Next
        Next
        Return bAll
    End Function
    ''' <summary>The stop conditions nCondition of step nStep of oDP's symbol's plans, by plan.</summary>
    Private Function StopConditions(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer) As Dictionary(Of CAppliedPlan, ITradeCondition)
        Dim colConditions As New Dictionary(Of CAppliedPlan, ITradeCondition)
        For Each oApplied As CAppliedPlan In AppliedPlans(Nothing, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
            If nStep >= oApplied.Plan.Steps.Count OrElse nCondition >= oApplied.Plan.Steps(nStep).Conditions.Count Then Continue For
            Dim oCondition As ITradeCondition = oApplied.Plan.Steps(nStep).Conditions(nCondition)
            If oCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then colConditions.Add(oApplied, oCondition)
        Next
        Return colConditions
    End Function
    Private Sub RemoveStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer) Implements ITradePlanManager.RemoveStop
    End Sub
    Private Sub ShowStopDetails(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer) Implements ITradePlanManager.ShowStopDetails
        MsgBox(NOT_AVAILABLE, MsgBoxStyle.Information)
    End Sub
    ''' <summary>A copy of the template of that name (Nothing when there is none).</summary>
    Private Function TradePlanTemplate(ByVal sTemplateName As String) As ITradePlanTemplate Implements ITradePlanManager.TradePlanTemplate
        If sTemplateName Is Nothing OrElse Not mcolTemplates.ContainsKey(sTemplateName) Then Return Nothing
        Return CloneTemplate(mcolTemplates(sTemplateName))
    End Function
    Private Function TemplateFromBinary(ByVal oBin As IO.BinaryReader) As ITradePlanTemplate Implements ITradePlanManager.TemplateFromBinary
        Dim oTemplate As New CTradePlanTemplate
        oTemplate.FromBinary("", "", "", "", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodDaily, 1, "", mcolStops, moOTUtility, oBin)
        Return oTemplate
    End Function
    ''' <summary>Edit > Trade Plans: the templates' window (a dialog with bModal).</summary>
    Private Function ManageTemplates(ByVal bModal As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.ManageTemplates
        Dim oWindow As New frmTemplates(Me)
        If bModal Then
            oWindow.ShowDialog()
            oWindow.Dispose()
        Else
            oWindow.Show()
        End If
        Return True
    End Function
    ''' <summary>
    ''' The chart sChartID draws oDP's symbol: the plans applied to its positions are drawn into
    ''' the chart's plan plot oPlot.
    ''' </summary>
    Private Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String) Implements ITradePlanManager.DrawIntoBuffers
        Dim oGraph As CTradePlanGraph = Nothing
        If oDP Is Nothing OrElse sChartID Is Nothing Then Exit Sub
        If Not mcolCharts.TryGetValue(sChartID, oGraph) Then
            oGraph = New CTradePlanGraph With {.Manager = Me}
            mcolCharts.Add(sChartID, oGraph)
        End If
        oGraph.DP = oDP
        oGraph.Plot = oPlot
        oGraph.Draw(AppliedPlans(Nothing, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType))
    End Sub
    ''' <summary>
    ''' Before the chart shows its buffers: when the symbol's plans changed since they were drawn
    ''' (applied, taken off, an order filled, a step on, a stop moved), its plan plot is cleared
    ''' and they are drawn again.
    ''' </summary>
    Private Sub DrawBuffers(ByVal sChartID As String) Implements ITradePlanManager.DrawBuffers
        Dim oGraph As CTradePlanGraph = Nothing
        If sChartID Is Nothing OrElse Not mcolCharts.TryGetValue(sChartID, oGraph) OrElse oGraph.DP Is Nothing Then Exit Sub
        Dim colPlans As List(Of CAppliedPlan) = AppliedPlans(Nothing, oGraph.DP.Symbol, oGraph.DP.Country, oGraph.DP.Exchange, oGraph.DP.SymbolType)
        If Not oGraph.Changed(colPlans) Then Exit Sub
        If TypeOf oGraph.Plot Is IOTSystemPlotEx Then CType(oGraph.Plot, IOTSystemPlotEx).Terminate(True)
        oGraph.Draw(colPlans)
    End Sub
    ''' <summary>The chart closed: its plans are no longer drawn.</summary>
    Private Sub DestroyPlot(ByVal sChartID As String) Implements ITradePlanManager.DestroyPlot
        If sChartID IsNot Nothing Then mcolCharts.Remove(sChartID)
    End Sub
    ''' <summary>The client's portfolio is processed: each plan goes on (ProcessPlan).</summary>
    Private Sub ProcessTradePlans(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements ITradePlanManager.ProcessTradePlans
        For Each oApplied As CAppliedPlan In mcolPlans.ToArray
            ProcessPlan(oApplied, nPeriodicity, nCompression)
        Next
    End Sub

    ''' <summary>
    ''' An applied plan goes on on its symbol's latest bar, by the rules of the strategy block's
    ''' plans (018 CBlockTradePlans): the plan's orders the client filled are marked (with the bar
    ''' they filled on, else their time); then its current step's conditions are tested, and the
    ''' first that holds (each at most once) takes the plan to its next step (0 completes it), whose
    ''' conditions are tested in turn. A completed plan whose position is closed is taken off.
    ''' </summary>
    Private Sub ProcessPlan(ByVal oApplied As CAppliedPlan, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim oPlan As CTradePlan = oApplied.Plan
        Dim bChanged As Boolean
        If moBrokerClient Is Nothing OrElse moDataManager Is Nothing Then Exit Sub
        Dim oDP As CNSDPBase = moDataManager.GetDP(oApplied.Symbol, oApplied.Country, oApplied.Exchange, oApplied.SymbolType, nPeriodicity, nCompression)
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub
        For Each oOrder As ITradePlanOrder In oPlan.AllOrders.FindAll(Function(o) o.OrderSubmitted AndAlso Not o.OrderFilled)
            Dim oFill As IOrder = moBrokerClient.HistOrderCollection.OrderByToken(oOrder.OrderToken)
            If oFill Is Nothing OrElse oFill.OrderEvent <> IOrder.enuOrderEvent.enuOrderExecuted Then Continue For
            oOrder.OrderFilled = True
            oOrder.ExecutedPrice = oFill.ExecutionPrice
            oOrder.DateExecuted = If(oFill.BarExecutedDate = Nothing, oFill.ExecutionDate, oFill.BarExecutedDate)
        Next
        Do While Not oPlan.Completed AndAlso ProcessStep(oApplied, oDP)
            bChanged = True
        Loop
        If oPlan.Completed AndAlso Not moBrokerClient.OpenPositionCollection.ContainsPosition(oApplied.AccountName, oApplied.Symbol, oApplied.Country, oApplied.Exchange, oApplied.SymbolType) Then bChanged = mcolPlans.Remove(oApplied) Or bChanged
        If bChanged Then PlansChanged()
    End Sub

    ''' <summary>
    ''' The plan's current step on oDP's latest bar: an order condition places its orders not yet
    ''' placed and holds once they are all filled; a stop condition holds when its stop fires after
    ''' the plan's last fill (at its price), a rule condition when its rule holds on the latest bar,
    ''' and either then places its orders (a stop entry at the stop's level). True when a condition
    ''' held and the plan went on.
    ''' </summary>
    Private Function ProcessStep(ByVal oApplied As CAppliedPlan, ByVal oDP As CNSDPBase) As Boolean
        Dim oPlan As CTradePlan = oApplied.Plan
        Dim oStep As ITradeStep = oPlan.Steps(oPlan.CurrentStep)
        Dim oLastFill As ITradePlanOrder = oPlan.AllOrders.FindLast(Function(o) o.OrderFilled)
        Dim nLastRec As Integer = oDP.NumRec - 1
        Dim sError As String = ""

        For nCondition As Integer = 0 To oStep.Conditions.Count - 1
            Dim oCondition As ITradeCondition = oStep.Conditions(nCondition)
            Dim nRec As Integer = nLastRec, nExitCode As Integer
            Dim dLevel, dNextLevel As Double
            Dim bActive, bDirection, bHolds As Boolean
            Dim fThreshold As Single
            If oCondition.Satisfied Then Continue For
            If oCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Then
                For Each oOrder As ITradePlanOrder In oCondition.Orders.FindAll(Function(o) Not o.OrderSubmitted)
                    If Not PlaceOrder(oApplied, oOrder, sError) Then Log(sError)
                Next
                bHolds = oCondition.Orders.TrueForAll(Function(o) o.OrderFilled)
            ElseIf oCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then
                bHolds = oLastFill IsNot Nothing AndAlso oCondition.TestStop(oDP, Nothing, oPlan.LongSide, oDP.FindRecordByDate(oLastFill.DateExecuted), oLastFill.ExecutedPrice, Nothing, Nothing, Nothing, nRec, dLevel, dNextLevel, bActive, fThreshold, nExitCode, bDirection)
            ElseIf oCondition.VirtualType = ITradeCondition.enuVirtualType.enuVBA Then
                bHolds = oCondition.TestVBA(oDP, Nothing, enuMode.REAL_MODE, oPlan.CurrentStep, nCondition, nLastRec, Nothing, Nothing, nRec)
            End If
            If Not bHolds Then Continue For
            If oCondition.ConditionType <> ITradeCondition.enuConditionType.enuOrder Then
                For Each oOrder As ITradePlanOrder In oCondition.Orders
                    If oOrder.OrderType = IOrder.enuOrderType.enuOrderType_STOPENTRY AndAlso dLevel <> 0 Then oOrder.StopOffset = dLevel
                    If Not PlaceOrder(oApplied, oOrder, sError) Then Log(sError)
                Next
            End If
            oCondition.Satisfied = True
            oCondition.DateSatisfied = oDP.Date(nLastRec)
            oPlan.Completed = (oCondition.NextStep = 0)
            If oCondition.NextStep > oPlan.CurrentStep Then
                oPlan.PreviousStep = oPlan.CurrentStep
                oPlan.CurrentStep = oCondition.NextStep
            End If
            Return True
        Next
        Return False
    End Function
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
    ''' <summary>View > Trade Throttle: the window of the plans applied (one, brought up again).</summary>
    Private Sub ShowTradeThrottle() Implements ITradePlanManager.ShowTradeThrottle
        If mfrmThrottle Is Nothing OrElse mfrmThrottle.IsDisposed Then mfrmThrottle = New frmTradeThrottle(Me)
        mfrmThrottle.Show()
        mfrmThrottle.BringToFront()
    End Sub
    ''' <summary>View > Quick Trade on oDP's symbol (the active chart's), with the client's accounts.</summary>
    Private Sub ShowQuickTrade(ByVal oDP As CNSDPBase) Implements ITradePlanManager.ShowQuickTrade
        If mfrmQuickTrade Is Nothing OrElse mfrmQuickTrade.IsDisposed Then mfrmQuickTrade = New frmQuickTrade(Me, AccountNames())
        UpdateQuickTrade(oDP)
        mfrmQuickTrade.Show()
        mfrmQuickTrade.BringToFront()
    End Sub
    ''' <summary>A chart clicked: the open quick trade window trades its symbol.</summary>
    Private Sub UpdateQuickTrade(ByVal oDP As CNSDPBase) Implements ITradePlanManager.UpdateQuickTrade
        Dim nBar As Integer, dDate As Date, dPrice As Double
        If mfrmQuickTrade Is Nothing OrElse mfrmQuickTrade.IsDisposed Then Exit Sub
        If oDP IsNot Nothing AndAlso moDataManager IsNot Nothing Then moDataManager.GetLastBarInfo(oDP, True, nBar, dDate, dPrice)
        mfrmQuickTrade.ShowSymbol(oDP, dPrice)
    End Sub
    Private Sub CloseTradeThrottle(ByVal bWarn As Boolean) Implements ITradePlanManager.CloseTradeThrottle
        If mfrmThrottle IsNot Nothing Then mfrmThrottle.Dispose()
        mfrmThrottle = Nothing
    End Sub
    ''' <summary>The open trade throttle lists the plans again.</summary>
    Private Sub RefreshTradeThrottle() Implements ITradePlanManager.RefreshTradeThrottle
        If mfrmThrottle IsNot Nothing AndAlso Not mfrmThrottle.IsDisposed Then mfrmThrottle.ShowPlans()
    End Sub
    ''' <summary>The list's Trade Basket on its symbols, with the client's accounts.</summary>
    Private Sub DisplayBasketUI(ByVal sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef asName() As String) Implements ITradePlanManager.DisplayBasketUI
        Dim oBasket As New frmBasket(Me, sGroup, asSymbol, asCountry, anSymbolType, asName, AccountNames())
        oBasket.Show()
    End Sub

    ''' <summary>The names of the client's accounts (none for the program's global manager).</summary>
    Private Function AccountNames() As List(Of String)
        Dim colNames As New List(Of String)
        If moBrokerClient IsNot Nothing Then
            For Each oAccount As IAccount In moBrokerClient.AccountCollection.Accounts
                colNames.Add(oAccount.AccountName)
            Next
        End If
        Return colNames
    End Function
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
    ''' <summary>
    ''' A pair plan trades its first leg's orders and, in each condition, the opposite orders on
    ''' the second leg (made again from the first leg's, for the pair's ratio to scale).
    ''' </summary>
    Private Sub CreateSpreadPlan(ByVal oTradePlan As ITradePlan, ByVal bTemplateStyle As Boolean) Implements ITradePlanManager.CreateSpreadPlan
        If oTradePlan Is Nothing Then Exit Sub
        For Each oStep As ITradeStep In oTradePlan.Steps
            For Each oCondition As ITradeCondition In oStep.Conditions
                oCondition.Orders.RemoveAll(Function(oOrder) oOrder.OrderClass = IOrder.enuOrderClass.enuSpreadB)
                For Each oOrder As ITradePlanOrder In oCondition.Orders.ToArray
                    oOrder.OrderClass = IOrder.enuOrderClass.enuSpreadA
                    Dim oLeg2 As ITradePlanOrder = oOrder.Clone
                    oLeg2.OrderClass = IOrder.enuOrderClass.enuSpreadB
                    oLeg2.LegID = oOrder.LegID + 1
                    oLeg2.OrderAction = OppositeAction(oOrder.OrderAction)
                    oCondition.Orders.Add(oLeg2)
                Next
            Next
        Next
    End Sub

    Private Shared Function OppositeAction(ByVal nAction As IOrder.enuOrderAction) As IOrder.enuOrderAction
        Select Case nAction
            Case IOrder.enuOrderAction.enuBuy : Return IOrder.enuOrderAction.enuSellShort
            Case IOrder.enuOrderAction.enuSellShort : Return IOrder.enuOrderAction.enuBuy
            Case IOrder.enuOrderAction.enuSell : Return IOrder.enuOrderAction.enuCover
            Case IOrder.enuOrderAction.enuCover : Return IOrder.enuOrderAction.enuSell
        End Select
        Return nAction
    End Function

    ''' <summary>
    ''' The template's plan for the side, for fInitialQuantity (this version searches no option
    ''' space: the plan's orders name their contracts).
    ''' </summary>
    Private Function FindOptionPlan(ByVal oTemplate As ITradePlanTemplate, ByVal oDP As COTDPBase, ByVal nRec As Integer, ByVal bLong As Boolean, ByVal fInitialQuantity As Single) As ITradePlan Implements ITradePlanManager.FindOptionPlan
        Dim oPlan As ITradePlan = CloneTradePlan(If(bLong, oTemplate.LongPlan, oTemplate.ShortPlan))
        If oPlan IsNot Nothing Then oPlan.InitialQuantity = fInitialQuantity
        Return oPlan
    End Function

#Region " INSAnalyzeNotify "

    ' A bar's vote (lab mode, the brokerage's portfolio update) takes the symbol's plans on (ProcessPlan).
    Private ReadOnly Property NotifyName() As String Implements INSAnalyzeNotify.Name
        Get
            Return "TradePlanManager"
        End Get
    End Property

    Private Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As enuSignals, ByVal nPevSignalEnum As enuSignals) Implements INSAnalyzeNotify.NotifyVote
        For Each oApplied As CAppliedPlan In AppliedPlans(Nothing, sSymbol, sCountry, sExchange, nSymbolType)
            ProcessPlan(oApplied, nPeriodicity, nCompression)
        Next
    End Sub

    Private Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef atPatternInfo() As TypePatternInfo) Implements INSAnalyzeNotify.NotifyPattern
    End Sub

    Private Sub NotifyThrottle() Implements INSAnalyzeNotify.NotifyThrottle
    End Sub

#End Region

End Class
