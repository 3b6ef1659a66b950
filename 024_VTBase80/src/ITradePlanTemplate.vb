' Declares a reusable template holding a long plan and a short plan, with a target kind and an
' options class. SetTradeInfo and FromBinary take account, instrument, periodicity, compression
' and exchange details. FromBinary and Clone also take a SortedList of stops and an IOTUtility,
' the same pair ITradeStep's FromBinary and Clone take. Validate checks against an IOrderSupport,
' while ValidateForStrategies takes none.
Imports System.Runtime.InteropServices

<Guid("ABB88951-980E-4ED5-91E2-3C5396F081DB")> _
Public Interface ITradePlanTemplate
    <Guid("413244AF-D0E3-499D-A8F7-353584BF4210")> _
    Enum enuOptionsClass
        enuBullishBearish
        enuNeutral
    End Enum
    <Guid("05EE1A00-4FD8-461B-9005-CE544CC36EC0")> _
    Enum enuTemplateTarget
        enuStocksFutures
        enuOptions
        enuSpreads
        ' The names the voting engine (018) uses for these values:
        General = enuStocksFutures
        Options = enuOptions
        Opt = enuOptions
        eTargetOption = enuOptions
        Spread = enuSpreads
        eTargetPair = enuSpreads
        ' One child plan for each leg:
        clChildPerLeg = 3
    End Enum
    Property TemplateName() As String
    Property Target() As enuTemplateTarget
    Property OptionsClass() As enuOptionsClass
    Property CopyLong() As Boolean
    Property StrategyBased() As Boolean
    Property LongPlan() As ITradePlan
    Property ShortPlan() As ITradePlan
    ''' <summary>
    ''' FromBinary has to read exactly what ToBinary writes, in the same order and types.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    Sub FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, _
                   ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String,
                   ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As IO.BinaryReader)
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlanTemplate
    Function CompareTo(ByVal oTemplate As ITradePlanTemplate) As Integer
    Sub SetTradeInfo(ByVal sAccountName As String, ByVal fInitialQuantity As Single, ByVal sSymbol As String, _
                     ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String)
    Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    Function ValidateForStrategies(ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
End Interface
