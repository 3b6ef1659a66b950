' Holds trade plan state in two field-only classes with no methods: one describes a single
' position of a plan, and the other describes the plan as a whole, keeping its positions in a
' sorted list by integer key. Every field is public and has no initializer, so objects, strings
' and arrays start as Nothing and numbers start at zero until calling code sets them.
Imports System.Collections.Generic

''' <summary>
''' One position within a plan; instances are stored as the values of CTradePlanData.colPositions.
''' </summary>
Friend Class CTradePlanPosition
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As VTBase80.enuSymbolType
    Public oSymbolX As VTBase80.CSymbolX
    Public oProfitData As VTBase80.IProfitData
    Public nLegID As Integer
    Public nOrderClass As VTBase80.IOrder.enuOrderClass
    Public fClosableQuantity As Single
    Public fPrevOrderPrice As Single 'This was introduced to fix big re-entry problem
    Public fLastOrderPrice As Single   'rev 8.1.2 this is a more robust JIC implemtation
    Public fUnderlyerAtEntry As Single
    Public nLastOrderRec As Integer
    ''' <summary>
    ''' These four arrays are declared without bounds, so they must be sized with ReDim before any
    ''' element is read or written.
    ''' </summary>
    Public afReturnNet() As Single
    Public afReturnGross() As Single
    Public afTimeWidth() As Single
    Public afAmountInvested() As Single
    Public nNumPlanExits As Integer
    Public nExpirationRec As Integer
    Public dEntryPrice As Double
    Public nNumOrders As Integer
End Class
Friend Class CTradePlanData
    'Rev 7.7 Strategy
    Public oBasePlan As VTBase80.ITradePlan
    Public oTradePlan As VTBase80.ITradePlan
    Public oCurrentStep As VTBase80.ITradeStep
    Public oCurrentCondition As VTBase80.ITradeCondition
    Public oDP As VTBase80.CNSDPBase
    Public oOTDP As VTBase80.IOTDP
    Public oStrategyOrder As VTBase80.COrderStrategy
    ''' <summary>
    ''' SortedList keeps entries ordered by key; Add with a key already present throws, while
    ''' assignment through the indexer replaces the entry.
    ''' </summary>
    Public colPositions As System.Collections.Generic.SortedList(Of Integer, CTradePlanPosition)
    Public colOptionData As SortedList(Of Integer, VTBase80.IOptionContract)
    Public tCommissions As VTBase80.TypeTradeCommissions
    Public aoPositions() As VTBase80.CPositionInfo
    Public sCondition As String
    Public bAnyOpenPosition As Boolean
    Public bCancelledEntry As Boolean
    Public bExpired As Boolean
    Public bLossStop As Boolean
    Public bPositionStop As Boolean
    Public bDirection As Boolean
    Public dCurrentVirtualLevel As Double
    Public dCurrentOrderLevel As Double
    Public dMarketStopPrice As Double
    Public sUniqueID As String
    Public sStrategyName As String
    ''' <summary>
    ''' The element type Short limits each score to the range -32768 to 32767.
    ''' </summary>
    Public anShortScore() As Short
    Public anLongScore() As Short
    Public nPrevStep As Integer
    Public nUnderlyerLegID As Integer
    Public nSigRec As Integer
    Public nVirtualExecutedRec As Integer
    Public nVirtualExitCode As Integer
    Public nOrderExecutedRec As Integer
    Public nTimeoutRec As Integer
    Public nNextStep As Integer
    Public nStartRec As Integer
    Public nEndRec As Integer
    Public nRec As Integer
    Public nPlotEndRec As Integer
    Public nNumBarsPerYear As Integer
    Public nNumPlanOrders As Integer
    Public nFinalExitRec As Integer
    Public nFinalExitCode As Integer
    Public fEntryValue As Single
End Class
