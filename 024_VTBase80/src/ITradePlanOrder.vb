' Declares one order within a trade plan: its action, type, route, time in force and quantity, its
' option contract settings, its stop and limit offsets, and its submission, fill and error state.
' ToBinary and FromBinary persist an order, Clone and CopyOrderDetails copy it, and ValidateOrder
' checks it against the step and condition position passed in.
Imports System.Runtime.InteropServices

<Guid("1FE24F33-1131-4B16-93E5-B335C7ABC570")> _
Public Interface ITradePlanOrder

    Property LegID() As Integer
    Property OrderClass() As IOrder.enuOrderClass
    ''' <summary>
    ''' OrderSubmitted, OrderFilled and OrderError are independent Booleans, so nothing in the type
    ''' stops more than one being True at once.
    ''' </summary>
    Property OrderSubmitted() As Boolean
    Property OrderFilled() As Boolean
    Property OrderError() As Boolean
    Property OrderNumber() As String
    Property OrderToken() As String
    Property OrderEvent() As IOrder.enuOrderEvent
    Property OrderAction() As IOrder.enuOrderAction
    Property OrderType() As IOrder.enuOrderType
    Property OrderRoute() As String
    Property OrderTIF() As IOrder.enuTimeInForce
    Property Quantity() As Single
    Property QuantityPercent() As Single
    Property OptionRoll() As Integer
    Property OptionExpiration() As Integer
    Property OptionITM() As Boolean
    Property OptionOffset() As IOptionable.enuMoneyOffset
    Property OptionOffsetAmount() As Single
    Property UseWeeklyOptions() As Boolean
    Property OptionContract() As IOption
    ''' <summary>
    ''' Stop and limit each carry a direction, a unit and an amount in separate properties, so any
    ''' change to one offset has to keep its three values consistent.
    ''' </summary>
    Property StopOffsetDirection() As IOrder.enuOffsetDirection
    Property StopOffsetUnit() As IOrder.enuOffsetUnit
    Property LimitOffsetDirection() As IOrder.enuOffsetDirection
    Property LimitOffsetUnit() As IOrder.enuOffsetUnit
    Property StopOffset() As Double
    Property LimitOffset() As Double
    Property ATRPeriods() As Integer

    ''' <summary>
    ''' These are non-nullable Date values; assigning Nothing stores Date.MinValue, which is what an
    ''' unset date reads as.
    ''' </summary>
    Property DateSubmitted() As Date
    Property DateExecuted() As Date
    Property SubmittedPrice() As Double
    Property SubmittedStopPrice() As Double
    Property ExecutedPrice() As Double
    Property TimeLimit() As Integer
    Property Adjusting() As Boolean
    Property AdjustedOffset() As Double
    Property TriggerAtTime() As Boolean
    Property AllorNone() As Boolean
    ''' <summary>
    ''' Trigger order at a certain time
    ''' </summary>
    Property TriggerTime() As Date

    ''' <summary>
    ''' Stop has been triggered
    ''' </summary>
    Property StopTriggered() As Boolean

    ''' <summary>
    ''' Used to determine whether an order has been set up on an unexpired contract, and therefore can't be repeated
    ''' </summary>
    Property ContractKey() As String

    ''' <summary>
    ''' Key to link orders to positions
    ''' </summary>
    Property PositionKey() As String

    ''' <summary>
    ''' FromBinary must read the same fields, in the same order and types, that ToBinary writes;
    ''' otherwise every later read from the shared stream is shifted.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As IO.BinaryReader)
    Function OrderSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, _
                          ByVal nRec As Integer, ByVal bShortHand As Boolean) As String
    Function OrderSymbol(ByVal nRec As Integer, ByVal oDP As CNSDPBase) As String
    ''' <summary>
    ''' Takes a data provider and record index, while OptionContract is a plain stored property.
    ''' </summary>
    Function GetOptionContract(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As IOption
    Function Clone() As ITradePlanOrder
    Function CompareTo(ByVal oTPOrder As ITradePlanOrder) As Integer
    Sub CopyOrderDetails(ByVal oTradePlanOrder As ITradePlanOrder)
    ''' <summary>
    ''' The order is validated against its position, given as current step, current condition and
    ''' total step count.
    ''' </summary>
    Function ValidateOrder(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean

End Interface
