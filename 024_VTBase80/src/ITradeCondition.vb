' Defines a trade condition that can be tested bar by bar or tick by tick as a stop, as a VBA rule
' or as a strategy block, plotted on a chart, summarised as text and validated. It holds plan
' orders that are looked up by number or token and filtered by leg, submission or execution.
' Cloning and reading from binary both take the caller's SortedList of stops and an IOTUtility, so
' those must exist before a condition is copied or restored.
Imports System
Imports System.Runtime.InteropServices
Imports System.IO


'*************************************
'Base interface for TradeCondition
'*************************************
<Guid("91D47644-0D32-4415-BCA7-CE5395E74444")> Public Interface ITradeCondition
    Sub ToBinary(ByVal oWriter As BinaryWriter)

    Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As System.Collections.SortedList, ByVal oOTUtility As IOTUtility)

    Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oSystemPlot As CSystemPlotBase, ByVal oDisplaySettings As INSDisplaySettings, ByVal anLongScore() As Short, ByVal anShortScore() As Short)

    Function Clone(ByVal colStops As System.Collections.SortedList, ByVal oOTUtility As IOTUtility) As ITradeCondition

    Function CompareTo(ByVal oTradeCondition As ITradeCondition, ByVal bInvertVBAFormulae As Boolean) As Integer

    ''' <summary>
    ''' Returns a Boolean and reports everything else through ByRef arguments: exit record, current
    ''' and next stop level, active state, threshold, exit code and direction.
    ''' </summary>
    Function TestStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef bActive As Boolean, ByRef fThreshold As Single, ByRef nExitCode As Integer, ByRef bDirection As Boolean) As Boolean

    ''' <summary>
    ''' Tick variant of TestStop. It takes the current close as an extra input and reports the bar
    ''' where the stop became active in nActiveBar, instead of an exit code and direction.
    ''' </summary>
    Function TestTickStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef fThreshold As Single, ByRef bActive As Boolean, ByRef nActiveBar As Integer) As Boolean

    Function TestVBA(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nMode As enuMode, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean

    ''' <summary>
    ''' This overload tests from nEntryRec and returns one Boolean, with the exit record in
    ''' nExitRec. The next overload has no record arguments and returns an array of Booleans.
    ''' </summary>
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short) As Boolean()

    Function ConditionSummary() As String

    Function OrdersSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String

    Function ValidateCondition(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByVal bCustom As Boolean, ByRef sError As String) As Boolean

    Sub RefreshStopInfo()

    Function NeedsCurrentData() As Boolean

    Function HasAdjustableOrders() As Boolean

    Function OrderByNumber(ByVal sOrderNumber As String) As ITradePlanOrder

    Function OrderByToken(ByVal sOrderNumber As String) As ITradePlanOrder

    Sub RemoveOrderByNumber(ByVal sOrderNumber As String)

    Sub RemoveOrderByToken(ByVal sOrderToken As String)

    Function SubmittedOrders() As System.Collections.Generic.List(Of ITradePlanOrder)

    Function ExecutedOrders() As System.Collections.Generic.List(Of ITradePlanOrder)

    Function LegOrders(ByVal nLegID As Integer) As System.Collections.Generic.List(Of ITradePlanOrder)

    Function Orders() As System.Collections.Generic.List(Of ITradePlanOrder)

    Function OrdersCopy() As System.Collections.Generic.List(Of ITradePlanOrder)

    Sub Clean()

    ''' <summary>
    ''' enuBoth is 3, the same number as enuVirtual Or enuOrder. Each alias below shares its
    ''' target's number, so a Select Case cannot tell, for example, Action apart from enuOrder.
    ''' </summary>
    <Guid("B97E170D-C0EE-4145-B83C-9955BFBB1A3A")> Enum enuConditionType
        enuUndefined = 0
        enuVirtual = 1
        enuOrder = 2
        enuBoth = 3
        ' The names the voting engine (018) uses for these values:
        enuConditionType_VIRTUAL = enuVirtual
        Condition = enuVirtual
        enuConditionType_ORDER = enuOrder
        Action = enuOrder
        ' A loss stop, and the names the strategy block gives the kinds it walks: its stop and
        ' virtual conditions (that draw their stops) and its order conditions.
        enuConditionType_STOP = 4
        ''' <summary>
        ''' The strategy-block names do not follow the engine names: clEntryCondition is 4,
        ''' clReEntryCondition is 1 like Condition, and clExitCondition is 2 like Action.
        ''' </summary>
        clEntryCondition = enuConditionType_STOP
        clReEntryCondition = enuVirtual
        clExitCondition = enuOrder
    End Enum

    <Guid("08E2C593-6317-4D3F-8175-F25C0A44153C")> Enum enuVirtualType
        ''' <summary>
        ''' enuNone is -1 rather than 0. An enuVirtualType field that was never set therefore holds
        ''' 0, which is enuStop, not enuNone.
        ''' </summary>
        enuNone = -1
        enuStop = 0
        enuIndicator = 1
        enuSystem = 2
        enuVBA = 3
        ' The names the voting engine (018) uses for these values:
        VirtualType_Stop = enuStop
        VBA = enuVBA
        VirtualType_StrategyVBA = enuVBA
    End Enum 'enumVirtualType

    Property ConditionType() As enuConditionType

    Property VirtualType() As enuVirtualType

    Property ConditionMet() As Boolean

    Property Satisfied() As Boolean

    Property DateSatisfied() As Date

    Property DateModified() As Date

    Property PriorDateModified() As Date

    Property Adjusting() As Boolean

    Property AdjustedOffset() As Double

    Property ModifiedEntry() As Double


    Property PriorModifiedEntry() As Double

    ''' <summary>
    ''' The brackets are needed because Stop is a reserved word in Visual Basic.
    ''' </summary>
    Property [Stop]() As CStopBase

    ''' <summary>
    ''' asParamNames and afParamValues are parallel arrays counted by nNumParams. Arrays are
    ''' reference types, so copying this structure shares the same parameter arrays between the
    ''' copies.
    ''' </summary>
    <Guid("E0A2C780-5A23-4683-AE29-1E2F93A5DA1D")> Structure TypeStopInfo
        Public sName As String
        Public nNumParams As Integer
        Public asParamNames() As String
        Public afParamValues() As Single
        Public nEntryCalcOption As INSStops.enuEntryCalcOptions
        Public bUseClosePrice As Boolean
        Public nUnit As enuPriceUnit
    End Structure
    ''' <summary>
    ''' Returns a copy of the structure. To change one field, read it into a variable, edit that
    ''' variable and assign it back.
    ''' </summary>
    Property StopInfo() As TypeStopInfo

    Property NextStep() As Integer

    Property VBARule() As String

    Property StopAlwaysActive() As Boolean
    Property SimBasedTesting() As Boolean
    Property Saved() As Boolean
End Interface
