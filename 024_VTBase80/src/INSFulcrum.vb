Imports System.Runtime.InteropServices
''' <summary>
''' This inherits IComparable, so every implementer must define CompareTo. Sorting fulcrums with
''' Array.Sort or List.Sort uses that ordering.
''' </summary>
<Guid("230ABA61-4335-4D1C-925C-2D061F379E11")> _
Public Interface IFulcrum
    Inherits System.IComparable

#Region "Fulcrum-Level Enumerations (used by the IFulcrum Interface)"

    ''' <summary>
    ''' This shares member names with enuFulcrumTradeRule, but the two are distinct types.
    ''' Qualify each member with its enum, and convert explicitly to move a value between
    ''' ArmedRule and TradeRule.
    ''' </summary>
    <Guid("EE18D23E-C33E-4257-8DEE-073EFE3E0308")> _
    Enum enuFulcrumArmedRule
        enuLastTradeCrossesLevel        ' Price crosses level in direction of fulcrum buy/sell
        enuBarClosesThruLevel           ' Close of Bar closes thru the fulcrum in direction of signal
    End Enum

    <Guid("4941F358-6BC2-4832-8D37-04387E9B2185")> _
    Enum enuFulcrumTradeRule
        enuLastTradeCrossesLevel        ' Fires when level cross price on tick data 
        enuBarClosesThruLevel           ' Fires when bar closes thru the fulcrum in direction of signal
    End Enum

    ''' <summary>
    ''' Implicit values are enuLong 0, enuShort 1 and enuBoth 2. Reordering changes the meaning
    ''' of any value already held as a number.
    ''' </summary>
    <Guid("C054F24F-0EE2-4528-80D1-1ABECA99E0D0")> _
    Enum enuFulcrumTradeCondition       ' Indicates the condition on which it will fire in single direction only or both
        enuLong
        enuShort
        enuBoth
    End Enum

    <Guid("04F38469-EFFE-4084-96D8-F99BD76E3FDB")> _
    Enum enuFulcrumState
        ''' <summary>
        ''' The enum starts at 1, so a State left at its default of 0 matches no member. Code
        ''' testing State must allow for 0.
        ''' </summary>
        enuActive = 1       ' Fulcrum has just become active for this period's data; can be armed/triggered
        enuArmed            ' Price has crossed the signal, but has not satisfied fire rule (e.g. opposite directioned)
        enuFired            ' Price has further crossed the signal point in the direction of the signal; TriggerOrder has been generated
        enuInTrade          ' Trade is in place in the related TradePlan
        enuExpired          ' Fulcrum has aged too many periods and trade has not fired.
    End Enum

#End Region

    Function Initialize() As IFulcrum
    Function Clone() As IFulcrum
    Sub CopyProperties(ByVal oFulcrum As IFulcrum)
    Property FulcrumID() As Integer
    Property State() As enuFulcrumState
    Property AdjustPosition As Boolean
    Property ATRPeriods As Integer
    ''' <summary>
    ''' This is typed as enuFulcrumTradeCondition, the same type as TradeCondition, not as
    ''' enuFulcrumArmedRule.
    ''' </summary>
    Property ArmedCondition As enuFulcrumTradeCondition

    Property Broker() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short

    Property Date1() As Date                ' Starting date and date of 1st price 
    Property Date2() As Date                ' Date of 2nd price
    Property DateActivated() As Date        ' The date the fulcrum was activated
    Property DateExpired() As Date          ' The date the fulcrum was expired
    Property DateLastAnalyzed() As Date     ' The date the fulcrum was analyzed
    Property Price1() As Single             ' Price at Date1
    Property Price2() As Single             ' Price at Date2
    Property TradingCushionActive As Boolean            ' trading Cushion Active ? 
    Property TradingCushion As Single                 ' The value of the fulcrum cushion 
    Property TradingCushionUnit As IOrder.enuOffsetUnit   ' % or ticks
    Property TradingUpperCushionLevel As Single     ' Resulting level
    Property TradingLowerCushionLevel As Single     ' Resultinglevel
    Property FulcrumCushionActive As Boolean            ' fulcrum Cushion Active ? 
    Property FulcrumCushion As Single                 ' The value of the fulcrum cushion 
    Property FulcrumCushionUnit As IOrder.enuOffsetUnit   ' % or ticks
    Property FulcrumUpperCushionLevel As Single     ' Resultinglevel
    Property FulcrumLevel() As Single
    Property FulcrumLowerCushionLevel As Single     ' Resulting level
    Property RespectSignalDirection As Boolean       ' Denotes if the analyze routine should consider the direction
    Property AlwaysActive As Boolean        ' If checked, the trade will never expire
    Property PeriodsActive As Integer       ' Number of periods the trade will be active
    Property PeriodsRemaining As Integer    ' Number of periods remaining before expiration
    Property AccountName As String          ' Account to be used on new trade emanating from this level

    Property InitialQuantity As Single      ' Number of shares to order
    Property TradePlan As String            ' Trade Plan to use
    Property ArmedRule As IFulcrum.enuFulcrumArmedRule      ' Rule set to apply to arming the level
    Property TradeRule As IFulcrum.enuFulcrumTradeRule      ' Rule set to apply to executing the level
    Property TradeCondition As IFulcrum.enuFulcrumTradeCondition      ' Condition to apply to executing level
    Property ReActivateCount As Integer     ' Denotes how often a fulcrum can reactivate after it has been expired.
    ''' <summary>
    ''' Active is read-only, so it cannot be set directly; its value is whatever the implementer
    ''' derives.
    ''' </summary>
    ReadOnly Property Active() As Boolean

    Property ArmWithinZone() As Boolean

End Interface

''' <summary>
''' This inherits IDisposable, so a Using block can release a manager.
''' </summary>
<Guid("DCF13B5F-C22E-46B8-A0E2-7F968A0FBB19")> _
    Public Interface IFulcrumManager
    Inherits System.IDisposable

    Function ActiveFulcrumExists(ByVal sSymbol As String, _
                                ByVal sCountry As String, _
                                ByVal sExchange As String, _
                                ByVal nSymbolType As enuSymbolType) As Boolean

    Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, _
                    ByVal dCreationDate As Date, ByVal sProfile As String)

    Sub BringEditorToFront()

    Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As INSSymbol, _
                        ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean

    ''' <summary>
    ''' The five leading parameters are ByRef, so the editor can hand back a replaced fulcrum,
    ''' template, entry type and position strings.
    ''' </summary>
    Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, _
                                 ByRef nEntryType As ITradePlan.enuEntryType, ByRef sPositionLong As String, _
                                 ByRef sPositionShort As String, ByVal sPath As String, ByVal sUniqueID As String, _
                                 ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, _
                                 ByVal bBlockReadOnly As Boolean) As Boolean

    Function InitializeFulcrum() As IFulcrum

    ''' <summary>
    ''' The order action is the return value, and fOrderCushionLevel is a second output through
    ''' ByRef.
    ''' </summary>
    Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, _
                            ByVal oDP As CNSDPBase, _
                            ByVal nActivatedRec As Integer, _
                            ByVal nCurrentRec As Integer, _
                            ByVal bStrategyBlock As Boolean, _
                            ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction

    ''' <summary>
    ''' Cushion levels are passed in rather than read from oFulcrum, so arming can be tested
    ''' against levels other than those stored on it.
    ''' </summary>
    Function Armed(ByVal oFulcrum As IFulcrum, ByVal fPrice As Single, _
                    ByVal fFulcrumLowerCushionLevel As Single, _
                    ByVal fFulcrumUpperCushionLevel As Single, _
                    ByVal bLong As Boolean) As Boolean

    Function CalculateFulcrumLevels(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, _
                                    ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean

    ''' <summary>
    ''' This Sub returns its result through ByRef oFulcrum, so the implementer may replace the
    ''' caller's reference.
    ''' </summary>
    Sub EstablishFulcrumLevels(ByVal oDP As CNSDPBase, _
                                 ByVal nRec As Integer, ByVal fPositionLong As Single, _
                                ByVal fPositionShort As Single, ByRef oFulcrum As IFulcrum)


    Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean
    Function ClearFulcrums() As Boolean
    Sub ShowFulcrumList()
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseAnyEditSession()
    Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                    ByVal nSymbolType As enuSymbolType, ByRef tStateInfo As ITradePlan.TypeTradePlanState)
    Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean
    Function UpdateGraph(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    ''' <summary>
    ''' SortedList keeps entries ordered by key and rejects a duplicate key on Add.
    ''' </summary>
    Function Fulcrums() As SortedList

End Interface

<Guid("F628A5C6-BF08-47BE-AE14-049A93D641A9")> _
Public Interface IFulcrumNotify

    ReadOnly Property Name() As String

    Sub FulcrumFired(ByVal oFulcrum As IFulcrum)
    ' Called by CAlertEngine/Watch when a fulcrum has fired. Used by IStrategyBlock objects to execute the strategy.

End Interface
