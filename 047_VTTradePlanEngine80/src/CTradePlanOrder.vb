''' <summary>
''' An order of a trade plan's condition: what it does (action, type, the share of the plan's
''' quantity, its stop and limit offsets, time limit) and, while a plan runs, what became of it
''' (submitted, filled, its prices and dates). Its binary form holds what it does.
''' </summary>
Public Class CTradePlanOrder
    Implements ITradePlanOrder

#Region " Properties "

    Public Property LegID As Integer Implements ITradePlanOrder.LegID
    Public Property OrderClass As IOrder.enuOrderClass Implements ITradePlanOrder.OrderClass
    Public Property OrderSubmitted As Boolean Implements ITradePlanOrder.OrderSubmitted
    Public Property OrderFilled As Boolean Implements ITradePlanOrder.OrderFilled
    Public Property OrderError As Boolean Implements ITradePlanOrder.OrderError
    Public Property OrderNumber As String = "" Implements ITradePlanOrder.OrderNumber
    Public Property OrderToken As String = "" Implements ITradePlanOrder.OrderToken
    Public Property OrderEvent As IOrder.enuOrderEvent Implements ITradePlanOrder.OrderEvent
    Public Property OrderAction As IOrder.enuOrderAction Implements ITradePlanOrder.OrderAction
    Public Property OrderType As IOrder.enuOrderType Implements ITradePlanOrder.OrderType
    ''' <summary>
    ''' BinaryWriter.Write(String) throws on Nothing, so ToBinary needs a route that is not Nothing;
    ''' the "" default covers a new order that never had one set.
    ''' </summary>
    Public Property OrderRoute As String = "" Implements ITradePlanOrder.OrderRoute
    Public Property OrderTIF As IOrder.enuTimeInForce Implements ITradePlanOrder.OrderTIF
    Public Property Quantity As Single Implements ITradePlanOrder.Quantity
    ''' <summary>
    ''' A new order takes the whole quantity. OrderSummary scales the plan's quantity by this share,
    ''' and ValidateOrder rejects 0 or less.
    ''' </summary>
    Public Property QuantityPercent As Single = 100 Implements ITradePlanOrder.QuantityPercent
    Public Property OptionRoll As Integer Implements ITradePlanOrder.OptionRoll
    Public Property OptionExpiration As Integer Implements ITradePlanOrder.OptionExpiration
    Public Property OptionITM As Boolean Implements ITradePlanOrder.OptionITM
    Public Property OptionOffset As IOptionable.enuMoneyOffset Implements ITradePlanOrder.OptionOffset
    Public Property OptionOffsetAmount As Single Implements ITradePlanOrder.OptionOffsetAmount
    Public Property UseWeeklyOptions As Boolean Implements ITradePlanOrder.UseWeeklyOptions
    ''' <summary>
    ''' This contract is not part of the binary form, so CopyOrderDetails and CompareTo ignore it.
    ''' Clone copies the reference, so a clone shares the same contract object.
    ''' </summary>
    Public Property OptionContract As IOption Implements ITradePlanOrder.OptionContract
    Public Property StopOffsetDirection As IOrder.enuOffsetDirection Implements ITradePlanOrder.StopOffsetDirection
    Public Property StopOffsetUnit As IOrder.enuOffsetUnit Implements ITradePlanOrder.StopOffsetUnit
    Public Property LimitOffsetDirection As IOrder.enuOffsetDirection Implements ITradePlanOrder.LimitOffsetDirection
    Public Property LimitOffsetUnit As IOrder.enuOffsetUnit Implements ITradePlanOrder.LimitOffsetUnit
    ''' <summary>
    ''' Each offset appears in OrderSummary only when it is nonzero, so an offset of 0 looks the
    ''' same as no offset.
    ''' </summary>
    Public Property StopOffset As Double Implements ITradePlanOrder.StopOffset
    Public Property LimitOffset As Double Implements ITradePlanOrder.LimitOffset
    Public Property ATRPeriods As Integer Implements ITradePlanOrder.ATRPeriods
    Public Property DateSubmitted As Date Implements ITradePlanOrder.DateSubmitted
    Public Property DateExecuted As Date Implements ITradePlanOrder.DateExecuted
    Public Property SubmittedPrice As Double Implements ITradePlanOrder.SubmittedPrice
    Public Property SubmittedStopPrice As Double Implements ITradePlanOrder.SubmittedStopPrice
    Public Property ExecutedPrice As Double Implements ITradePlanOrder.ExecutedPrice
    Public Property TimeLimit As Integer Implements ITradePlanOrder.TimeLimit
    Public Property Adjusting As Boolean Implements ITradePlanOrder.Adjusting
    Public Property AdjustedOffset As Double Implements ITradePlanOrder.AdjustedOffset
    Public Property TriggerAtTime As Boolean Implements ITradePlanOrder.TriggerAtTime
    Public Property AllorNone As Boolean Implements ITradePlanOrder.AllorNone
    Public Property TriggerTime As Date Implements ITradePlanOrder.TriggerTime
    Public Property StopTriggered As Boolean Implements ITradePlanOrder.StopTriggered
    Public Property ContractKey As String = "" Implements ITradePlanOrder.ContractKey
    Public Property PositionKey As String = "" Implements ITradePlanOrder.PositionKey

#End Region

#Region " Binary form "

    ''' <summary>
    ''' These writes define the binary form, and FromBinary must read the same fields in the same
    ''' order with the same sizes. Adding, removing or reordering a field needs both methods
    ''' changed, or later fields are read misaligned. Run-time state such as OrderFilled, prices and
    ''' dates is never written.
    ''' </summary>
    Public Sub ToBinary(ByVal oWriter As IO.BinaryWriter) Implements ITradePlanOrder.ToBinary
        oWriter.Write(LegID)
        ' Enums go out as Int32 through CInt, matching FromBinary's ReadInt32 and CType back.
        oWriter.Write(CInt(OrderClass))
        oWriter.Write(CInt(OrderAction))
        oWriter.Write(CInt(OrderType))
        oWriter.Write(OrderRoute)
        oWriter.Write(CInt(OrderTIF))
        ' QuantityPercent and OptionOffsetAmount are Single (4 bytes), while StopOffset and
        ' LimitOffset are Double (8 bytes). Each write must keep the width its Read call expects.
        oWriter.Write(QuantityPercent)
        oWriter.Write(OptionRoll)
        oWriter.Write(OptionExpiration)
        oWriter.Write(OptionITM)
        oWriter.Write(CInt(OptionOffset))
        oWriter.Write(OptionOffsetAmount)
        oWriter.Write(UseWeeklyOptions)
        oWriter.Write(CInt(StopOffsetDirection))
        oWriter.Write(CInt(StopOffsetUnit))
        oWriter.Write(CInt(LimitOffsetDirection))
        oWriter.Write(CInt(LimitOffsetUnit))
        oWriter.Write(StopOffset)
        oWriter.Write(LimitOffset)
        oWriter.Write(ATRPeriods)
        oWriter.Write(TimeLimit)
        oWriter.Write(TriggerAtTime)
        oWriter.Write(AllorNone)
        ' Date.ToBinary packs the ticks and the DateTimeKind into one Int64.
        oWriter.Write(TriggerTime.ToBinary)
    End Sub

    ''' <summary>
    ''' Only the definition fields are assigned here. Submitted, filled and price state keep their
    ''' current values, which is how CopyOrderDetails takes over another order's definition but not
    ''' its state.
    ''' </summary>
    Public Sub FromBinary(ByVal oReader As IO.BinaryReader) Implements ITradePlanOrder.FromBinary
        LegID = oReader.ReadInt32
        ' CType does not check that the integer is a defined member, so any Int32 in the stream
        ' becomes an enum value as it stands.
        OrderClass = CType(oReader.ReadInt32, IOrder.enuOrderClass)
        OrderAction = CType(oReader.ReadInt32, IOrder.enuOrderAction)
        OrderType = CType(oReader.ReadInt32, IOrder.enuOrderType)
        OrderRoute = oReader.ReadString
        OrderTIF = CType(oReader.ReadInt32, IOrder.enuTimeInForce)
        QuantityPercent = oReader.ReadSingle
        OptionRoll = oReader.ReadInt32
        OptionExpiration = oReader.ReadInt32
        OptionITM = oReader.ReadBoolean
        OptionOffset = CType(oReader.ReadInt32, IOptionable.enuMoneyOffset)
        OptionOffsetAmount = oReader.ReadSingle
        UseWeeklyOptions = oReader.ReadBoolean
        StopOffsetDirection = CType(oReader.ReadInt32, IOrder.enuOffsetDirection)
        StopOffsetUnit = CType(oReader.ReadInt32, IOrder.enuOffsetUnit)
        LimitOffsetDirection = CType(oReader.ReadInt32, IOrder.enuOffsetDirection)
        LimitOffsetUnit = CType(oReader.ReadInt32, IOrder.enuOffsetUnit)
        StopOffset = oReader.ReadDouble
        LimitOffset = oReader.ReadDouble
        ATRPeriods = oReader.ReadInt32
        TimeLimit = oReader.ReadInt32
        TriggerAtTime = oReader.ReadBoolean
        AllorNone = oReader.ReadBoolean
        ' Date.FromBinary restores both the ticks and the Kind written by ToBinary.
        TriggerTime = Date.FromBinary(oReader.ReadInt64)
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' For example "Buy 100 MOO" (an entry of the whole quantity at the next open) or, before the
    ''' plan is in a trade, "Sell 50% SM 48.00".
    ''' </summary>
    Public Function OrderSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String Implements ITradePlanOrder.OrderSummary
        ' With a known starting quantity this gives shares. For example, 200 at 50% gives "100".
        ' Otherwise it gives the share, so 0 at 50% gives "50%". The number is formatted with CStr
        ' of a Single.
        Dim sQuantity As String = If(fInitialQuantity > 0, CStr(fInitialQuantity * QuantityPercent / 100), QuantityPercent & "%")
        Dim sSummary As String = COrderUtils.OrderActionToString(OrderAction) & " " & sQuantity & " " & COrderUtils.OrderTypeToString(OrderType)
        ' Offsets are shown as raw numbers with two decimals, whatever their offset unit is.
        If StopOffset <> 0 Then sSummary &= " " & Format(StopOffset, "0.00")
        If LimitOffset <> 0 Then sSummary &= " " & Format(LimitOffset, "0.00")
        ' The symbol is skipped in shorthand and when there is no data provider. That also avoids
        ' OrderSymbol reading oDP.Symbol on Nothing.
        If Not bShortHand AndAlso oDP IsNot Nothing Then sSummary &= " " & OrderSymbol(nRec, oDP)
        ' The fill price is added only when the plan is in a trade and this order has filled.
        If bInTrade AndAlso OrderFilled Then sSummary &= " @ " & Format(ExecutedPrice, "0.00")
        Return sSummary
    End Function

    ''' <summary>
    ''' A set option contract wins over the data provider's symbol. oDP must be set whenever
    ''' OptionContract is Nothing.
    ''' </summary>
    Public Function OrderSymbol(ByVal nRec As Integer, ByVal oDP As CNSDPBase) As String Implements ITradePlanOrder.OrderSymbol
        If OptionContract IsNot Nothing Then Return OptionContract.Symbol
        Return oDP.Symbol
    End Function

    ''' <summary>
    ''' Returns the stored contract as it is, whatever provider and record are passed.
    ''' </summary>
    Public Function GetOptionContract(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As IOption Implements ITradePlanOrder.GetOptionContract
        Return OptionContract
    End Function

    Public Function Clone() As ITradePlanOrder Implements ITradePlanOrder.Clone
        ' MemberwiseClone is shallow. The clone gets every property, state included, but shares
        ' the OptionContract object.
        Return CType(MemberwiseClone(), ITradePlanOrder)
    End Function

    ''' <summary>0 when both orders do the same (their binary forms are equal).</summary>
    Public Function CompareTo(ByVal oTPOrder As ITradePlanOrder) As Integer Implements ITradePlanOrder.CompareTo
        ' Only the fields ToBinary writes are passed on, so two orders that differ only in
        ' run-time state, such as fill or prices, compare as equal.
        Return modTradePlanEngine.CompareBinary(AddressOf ToBinary, AddressOf oTPOrder.ToBinary)
    End Function

    ''' <summary>The other order's definition (what it does) is taken over; its state is not.</summary>
    Public Sub CopyOrderDetails(ByVal oTradePlanOrder As ITradePlanOrder) Implements ITradePlanOrder.CopyOrderDetails
        ' The other order writes its binary form and this order reads it back. This only works
        ' when both use the layout of ToBinary and FromBinary above.
        Using oStream As New IO.MemoryStream(modTradePlanEngine.BinaryOf(AddressOf oTradePlanOrder.ToBinary))
            FromBinary(New IO.BinaryReader(oStream))
        End Using
    End Sub

    ''' <summary>An order needs an action, a type and a share of the quantity above 0.</summary>
    Public Function ValidateOrder(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean Implements ITradePlanOrder.ValidateOrder
        ' The checks run in order and report only the first failure. The step and condition are
        ' shown 1-based, so callers pass zero-based indices.
        If OrderAction = IOrder.enuOrderAction.enuNoAction Then
            sError = TL("Step %1, condition %2: an order has no action.", nCurrentStep + 1, nCurrentCondition + 1)
        ElseIf OrderType = IOrder.enuOrderType.enuNoOrder Then
            sError = TL("Step %1, condition %2: an order has no order type.", nCurrentStep + 1, nCurrentCondition + 1)
        ElseIf QuantityPercent <= 0 Then
            sError = TL("Step %1, condition %2: an order's quantity must be above 0%.", nCurrentStep + 1, nCurrentCondition + 1)
        Else
            Return True
        End If
        ' sError is assigned only on failure. On success it keeps whatever the caller passed in.
        Return False
    End Function

#End Region

End Class
