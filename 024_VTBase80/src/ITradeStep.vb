' Declares one step of a plan: a list of ITradeCondition objects plus start and completion flags,
' dates and an underlyer close, together with persistence, cloning, comparison and validation.
' FromBinary and Clone take the stops SortedList and IOTUtility that ITradePlanTemplate also
' passes.
Imports System.Runtime.InteropServices

<Guid("9CE73B83-B5F6-4D5A-A57B-16E38CD454AC")> _
Public Interface ITradeStep
    ''' <summary>
    ''' Only the reference is read-only; the returned List still allows Add and Remove.
    ''' </summary>
    ReadOnly Property Conditions() As List(Of ITradeCondition)
    Property Started() As Boolean
    Property Completed() As Boolean
    Property StartDate() As Date
    Property CompletedDate() As Date
    Property UnderlyerClose() As Single
    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As IO.BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeStep
    Function CompareTo(ByVal oTradeStep As ITradeStep, ByVal bInvertVBAFormulae As Boolean) As Integer
    Sub Clean()
    Function HasFilledOrder() As Boolean
    Function HasSubmittedOrder() As Boolean
    ''' <summary>
    ''' Both indexes come back ByRef, to be read by the caller after the call.
    ''' </summary>
    Function HasOneOrderCondition(ByRef nConditionIndex As Integer, ByRef nOrderIndex As Integer) As Boolean
    Function Validate(ByVal nCurrentStep As Integer, ByVal nTotalSteps As Integer, ByVal bStarted As Boolean, ByVal bCustom As Boolean, ByVal bPaperBased As Boolean, ByVal sSymbol As String, ByVal sExchange As String, ByRef sError As String) As Boolean
End Interface
