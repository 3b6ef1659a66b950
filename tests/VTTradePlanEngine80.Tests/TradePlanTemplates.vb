''' <summary>The templates the trade plan tests make (here and in the program's tests).</summary>
Public Module TradePlanTemplates

    ''' <summary>
    ''' A template sName as the manager makes it: buy at the next open (or by nEntry), then exit on the shipped
    ''' Fixed Loss stop (2 %) with a stop order at its level; the short plan is the long one turned
    ''' short. With fFirstLoss, a step between them waits for a Fixed Loss of fFirstLoss % that
    ''' places no order.
    ''' </summary>
    Public Function StopTemplate(ByVal oManager As VTBase80.ITradePlanManager, ByVal sName As String, Optional ByVal nEntry As VTBase80.IOrder.enuOrderType = VTBase80.IOrder.enuOrderType.MARKET_ON_OPEN, Optional ByVal fFirstLoss As Single = 0) As VTBase80.ITradePlanTemplate
        Dim oTemplate As VTBase80.ITradePlanTemplate = oManager.EmptyTemplate
        oTemplate.TemplateName = sName
        oTemplate.CopyLong = True
        Dim oEntry As New VTTradePlanEngine80.CTradeCondition With {.NextStep = 1}
        oEntry.Orders.Add(New VTTradePlanEngine80.CTradePlanOrder With {.OrderAction = VTBase80.IOrder.enuOrderAction.enuBuy, .OrderType = nEntry})
        Dim oExit As New VTTradePlanEngine80.CTradeCondition With {.ConditionType = VTBase80.ITradeCondition.enuConditionType.enuVirtual, .VirtualType = VTBase80.ITradeCondition.enuVirtualType.enuStop}
        oExit.StopInfo = New VTBase80.ITradeCondition.TypeStopInfo With {.sName = "Fixed Loss", .nNumParams = 1, .asParamNames = {"Distance"}, .afParamValues = {2}, .nUnit = VTBase80.enuPriceUnit.enuPriceUnitPercent}
        oExit.Orders.Add(New VTTradePlanEngine80.CTradePlanOrder With {.OrderAction = VTBase80.IOrder.enuOrderAction.enuSell, .OrderType = VTBase80.IOrder.enuOrderType.STOP_ON_MARKET})
        Dim aoConditions As New List(Of VTBase80.ITradeCondition) From {oEntry, oExit}
        If fFirstLoss > 0 Then
            Dim oFirst As New VTTradePlanEngine80.CTradeCondition With {.ConditionType = VTBase80.ITradeCondition.enuConditionType.enuVirtual, .VirtualType = VTBase80.ITradeCondition.enuVirtualType.enuStop, .NextStep = 2}
            oFirst.StopInfo = New VTBase80.ITradeCondition.TypeStopInfo With {.sName = "Fixed Loss", .nNumParams = 1, .asParamNames = {"Distance"}, .afParamValues = {fFirstLoss}, .nUnit = VTBase80.enuPriceUnit.enuPriceUnitPercent}
            aoConditions.Insert(1, oFirst)
        End If
        For Each oCondition As VTBase80.ITradeCondition In aoConditions
            Dim oStep As New VTTradePlanEngine80.CTradeStep
            oStep.Conditions.Add(oCondition)
            oTemplate.LongPlan.Steps.Add(oStep)
        Next
        oTemplate.ShortPlan = oManager.CloneTradePlan(oTemplate.LongPlan)
        oTemplate.ShortPlan.SetPlanDirection(VTBase80.IOrder.enuOrderAction.enuSellShort)
        ' The manager's copy takes the stop named from its loaded stops.
        Return oManager.CloneTemplate(oTemplate)
    End Function

End Module
