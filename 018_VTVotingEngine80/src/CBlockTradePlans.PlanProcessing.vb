' Runs the steps of a trade plan over the bars held in a CTradePlanData object. Each step looks
' for the first of its conditions to fire, fills that condition's orders, and then moves on
' through a recursive call. ProcessConditions compares the earliest stop or VBA signal from
' TestVirtualConditions with the earliest order trigger from TestOrderConditions, and the earlier
' bar wins. ProcessOrders then fills each order through ProcessOrder, keeping one
' CTradePlanPosition per leg ID in colPositions and caching option contracts per leg in
' colOptionData. All state passes through CTradePlanData fields, so the record indexes nRec,
' nStartRec, nSigRec and nEndRec must be set before ProcessPlan is called. When the plan stops
' with an open order that has no exit, the remaining legs are closed at the end bar and trade
' statistics are computed.
Imports System.Collections.Generic
Imports System
Imports System.Runtime.Serialization
Imports VTBase80
Imports VTUtility80
Imports VTReportingEngine80

Partial Public Class CBlockTradePlans
	Inherits CStrategyBlockBase
	Implements ISerializable

	Private Const INITIAL_TPORDER_SIZE As Integer = 10

	''' <summary>
	''' Handles the plan's current step. If the step triggers, the start bar moves up to the trigger
	''' bar, the start bar is still within nEndRec and the plan is not completed, the method calls
	''' itself. One call can therefore walk several steps. bPlot decides whether each step is drawn
	''' on oSystemPlot.
	''' </summary>
	Friend Sub ProcessPlan(ByVal oData As CTradePlanData, ByVal bPlot As Boolean, ByVal oSystemPlot As CSystemPlotBase,
		ByVal oDisplaySettings As INSDisplaySettings)
		'if we already finished processing a plan for this order, just return without doing any processing
		'This check is necessary for recursive calls to the plan when confirmation periodicity is used
		If oData.oTradePlan.Steps.Count = 0 Then Exit Sub
		If oData.oTradePlan.Completed Then Exit Sub
		'Set the current step of the plan
		oData.oCurrentStep = oData.oTradePlan.Steps(oData.oTradePlan.CurrentStep)
		If Not oData.oCurrentStep.Started Then
			' StartDate is written only the first time a step is entered. A re-entry of the same
			' step from a later start bar keeps the original date.
			oData.oCurrentStep.StartDate = oData.oDP.Date(oData.nStartRec)
			oData.oCurrentStep.Started = True
		End If
		'Calculate the entry price for the whole position and all the positions opened and closed in the previous steps so long position sizing lookback bars will work
		COrders.CalcEntryExitPriceForWholePosition(oData.oStrategyOrder, oData.fEntryValue, 0)
		' This snapshot of the legs is handed to the stop tests in TestVirtualConditions, so it
		' reflects the fills made before this step.
		oData.aoPositions = GetPositionInfo(oData)
		Dim bTriggered As Boolean = ProcessConditions(oData)
		'Re-calculate the entry position to include the correct size entry order
		If oData.oTradePlan.CurrentStep = 0 Then COrders.CalcEntryExitPriceForWholePosition(oData.oStrategyOrder, oData.fEntryValue, 0)
		If bTriggered Then
			oData.nPrevStep = oData.oTradePlan.CurrentStep
			oData.oCurrentStep.Completed = True
			oData.oCurrentStep.CompletedDate = oData.oDP.Date(oData.nRec)
			' A NextStep of 0 completes the plan. Only a jump to a higher step index moves
			' CurrentStep. With -1, or any value not above the current step, the recursive call
			' tests the same step again from the new start bar. For example, from step 1 a
			' NextStep of 3 moves to step 3, and a NextStep of 1 stays on step 1.
			oData.oTradePlan.Completed = oData.nNextStep = 0
			'if the next step is -1, the plan will remain on the current step
			If Not oData.oTradePlan.Completed And oData.nNextStep > oData.oTradePlan.CurrentStep Then
				oData.oTradePlan.PreviousStep = oData.oTradePlan.CurrentStep
				oData.oTradePlan.CurrentStep = oData.nNextStep
			End If
			'this will prevent recursive calls in confirmation periodicity to plot the same step twice in a row
			If bPlot Then PlotTradeStep(oData, oSystemPlot, oDisplaySettings)
			' The next step scans, and takes its StartDate, from the bar where this step
			' completed.
			oData.nStartRec = oData.nRec
		End If

		' The plan ends here when nothing fired in the rest of the data, or when the start bar has
		' run past nEndRec.
		If Not bTriggered Or oData.nStartRec > oData.nEndRec Then
			If bPlot Then PlotTradeStep(oData, oSystemPlot, oDisplaySettings)

			If oData.oStrategyOrder.sSource IsNot Nothing Then
				' An exit counts as missing when either its bar or its value is not positive. Code
				' 496 is used only when no condition left a final exit code. In that case the
				' message has no pending suffix, while any other code is labeled as a pending
				' order.
				If oData.oStrategyOrder.nExitRec <= 0 Or oData.oStrategyOrder.fExitValue <= 0 Then
					'Plan did not end with exit condition, therefore, exit order is not filled, exiting now at end of loop.
					If oData.nFinalExitCode = 0 Then
						oData.nFinalExitCode = 496
						oData.nFinalExitRec = oData.nEndRec
					End If
					' A missing exit is forced to the close of the last bar.
					oData.oStrategyOrder.nExitRec = oData.nEndRec
					oData.oStrategyOrder.fExitValue = oData.oDP.Close(oData.nEndRec)
					Dim sMsg As String
					If oData.nFinalExitCode <> 496 Then
						sMsg = SigExitName(oData.nFinalExitCode) & TL(" - Order Pending")
					Else
						sMsg = SigExitName(oData.nFinalExitCode)
					End If
					For Each oPosition As CTradePlanPosition In oData.colPositions.Values
						Dim fPrice As Single = GetPositionValue(oPosition, oData.oDP, oData.nEndRec, oData.colOptionData)
						' Each leg is flattened by an order for the negative of its closable
						' quantity at the leg's own end-bar value. For example, a leg holding 100
						' gets -100, and a short leg of -50 gets +50.
						AppendOrder(oData.oStrategyOrder, oPosition, -oPosition.fClosableQuantity, fPrice, oData.oStrategyOrder.nExitRec,
							oData.oDP.Date(oData.oStrategyOrder.nExitRec), oData.oOTDP.ArrTBO(oData.oStrategyOrder.nExitRec), oData.oTradePlan.CurrentStep, oPosition.nLegID,
							sMsg, oData.tCommissions, False, oData.oDP.Close(oData.oStrategyOrder.nExitRec), oData.nNumPlanOrders)
					Next
				End If
				For Each oPosition As CTradePlanPosition In oData.colPositions.Values
					' The holding length passed is the TBO difference between the exit bar and the
					' position's last filled order, the bar of its entry value fLastOrderPrice; a leg
					' with no fill yet (nLastOrderRec -1) keeps the step's start bar.
					Dim nEntryRec As Integer = If(oPosition.nLastOrderRec < 0, oData.nStartRec, oPosition.nLastOrderRec)
					' For statistics, the entry price is the leg's last fill price and the exit
					' value is the leg's value at nEndRec from GetPositionValue.
					CalculateTradeStats(oPosition, nEntryRec, oData.oStrategyOrder.nExitRec, oPosition.fLastOrderPrice,
						GetPositionValue(oPosition, oData.oDP, oData.nEndRec, oData.colOptionData), oData.oOTDP.ArrTBO, oData.oDP.ProfitData,
						oData.tCommissions, oData.oOTDP.ArrTBO(oData.oStrategyOrder.nExitRec) - oData.oOTDP.ArrTBO(nEntryRec), oData.nNumBarsPerYear)
				Next
			ElseIf oData.bCancelledEntry Then
				' For a cancelled entry, the final exit, entry and exit bars are all pinned to
				' nTimeoutRec.
				oData.nFinalExitRec = oData.nTimeoutRec
				oData.oStrategyOrder.nEntryRec = oData.nTimeoutRec
				oData.oStrategyOrder.nExitRec = oData.nTimeoutRec
			Else
				' An order with no source that was not cancelled never opened, so all three bars
				' are set to the end bar.
				oData.nFinalExitRec = oData.nEndRec
				oData.oStrategyOrder.nEntryRec = oData.nEndRec
				oData.oStrategyOrder.nExitRec = oData.nEndRec
			End If
			' Completed is cleared whenever the plan ends in this branch, including the
			' exit-at-end case.
			oData.oTradePlan.Completed = False
		ElseIf Not oData.oTradePlan.Completed Then
			'Recursive call to process the next trade plan step
			ProcessPlan(oData, bPlot, oSystemPlot, oDisplaySettings)
		End If
	End Sub

	''' <summary>
	''' Prices a leg at bar nRec. Option legs, which are the ones with oSymbolX set, use the cached
	''' contract's historical close. Plain legs use the bar close, and pair legs use the matching
	''' pair close looked up by the bar's date.
	''' </summary>
	Private Function GetPositionValue(ByVal oPosition As CTradePlanPosition, ByVal oDP As CNSDPBase, ByVal nRec As Integer,
		ByVal colOptionData As SortedList(Of Integer, IOptionContract)) As Single
		If oPosition.oSymbolX IsNot Nothing Then
			Dim oOption As IOptionContract
			' The SortedList indexer throws KeyNotFoundException if ProcessOrders did not cache a
			' contract for this leg.
			oOption = colOptionData(oPosition.nLegID)
			Return oOption.HistClose(oDP, nRec)
		ElseIf oPosition.nOrderClass = IOrder.enuOrderClass.enuOrderClass_NONE Then
			Return oDP.Close(nRec)
		ElseIf oPosition.nOrderClass = IOrder.enuOrderClass.enuOrderClass_PAIR_LEG1 Then
			Return oDP.PairPrice1(enuPrice.PriceClose, oDP.Date(nRec))
		ElseIf oPosition.nOrderClass = IOrder.enuOrderClass.enuOrderClass_PAIR_LEG2 Then
			Return oDP.PairPrice2(enuPrice.PriceClose, oDP.Date(nRec))
		End If
	End Function

	''' <summary>
	''' Sums, over all legs, the quantity change made in step nStep times the leg's last fill price,
	''' then takes the absolute value of the total. Step 0 uses the full remaining quantity.
	''' Example: a leg with 100 left after step 0 and 60 after step 1 at price 10 gives
	''' |(60-100)*10| = 400 for step 1. Long and short legs offset each other before the absolute
	''' value is taken.
	''' </summary>
	Private Function GetPositionValueOfLastFilledOrder(ByVal colPositions As SortedList(Of Integer, CTradePlanPosition), ByVal oOrder As COrderStrategy, ByVal nStep As Integer) As Double
		Dim dPositionValue As Double = 0
		Dim afRemainingQuantity As Single()() = Nothing
		' afRemainingQuantity is indexed by step first and leg ID second, so leg IDs must be valid
		' indexes into each row.
		COrders.GetClosableQuantityForEachLegPerStep(oOrder.aoOrderTradePlan, afRemainingQuantity)
		Dim nLegID As Integer
		For Each oPosition As CTradePlanPosition In colPositions.Values
			nLegID = oPosition.nLegID
			If nStep = 0 Then
				dPositionValue += afRemainingQuantity(nStep)(nLegID) * oPosition.fLastOrderPrice
			Else
				dPositionValue += (afRemainingQuantity(nStep)(nLegID) - afRemainingQuantity(nStep - 1)(nLegID)) * oPosition.fLastOrderPrice
			End If
		Next
		Return System.Math.Abs(dPositionValue)
	End Function

	''' <summary>
	''' Picks at most one winning condition for the current step, fills its orders and returns True
	''' only when all of them were filled. On a True return, nNextStep, nRec and the final exit
	''' fields are left set for ProcessPlan.
	''' </summary>
	Private Function ProcessConditions(ByVal oData As CTradePlanData) As Boolean
		oData.oCurrentCondition = Nothing
		' Assigning Nothing to these numeric fields sets them to 0 in VB.
		oData.nVirtualExecutedRec = Nothing
		oData.nVirtualExitCode = Nothing
		oData.nFinalExitRec = Nothing
		oData.nFinalExitCode = Nothing
		' This loop only ever sets bAnyOpenPosition to True and never clears it. Once any leg is
		' open, the flag stays set for later steps.
		For Each oPosition As CTradePlanPosition In oData.colPositions.Values
			If System.Math.Abs(oPosition.fClosableQuantity) > 0 Then
				oData.bAnyOpenPosition = True
				Exit For
			End If
		Next
		Dim oVirtualCondition As ITradeCondition = TestVirtualConditions(oData)
		Dim oOrderCondition As ITradeCondition = TestOrderConditions(oData)
		' When both kinds fire, the earlier bar wins. On the same bar, with both price levels
		' positive, the level nearer the bar's open wins. Example: open 100, virtual level 98 and
		' order level 101 give differences 2 and 1, so the order wins. Equal differences, or a
		' same-bar case without levels, also go to the order.
		If oVirtualCondition IsNot Nothing And oOrderCondition IsNot Nothing Then
			If oData.nVirtualExecutedRec = oData.nOrderExecutedRec And oData.dCurrentVirtualLevel > 0 And oData.dCurrentOrderLevel > 0 Then
				Dim fOpenPrice As Double = oData.oDP.Open(oData.nVirtualExecutedRec), fVirtualDiff As Double = System.Math.Abs(oData.dCurrentVirtualLevel - fOpenPrice)
				If fVirtualDiff < System.Math.Abs(oData.dCurrentOrderLevel - fOpenPrice) Then
					oOrderCondition = Nothing
				Else
					oVirtualCondition = Nothing
				End If
			ElseIf oData.nVirtualExecutedRec < oData.nOrderExecutedRec Then
				oOrderCondition = Nothing
			Else
				oVirtualCondition = Nothing
			End If
		End If
		' A virtual winner moves nRec to its firing bar and passes its level on as
		' dMarketStopPrice, which SetOrderStopPrice writes into the orders.
		If oVirtualCondition IsNot Nothing Then
			oData.oCurrentCondition = oVirtualCondition
			oData.dMarketStopPrice = oData.dCurrentVirtualLevel
			oData.nFinalExitRec = oData.nVirtualExecutedRec
			oData.nFinalExitCode = oData.nVirtualExitCode
			oData.nRec = oData.nVirtualExecutedRec
			oData.nPlotEndRec = oData.nVirtualExecutedRec
		ElseIf oOrderCondition IsNot Nothing Then
			'save point in time to start calculating stops
			oData.oCurrentCondition = oOrderCondition
			' An order winner rescans from the step's start bar in ProcessOrders. Its trigger bar
			' is copied into nVirtualExecutedRec for plotting and for the stop branch below.
			oData.nRec = oData.nStartRec
			oData.nVirtualExecutedRec = oData.nOrderExecutedRec
			oData.nPlotEndRec = oData.nVirtualExecutedRec
		Else
			' With no winner, the step is plotted through to the end bar.
			oData.nPlotEndRec = oData.nEndRec
		End If
		If oData.oCurrentCondition IsNot Nothing Then
			If oData.oCurrentCondition.ConditionType = ITradeCondition.enuConditionType.enuConditionType_VIRTUAL AndAlso oData.oCurrentCondition.VirtualType = ITradeCondition.enuVirtualType.VirtualType_Stop Then
				' A stop that fires before any plan orders exist clears the exit code. ProcessPlan
				' then records code 496 when it closes the legs.
				If oData.oStrategyOrder.aoOrderTradePlan Is Nothing OrElse oData.oStrategyOrder.aoOrderTradePlan.Length <= 0 Then
					oData.nFinalExitCode = 0
				End If
			End If
			If oData.oCurrentCondition.ConditionType = ITradeCondition.enuConditionType.enuConditionType_VIRTUAL OrElse oData.oCurrentCondition.ConditionType = ITradeCondition.enuConditionType.enuConditionType_STOP Then
				If oData.oCurrentCondition.VirtualType = ITradeCondition.enuVirtualType.VirtualType_Stop Then
					' Stop and VBA conditions are labeled here. Order conditions get their label
					' inside ProcessOrders.
					oData.sCondition = CType(oData.oCurrentCondition.Stop, CPlottableBase).ShortName
				ElseIf oData.oCurrentCondition.VirtualType = ITradeCondition.enuVirtualType.VirtualType_StrategyVBA Then
					oData.sCondition = "VBA"
				End If
			End If
			ProcessOrders(oData)
			If oData.oCurrentCondition.Satisfied Then 'Move to the next step
				oData.nNextStep = oData.oCurrentCondition.NextStep
				' Ending the plan from a condition when the strategy order has no source cancels
				' the whole entry at the current bar.
				If oData.nNextStep = 0 And oData.oStrategyOrder.sSource Is Nothing Then 'cancel the entire entry order
					oData.oStrategyOrder.nEntryRec = oData.nRec
					oData.bCancelledEntry = True
				ElseIf oData.oCurrentCondition.ConditionType = ITradeCondition.enuConditionType.enuConditionType_STOP Then
					'Loss Stop was executed at the bar it was executed but not as close to the beginning of the bar as possible.
					oData.nRec = oData.nVirtualExecutedRec
					If oData.nNextStep = 0 Then oData.oStrategyOrder.nExitRec = oData.nVirtualExecutedRec
				End If
				Return True
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' Tests every STOP and VIRTUAL condition of the step and returns the one that fires earliest,
	''' or Nothing. Its bar, exit code and level are stored in oData. The stop names, levels and
	''' active flags for display are written to oStrategyOrder as it goes.
	''' </summary>
	Private Function TestVirtualConditions(ByVal oData As CTradePlanData) As ITradeCondition
		Dim nExecutionRecOK As Integer, nStopCodeOK As Integer, dStop As Double, dOpen As Double, fDiff As Double
		Dim fStopLevel As Double, fEntryPrice As Single, fStopValue As Single, bSatisfied As Boolean, bIsPlaceOK As Boolean, bLongSideOK As Boolean
		Dim abVirtualStopSigs As Boolean(), bPreviouslySatisfied As Boolean
		'Skip the first moment of the entry signal so do not consider any virtual price targets
		Dim nFirstRec As Integer = oData.nRec
		' On the signal bar itself, price targets are not tested; scanning starts one bar later.
		If nFirstRec = oData.nSigRec Then nFirstRec = nFirstRec + 1
		'if we are optimizing, the virtual conditions need to be executed, not just tested (unlike pop-up showrec)
		'This will also update the stops UI
		ReDim oData.oStrategyOrder.asStops(oData.oCurrentStep.Conditions.Count)
		ReDim oData.oStrategyOrder.afStopLevels(oData.oCurrentStep.Conditions.Count)
		ReDim oData.oStrategyOrder.abStopActive(oData.oCurrentStep.Conditions.Count)
		'find the earliest conditon that needs to be satisfied to start looking for the next condition
		nExecutionRecOK = oData.nEndRec
		Dim oCondition As ITradeCondition, oNewCondition As ITradeCondition, nRec As Integer, i As Integer
		Dim nSatisfiedCondition As Integer

		For i = 0 To oData.oCurrentStep.Conditions.Count - 1
			oCondition = oData.oCurrentStep.Conditions(i)
			nRec = nExecutionRecOK
			bPreviouslySatisfied = False
			bIsPlaceOK = False
			dStop = 0
			fStopLevel = 0
			If oCondition.ConditionType = ITradeCondition.enuConditionType.enuConditionType_STOP Or oCondition.ConditionType = ITradeCondition.enuConditionType.enuConditionType_VIRTUAL Then
				If oCondition.VirtualType = ITradeCondition.enuVirtualType.VirtualType_Stop Then
					If oCondition.Stop.PositionBased Then
						fEntryPrice = oData.fEntryValue
					ElseIf oData.colPositions.ContainsKey(oData.nUnderlyerLegID) Then
						fEntryPrice = oData.colPositions(oData.nUnderlyerLegID).fLastOrderPrice
					End If
					bSatisfied = oCondition.TestStop(oData.oDP, goIndiLib, oData.oTradePlan.LongSide, nFirstRec, fEntryPrice, oData.anLongScore,
						oData.anShortScore, oData.aoPositions, nRec, dStop, fStopLevel, bPreviouslySatisfied, fStopValue, nStopCodeOK, bLongSideOK)
				ElseIf oCondition.VirtualType = ITradeCondition.enuVirtualType.VirtualType_StrategyVBA Then
					abVirtualStopSigs = oCondition.TestVBA_Strategy(oData.sStrategyName, oData.sUniqueID &
						IIf(oData.oTradePlan.LongSide, "_LongPlan", "_ShortPlan"), oData.oDP, goIndiLib, oData.oTradePlan.CurrentStep, i, oData.anLongScore, oData.anShortScore)
					' VBA conditions fire on the first true signal from nFirstRec through nEndRec
					' and report exit code 320.
					For rec As Integer = nFirstRec To oData.nEndRec
						bSatisfied = abVirtualStopSigs(rec)
						If bSatisfied Then
							nRec = rec
							nStopCodeOK = 320
							Exit For
						End If
					Next
				End If
				If bSatisfied Then
					' A condition replaces the current pick only if it fires no later. With a stop
					' price on the same bar, it must also be nearer the open. Example: open 50,
					' current level 48 and new stop 49.5 give 0.5 < 2, so it is placed. Without a
					' stop price, it needs an earlier bar or no current level.
					If nRec <= nExecutionRecOK Then
						If dStop > 0 Then
							If nRec = nExecutionRecOK And oData.dCurrentVirtualLevel > 0 Then
								dOpen = oData.oDP.Open(nRec)
								fDiff = dStop - dOpen
								bIsPlaceOK = System.Math.Abs(fDiff) < System.Math.Abs(oData.dCurrentVirtualLevel - dOpen)
							Else
								bIsPlaceOK = True
							End If
						Else
							bIsPlaceOK = oData.dCurrentVirtualLevel = 0 Or nRec < nExecutionRecOK
						End If
					End If
					If bIsPlaceOK Then
						oNewCondition = oCondition
						nExecutionRecOK = nRec

						'store info needed for last bar activation
						oData.nVirtualExecutedRec = nExecutionRecOK
						oData.nVirtualExitCode = nStopCodeOK
						If oCondition.VirtualType = ITradeCondition.enuVirtualType.VirtualType_StrategyVBA Then
							' VBA signals carry no price level, so the level is reset to 0 and the
							' stop flags keep their previous values.
							oData.dCurrentVirtualLevel = 0
						Else
							oData.dCurrentVirtualLevel = dStop
							oData.bLossStop = oCondition.Stop.StopLossType
							oData.bPositionStop = oCondition.Stop.PositionBased
							oData.bDirection = bLongSideOK
						End If
					End If
				End If
				' Every STOP or VIRTUAL condition takes the next display slot, whether it fired or
				' not. nSatisfiedCondition therefore counts conditions of those types.
				oData.oStrategyOrder.asStops(nSatisfiedCondition) = oCondition.StopInfo.sName
				oData.oStrategyOrder.afStopLevels(nSatisfiedCondition) = CSng(fStopLevel)
				oData.oStrategyOrder.abStopActive(nSatisfiedCondition) = bPreviouslySatisfied
				nSatisfiedCondition = nSatisfiedCondition + 1
			End If
		Next
		' The slot arrays are trimmed to the used count only when no condition was picked.
		' Otherwise, or when none were of these types, they become zero-length arrays.
		If oNewCondition Is Nothing And nSatisfiedCondition > 0 Then
			ReDim Preserve oData.oStrategyOrder.asStops(nSatisfiedCondition - 1)
			ReDim Preserve oData.oStrategyOrder.abStopActive(nSatisfiedCondition - 1)
			ReDim Preserve oData.oStrategyOrder.afStopLevels(nSatisfiedCondition - 1)
		Else
			ReDim oData.oStrategyOrder.asStops(-1)
			ReDim oData.oStrategyOrder.abStopActive(-1)
			ReDim oData.oStrategyOrder.afStopLevels(-1)
		End If
		Return oNewCondition
	End Function

	''' <summary>
	''' Scans each ORDER condition bar by bar, starting no earlier than the signal bar and ending at
	''' the earliest trigger found so far. The condition with the earliest ready order is returned.
	''' Because the comparison is &gt;=, a later condition in the list that is ready on the same bar
	''' replaces an earlier one.
	''' </summary>
	Private Function TestOrderConditions(ByVal oData As CTradePlanData) As ITradeCondition
		Dim nLegID As Integer, oNewOrderCondition As ITradeCondition, oOrder As ITradePlanOrder, bIsOrderOK As Boolean, i As Integer, nRec As Integer
		Dim fPositionAtEntry As Single, nStartConditionRec As Integer, dDay As Double, oOption As IOptionContract, nPreviousOrderRec As Integer

		nStartConditionRec = oData.nRec
		If nStartConditionRec < oData.nSigRec Then nStartConditionRec = oData.nSigRec
		oData.nOrderExecutedRec = oData.nEndRec
		Dim oCondition As ITradeCondition

		For i = 0 To oData.oCurrentStep.Conditions.Count - 1
			oCondition = oData.oCurrentStep.Conditions(i)
			If oCondition.ConditionType = ITradeCondition.enuConditionType.enuConditionType_ORDER Then
				nPreviousOrderRec = nStartConditionRec
				For nRec = nPreviousOrderRec To oData.nOrderExecutedRec
					For Each oOrder In oCondition.Orders()
						'we should not check the time limit if the signal is not active
						bIsOrderOK = oOrder.TimeLimit > 0 AndAlso oData.oOTDP.TBO(nRec) - oData.oOTDP.TBO(nStartConditionRec) + 1 > oOrder.TimeLimit
						If Not bIsOrderOK Then
							nLegID = oOrder.LegID
							If oData.colPositions.ContainsKey(nLegID) Then
								fPositionAtEntry = oData.colPositions(nLegID).fLastOrderPrice
							Else
								fPositionAtEntry = 0
							End If
							If oOrder.OrderClass = IOrder.enuOrderClass.enuOrderClass_OPTION_STRATEGY_LEG OrElse oOrder.OrderClass = IOrder.enuOrderClass.enuOrderClass_OPTION_LEG Then
								' The option contract is built as of the condition's start bar. If
								' it cannot be built, the whole order test gives up with Nothing.
								oOption = CreateOptionContractInOrder(oOrder, oData.oDP, nStartConditionRec)
								If oOption Is Nothing Then
									Return Nothing
								End If
							End If
							bIsOrderOK = IsOrderReady(oOrder, oData.oDP, oOption, oData.nSigRec, nStartConditionRec, nRec, oData.bAnyOpenPosition, fPositionAtEntry, dDay)
						Else
							' An expired order stops the scan. The entry counts as cancelled only
							' when no plan orders have executed yet, and the expiry bar is kept
							' for ProcessPlan.
							oData.bCancelledEntry = oData.nNumPlanOrders = 0
							oData.nTimeoutRec = nRec
							Return Nothing
						End If
						If bIsOrderOK Then
							'if multiple orders in the same condition will execute at the same bar, we should first process the one found first
							If oData.nOrderExecutedRec >= nRec Then
								oData.nOrderExecutedRec = nRec
								oNewOrderCondition = oCondition
							End If
						End If
					Next
					'if we found an order to be executed at nRec and no other order at a later date to execute, there is no reason to look further
					If nRec >= oData.nOrderExecutedRec Then Exit For
				Next
			End If
		Next
		Return oNewOrderCondition
	End Function

	''' <summary>
	''' For VIRTUAL conditions, writes the stop price into the order's offsets. A stop entry on an
	''' option leg is converted to an option value first and is changed only if CalculateOptionValue
	''' succeeds. For ORDER conditions, a stop entry offset is reset to 0.
	''' </summary>
	Private Sub SetOrderStopPrice(ByVal oOrderCondition As ITradeCondition, ByVal oOrder As ITradePlanOrder, ByVal oOption As IOptionContract,
		ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal dStopPrice As Double)
		Dim fOrderOffset As Single
		'Set the order price limit for a triggered order condition if the order changes with the virtual stop price.
		If oOrderCondition.ConditionType = ITradeCondition.enuConditionType.enuConditionType_VIRTUAL Then
			'Set the stop entry price if active
			If oOrder.OrderType = IOrder.enuOrderType.enuOrderType_STOPENTRY And dStopPrice <> 0 Then
				'Calculate the underlying price if this is an option order
				If oOrder.OrderClass = IOrder.enuOrderClass.enuOrderClass_OPTION_LEG OrElse
						oOrder.OrderClass = IOrder.enuOrderClass.enuOrderClass_OPTION_STRATEGY_LEG Then
					Dim oContractData As IOption = oOption.Contract
					If CalculateOptionValue(oContractData.Call, dStopPrice, oContractData.StrikePrice, oOption.HistInterest(oDP, nRec), oOption.HistIV(oDP, nRec), oDP.Date(nRec), oContractData.ExpirationDate, fOrderOffset) Then
						oOrder.StopOffset = fOrderOffset
					End If
					oContractData = Nothing
				Else
					oOrder.StopOffset = dStopPrice
				End If
			End If
			' This block runs after the stop entry block. An adjustable stop order with dollar
			' units therefore ends up with StopOffset equal to dStopPrice, even for option legs.
			If COrderUtils.IsAdjustable(oOrder.OrderType) Then
				If COrderUtils.IsLimitOrder(oOrder.OrderType) Then
					If oOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.OffsetUnit_Dollars Then oOrder.LimitOffset = dStopPrice
				End If
				If COrderUtils.IsStopOrder(oOrder.OrderType) Then
					If oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.OffsetUnit_Dollars Then oOrder.StopOffset = dStopPrice
				End If
			End If
		ElseIf oOrderCondition.ConditionType = ITradeCondition.enuConditionType.enuConditionType_ORDER Then
			If oOrder.OrderType = IOrder.enuOrderType.enuOrderType_STOPENTRY Then oOrder.StopOffset = 0
		End If
	End Sub

	''' <summary>
	''' Builds one CPositionInfo per leg in leg-ID order, as the SortedList sorts by key. It returns
	''' Nothing when there are no legs.
	''' </summary>
	Private Function GetPositionInfo(ByVal oData As CTradePlanData) As CPositionInfo()
		If oData.colPositions.Count > 0 Then
			Dim i As Integer, oPosition As CTradePlanPosition
			Dim aoPositionInfo(oData.colPositions.Count - 1) As CPositionInfo
			For i = 0 To oData.colPositions.Count - 1
				oPosition = oData.colPositions.Values(i)
				aoPositionInfo(i) = CreatePositionInfo(oPosition, oData)
			Next
			Return aoPositionInfo
		End If
	End Function

	''' <summary>
	''' Option legs get a market-periodicity data provider and the cached contract. Every other leg,
	''' pair legs included, is described with the main data provider's symbol.
	''' </summary>
	Private Shared Function CreatePositionInfo(ByVal oTPPosition As CTradePlanPosition, ByVal oData As CTradePlanData) As CPositionInfo
		Dim oResult As CPositionInfo
		If oTPPosition.oSymbolX IsNot Nothing Then
			oResult = New CPositionInfo(oData.oDP.GetDP(enuDPConfirmation.enuUseMarketPeriodicity, enuPeriodicity.PERIOD_NONE, 1), True)
			oResult.Contract = oData.colOptionData(oTPPosition.nLegID).Contract
			oResult.Symbol = oTPPosition.oSymbolX.sSymbol
			oResult.Country = oTPPosition.oSymbolX.sCountry
			oResult.Exchange = oTPPosition.oSymbolX.sExchange
			oResult.SymbolType = enuSymbolType.enuSymbolTypeOption
		Else
			oResult = New CPositionInfo(Nothing, True)
			oResult.Symbol = oData.oDP.Symbol
			oResult.Country = oData.oDP.Country
			oResult.Exchange = oData.oDP.Exchange
			oResult.SymbolType = oData.oDP.SymbolType
		End If
		oResult.EntryPrice = oTPPosition.fLastOrderPrice
		oResult.Quantity = oTPPosition.fClosableQuantity
		oResult.StockPriceAtEntry = oTPPosition.fUnderlyerAtEntry
		Return oResult
	End Function

	''' <summary>
	''' For each order of the winning condition, finds or creates its option contract and position,
	''' then steps through the bars from nRec to nEndRec until the order fills. The condition is
	''' Satisfied only if every order filled.
	''' </summary>
	Private Sub ProcessOrders(ByVal oData As CTradePlanData)
		Dim nLastExecutedRec As Integer, nExecutedRec As Integer, bOK As Boolean, oOrder As ITradePlanOrder = Nothing, oOption As IOptionContract, i As Integer, oPosition As CTradePlanPosition

		'the last executed rec will hold the latest A date if more than one buy order can be bought on the same date
		nLastExecutedRec = oData.nRec
		bOK = True
		For Each oOrder In oData.oCurrentCondition.Orders
			'if the entry order is an option, calculate for each option contract and put the option contract in collection for future calculations
			If oOrder.OrderClass <> IOrder.enuOrderClass.enuOrderClass_NONE Then
				If oData.colOptionData.ContainsKey(oOrder.LegID) Then
					oOption = oData.colOptionData(oOrder.LegID)
				Else
					' Contracts are built as of the step's start bar and cached per leg, so later
					' pricing in GetPositionValue reuses the same contract. A failed build is not
					' cached.
					oOption = CreateOptionContractInOrder(oOrder, oData.oDP, oData.nStartRec)
					If oOption IsNot Nothing Then oData.colOptionData.Add(oOrder.LegID, oOption)
				End If
			Else
				oOption = Nothing
			End If
			If oData.colPositions.ContainsKey(oOrder.LegID) Then
				oPosition = oData.colPositions(oOrder.LegID)
			Else
				oPosition = New CTradePlanPosition
				If oOrder.OrderClass = IOrder.enuOrderClass.enuOrderClass_NONE Then
					oPosition.sSymbol = oData.oDP.Symbol
					oPosition.sCountry = oData.oDP.Country
					oPosition.sExchange = oData.oDP.Exchange
					oPosition.nSymbolType = oData.oDP.SymbolType
				ElseIf oOrder.OrderClass = IOrder.enuOrderClass.enuOrderClass_PAIR_LEG1 Then
					oPosition.sSymbol = oData.oDP.PairDP1.Symbol
					oPosition.sCountry = oData.oDP.PairDP1.Country
					oPosition.sExchange = oData.oDP.PairDP1.Exchange
					oPosition.nSymbolType = oData.oDP.PairDP1.SymbolType
				ElseIf oOrder.OrderClass = IOrder.enuOrderClass.enuOrderClass_PAIR_LEG2 Then
					oPosition.sSymbol = oData.oDP.PairDP2.Symbol
					oPosition.sCountry = oData.oDP.PairDP2.Country
					oPosition.sExchange = oData.oDP.PairDP2.Exchange
					oPosition.nSymbolType = oData.oDP.PairDP2.SymbolType
				Else
					oPosition.sSymbol = oData.oDP.Symbol
					oPosition.sCountry = oData.oDP.Country
					oPosition.sExchange = oData.oDP.Exchange
					oPosition.nSymbolType = oData.oDP.SymbolType
					' Option legs are keyed by the contract symbol on the underlying's market.
					' They require oOption to have been created above, and their expiration bar is
					' found by date.
					oPosition.oSymbolX = New CSymbolX
					oPosition.oSymbolX.Initialize(oOption.Contract.Symbol, oData.oDP.Symbol, oData.oDP.Country, oData.oDP.Exchange,
						enuSymbolType.enuSymbolTypeOption, 1, 0, 1, enuGlobalCurrencyIndicator.enuGlobalCurrencyUSD)
					oPosition.nExpirationRec = oData.oDP.FindRecordByDate(oOption.Contract.ExpirationDate)
				End If
				oPosition.nLegID = oOrder.LegID
				' -1 marks a leg with no fill yet. ProcessPlan then measures holding length from
				' the step's start bar.
				oPosition.nLastOrderRec = -1
				oData.colPositions.Add(oOrder.LegID, oPosition)
			End If
			' Order class and profit data are refreshed on every order, so the most recent order
			' on a leg decides how it is priced.
			oPosition.nOrderClass = oOrder.OrderClass
			If oPosition.nOrderClass = IOrder.enuOrderClass.enuOrderClass_PAIR_LEG1 Then
				oPosition.oProfitData = oData.oDP.PairDP1.ProfitData
			ElseIf oPosition.nOrderClass = IOrder.enuOrderClass.enuOrderClass_PAIR_LEG2 Then
				oPosition.oProfitData = oData.oDP.PairDP2.ProfitData
			Else
				oPosition.oProfitData = oData.oDP.ProfitData
			End If

			For i = oData.nRec To oData.nEndRec
				If oData.oCurrentCondition.ConditionType = ITradeCondition.enuConditionType.enuConditionType_ORDER Then oData.sCondition = COrderUtils.OrderTypeToString(oOrder.OrderType) & " order"

				If Not oOrder.OrderFilled Then
					ProcessOrder(oData, oOrder, oOption, oPosition, oData.nRec, i, nExecutedRec)
					If nExecutedRec > nLastExecutedRec Then nLastExecutedRec = nExecutedRec
				End If

				If oOrder.OrderFilled Then Exit For
			Next
			' A single unfilled order leaves the whole condition unsatisfied.
			bOK = bOK And oOrder.OrderFilled
		Next

		oData.oCurrentCondition.Satisfied = bOK
		' nRec becomes the latest fill bar and never moves back. Example: starting at 10 with
		' fills at 12 and 15 gives 15.
		oData.nRec = nLastExecutedRec
	End Sub

	''' <summary>
	''' Prepares the order (stop price, quantity, submitted state) and, if it is ready at bar nRec,
	''' fills it as an entry or an exit. The first fill on a leg also sets that leg's entry price.
	''' </summary>
	Private Sub ProcessOrder(ByVal oData As CTradePlanData, ByVal oTPOrder As ITradePlanOrder, ByVal oOption As IOptionContract,
		ByVal oPosition As CTradePlanPosition, ByVal nStartRec As Integer, ByVal nRec As Integer, ByRef nExecutedRec As Integer)
		Dim bLossStop As Boolean, bPositionStop As Boolean
		Dim fFinalPrice As Double, dFinalDate As Date, fPositionAtEntry As Single, dPrice As Double

		SetOrderStopPrice(oData.oCurrentCondition, oTPOrder, oOption, oData.oDP, nRec, oData.dMarketStopPrice)
		If oData.oCurrentCondition IsNot Nothing AndAlso oData.oCurrentCondition.Stop IsNot Nothing Then
			bLossStop = oData.oCurrentCondition.Stop.StopLossType
			bPositionStop = oData.oCurrentCondition.Stop.PositionBased
		End If

		'Set the order quantity based on the plan initial quantity and the position size
		'Initial quantity was already correct for the level this condition is triggered from
		oTPOrder.Quantity = oData.oTradePlan.InitialQuantity * (oTPOrder.QuantityPercent / 100)
		oTPOrder.OrderEvent = IOrder.enuOrderEvent.OrderEvent_Submitted
		'Store when was order submitted/triggered
		oTPOrder.DateSubmitted = oData.oDP.Date(oData.nStartRec)
		oTPOrder.OrderSubmitted = True

		'Execute the order if the time limit has not passed
		If oData.colPositions.ContainsKey(oTPOrder.LegID) Then
			fPositionAtEntry = oData.colPositions(oTPOrder.LegID).fLastOrderPrice
		Else
			fPositionAtEntry = 0
		End If
		If IsOrderReady(oTPOrder, oData.oDP, oOption, oData.nSigRec, nStartRec, nRec, oData.bAnyOpenPosition, fPositionAtEntry, dPrice) Then
			' Buys and shorts are always entries, and so is any order on a flat leg, where the
			' quantity is within MIN_QUANTITY. Anything else reduces an open leg.
			If oTPOrder.OrderAction = IOrder.enuOrderAction.enuOrderAction_BUY OrElse oTPOrder.OrderAction = IOrder.enuOrderAction.enuOrderAction_SHRT OrElse
					Math.Abs(oPosition.fClosableQuantity) <= MIN_QUANTITY Then
				'Process a new entry
				ProcessEntry(oData, oTPOrder, oOption, oPosition, nStartRec, nRec, fPositionAtEntry, fFinalPrice, dFinalDate)
			Else
				ProcessExit(oData, oTPOrder, oOption, oPosition, nStartRec, nRec, fPositionAtEntry, fFinalPrice, dFinalDate)
			End If
			' Any error event left by ProcessEntry or ProcessExit is kept in OrderError before the
			' event is overwritten with Filled.
			oTPOrder.OrderError = oTPOrder.OrderEvent = IOrder.enuOrderEvent.OrderEvent_Error
			oTPOrder.OrderEvent = IOrder.enuOrderEvent.OrderEvent_Filled
			oTPOrder.ExecutedPrice = fFinalPrice
			oTPOrder.DateExecuted = dFinalDate
			oTPOrder.OrderFilled = True
			' Only the first fill on a leg sets its entry price and underlyer price. For option
			' legs, the fill price is converted to an underlyer price.
			If oPosition.nNumOrders = 0 Then
				oPosition.dEntryPrice = oTPOrder.ExecutedPrice
				If oOption IsNot Nothing Then
					oPosition.fUnderlyerAtEntry = ConvertToUnderlyerPrice(oPosition, oData, nRec, fFinalPrice)
				Else
					oPosition.fUnderlyerAtEntry = CSng(fFinalPrice)
				End If
			End If
			oPosition.nNumOrders += 1
			' When the order is not ready, nExecutedRec is left unchanged, which does not disturb
			' the running maximum in ProcessOrders.
			nExecutedRec = nRec
		End If
	End Sub

End Class
