Imports VTBase80
Imports VTUtility80
Imports VTSystems80
Imports VTLanguage80.modLanguage

Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase

    ''' <summary>
    ''' Single arithmetic can leave small remainders after offsetting orders, so a quantity within
    ''' this distance of zero counts as flat.
    ''' </summary>
    Private Const MIN_QUANTITY As Single = 0.000001

#Region "Methods"
    ''' <summary>
    ''' Fills an entry order on nRec, updates the running position and records the order.
    ''' fLastOrderPrice is the prior fill and is passed to the fill calculation as the entry
    ''' reference.
    ''' </summary>
    Private Sub ProcessEntry(ByVal oData As CTradePlanData, ByVal oTPOrder As ITradePlanOrder, ByVal oOption As IOptionContract, ByVal oPosition As CTradePlanPosition, ByVal nStartRec As Integer, ByVal nRec As Integer, ByVal fLastOrderPrice As Single, ByRef dFillPrice As Double, ByRef dCurrentDate As Date)
        Dim fTotalSize As Single

        dFillPrice = GetOrderFillPrice(oTPOrder, oData.oDP, oOption, nStartRec, nRec, oPosition.nLastOrderRec, fLastOrderPrice, oPosition.fClosableQuantity, oData.bLossStop, oData.bPositionStop, oData.bDirection)
        ' The key is built from symbol, record and fill price, so two orders on the same bar at
        ' the same fill price share a key.
        oTPOrder.OrderNumber = oData.oDP.Symbol & "-" & nRec & "-" & dFillPrice 'using OrderNumber as the Key to relate Entry ITradePlan Order and the Exit used

        dCurrentDate = oData.oDP.Date(nRec)

        ' The size is signed: BuyLong and ExitShort add quantity and every other action subtracts
        ' it. fClosableQuantity is therefore positive while net long and negative while net short.
        If oTPOrder.OrderAction = IOrder.enuOrderAction.BuyLong Or oTPOrder.OrderAction = IOrder.enuOrderAction.ExitShort Then
            fTotalSize = oTPOrder.Quantity
        Else
            fTotalSize = -oTPOrder.Quantity
        End If
        If Math.Abs(oPosition.fClosableQuantity) <= MIN_QUANTITY Then
            'If its the start of entry, start from nRec. else do this later.
            oData.oStrategyOrder.sSource = oTPOrder.OrderNumber
            oData.oStrategyOrder.nEntryRec = nRec
        End If

        If Math.Abs(oPosition.fClosableQuantity) > MIN_QUANTITY Then
            ' When adding to an open position, stats are booked against the previous fill first.
            ' This has to precede the updates to fLastOrderPrice and fClosableQuantity further
            ' down, because CalculateTradeStats reads both.
            CalculateTradeStats(oPosition, oPosition.nLastOrderRec, nRec, oPosition.fLastOrderPrice, dFillPrice, oData.oOTDP.ArrTBO, oData.oDP.ProfitData, oData.tCommissions, oData.oOTDP.ArrTBO(nRec) - oData.oOTDP.ArrTBO(oPosition.nLastOrderRec), oData.nNumBarsPerYear)
        Else
            ' The opening fill becomes the trade's entry value. No stats are computed because
            ' there is no earlier fill to measure against.
            oData.oStrategyOrder.fEntryValue = dFillPrice
        End If

        oPosition.fPrevOrderPrice = oPosition.fLastOrderPrice
        oPosition.fLastOrderPrice = dFillPrice
        ' On the first order there is no previous price (0 or below), so the previous price is set
        ' to this fill rather than left at zero.
        If oPosition.fPrevOrderPrice <= 0 Then oPosition.fPrevOrderPrice = oPosition.fLastOrderPrice
        oPosition.nLastOrderRec = nRec

        oPosition.fClosableQuantity += fTotalSize
        If Math.Abs(oPosition.fClosableQuantity) <= MIN_QUANTITY Then
            'All entries for this step is completed. Update the nExitRec
            oData.oStrategyOrder.nExitRec = nRec
            oData.oStrategyOrder.fExitValue = dFillPrice
        End If


        AppendOrder(oData.oStrategyOrder, oPosition, _
                    fTotalSize, dFillPrice, nRec, dCurrentDate, _
                    oData.oOTDP.ArrTBO(nRec), oData.oTradePlan.CurrentStep, _
                    oTPOrder.LegID, oData.sCondition, oData.tCommissions, True, _
                    oData.oDP.Close(nRec), oData.nNumPlanOrders)
    End Sub

    ''' <summary>
    ''' Fills an exit order on nRec, books trade stats against the previous fill and records the
    ''' order.
    ''' </summary>
    Private Sub ProcessExit(ByVal oData As CTradePlanData, ByVal oTPOrder As ITradePlanOrder, ByVal oOption As IOptionContract, ByVal oPosition As CTradePlanPosition, ByVal nStartRec As Integer, ByVal nRec As Integer, ByVal fLastOrderPrice As Single, ByRef dFillPrice As Double, ByRef dCurrentDate As Date)
        Dim fTotalSize As Single, nBarsInTrade As Integer

        If oTPOrder.OrderAction = IOrder.enuOrderAction.ExitShort Or oTPOrder.OrderAction = IOrder.enuOrderAction.BuyLong Then
            fTotalSize = oTPOrder.Quantity
        Else
            fTotalSize = -oTPOrder.Quantity
        End If

        dFillPrice = GetOrderFillPrice(oTPOrder, oData.oDP, oOption, nStartRec, nRec, oPosition.nLastOrderRec, fLastOrderPrice, oPosition.fClosableQuantity, oData.bLossStop, oData.bPositionStop, oData.bDirection)
        'Confirm the order. Prepare for the next order.
        nBarsInTrade = oData.oOTDP.ArrTBO(nRec) - oData.oOTDP.ArrTBO(oPosition.nLastOrderRec)
        dCurrentDate = oData.oDP.Date(nRec)

        oTPOrder.OrderNumber = oData.oDP.Symbol & "-" & nRec & "-" & dFillPrice ''using OrderNumber as the Key to relate Entry ITradePlan Order and the Exit used

        ' This must run before fLastOrderPrice and fClosableQuantity are updated below. The stats
        ' use the previous fill as the entry value, and the quantity before this exit for
        ' direction and amount invested.
        CalculateTradeStats(oPosition, oPosition.nLastOrderRec, nRec, oPosition.fLastOrderPrice, dFillPrice, oData.oOTDP.ArrTBO, oData.oDP.ProfitData, oData.tCommissions, nBarsInTrade, oData.nNumBarsPerYear)
        oPosition.nLastOrderRec = nRec

        oPosition.fPrevOrderPrice = oPosition.fLastOrderPrice
        oPosition.fLastOrderPrice = dFillPrice
        If oPosition.fPrevOrderPrice <= 0 Then oPosition.fPrevOrderPrice = oPosition.fLastOrderPrice

        oPosition.fClosableQuantity += fTotalSize
        ' On an exit, the strategy order is closed only when the position is flat and the current
        ' condition's NextStep is 0. A flat position with a further step keeps the trade open.
        If Math.Abs(oPosition.fClosableQuantity) <= MIN_QUANTITY And oData.oCurrentCondition.NextStep = 0 Then
            'All entries for this step is completed. Prepare for exit.
            oData.oStrategyOrder.nExitRec = nRec
            oData.oStrategyOrder.fExitValue = dFillPrice
        End If

        AppendOrder(oData.oStrategyOrder, oPosition, _
                    fTotalSize, dFillPrice, nRec, dCurrentDate, _
                    oData.oOTDP.ArrTBO(nRec), oData.oTradePlan.CurrentStep, _
                    oTPOrder.LegID, oData.sCondition, oData.tCommissions, False, _
                    oData.oDP.Close(nRec), oData.nNumPlanOrders)
    End Sub

    ''' <summary>
    ''' Returns True when oOrder can trigger on nCurrentRec. For touch and stop types, dOrderLevel
    ''' receives the trigger price; for other types it is left as passed in. This may set
    ''' oOrder.StopTriggered.
    ''' </summary>
    Private Function IsOrderReady(ByVal oOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal oOption As IOptionContract, ByVal nSigRec As Integer, ByVal nStartRec As Integer, ByVal nCurrentRec As Integer, ByVal bAnyOpenPosition As Boolean, ByVal dEntry As Double, ByRef dOrderLevel As Double) As Boolean
        Dim nCurrentRecFromSignal As Integer, nStartRecFromSignal As Integer, nLastInSetRec As Integer, dtLastInSetDate As Date
        Dim fHigh As Single, fLow As Single, fClose As Single, dOrderPrice As Double
        Dim bReady As Boolean

        If oDP.Period.Calculated Then
            'If DP is calculated, Move the entry date to the end of splitted DP, keep the exit date
            nStartRecFromSignal = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oDP, _
                                                  nStartRec)
            ' Not ready before the last record of the signal's date, and never when that record is
            ' the final one in the series.
            If nCurrentRec < nStartRecFromSignal OrElse nStartRecFromSignal = oDP.NumRec - 1 Then
                Return False
            End If

            ' In a calculated period both signal counters point at the same record, so the BARS
            ' and non-BARS checks below give the same result.
            nCurrentRecFromSignal = nStartRecFromSignal

            nLastInSetRec = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oDP, _
                                                  nCurrentRec)
            If nLastInSetRec < 0 Then
                'The sig is not aggregated to DP use the
                'the last rec on or before the startrec
                'if it exists, otherwise the sig is out of
                'our range so leave without a plan.
                Return False
            End If

            dtLastInSetDate = oDP.CloseDate(nLastInSetRec)
        Else
            nStartRecFromSignal = nStartRec
            ' Outside calculated periods, BARS-unit offsets count from nSigRec while other units
            ' count from nStartRec.
            nCurrentRecFromSignal = nSigRec
            dtLastInSetDate = oDP.Date(nCurrentRec)
        End If

        Select Case oOrder.OrderClass
            Case IOrder.enuOrderClass.DATA_PTR
                fHigh = oOption.HistHigh(oDP, nCurrentRec)
                fLow = oOption.HistLow(oDP, nCurrentRec)
                fClose = oOption.HistClose(oDP, nCurrentRec)
            Case IOrder.enuOrderClass.CHANNEL_ORDER
                fHigh = oOption.HistHigh(oDP, nCurrentRec)
                fLow = oOption.HistLow(oDP, nCurrentRec)
                fClose = oOption.HistClose(oDP, nCurrentRec)
            Case IOrder.enuOrderClass.PAIRED_ORDER
                fHigh = oDP.PairPrice1(enuPrice.Hgh, dtLastInSetDate)
                fLow = oDP.PairPrice1(enuPrice.Low, dtLastInSetDate)
                fClose = oDP.PairPrice1(enuPrice.Cls, dtLastInSetDate)
            Case IOrder.enuOrderClass.STRATEGY_ORDER
                If oOrder.OrderClass = IOrder.enuOrderClass.STRATEGY_ORDER AndAlso oDP.Period.Calculated Then
                    'If this data ptr is the aggregated (not unaggregated days)
                    'then use the last confirmation dp for the range high/low
                    Dim odpuc As CNSDPBase = _
                        oDP.GetDP(enuDPConfirmation.UnConfirmed, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)

                    If odpuc Is Nothing Then
                        GoTo ErrHand
                    End If

                    'Get the first unconfirmed data point
                    Dim nDateSet As Integer = odpuc.FindRecordByDate(dtLastInSetDate)
                    If nDateSet < 0 Then
                        GoTo ErrHand
                    End If

                    If oOrder.OrderType = IOrder.enuOrderType.RANGE_BREAKOUT_STOP_MARKET_ON_OPEN OrElse oOrder.OrderType = IOrder.enuOrderType.RANGE_BREAKOUT_STOP_LIMIT_ON_OPEN Then
                        'If the order type is RANGE_BREAKOUT_ON_OPEN/DELAYED_ENTRY, 
                        'the entry values should be from the next date.
                        'If the next date is the last date, then do nothing. 
                        nDateSet = nDateSet + 1
                        If nDateSet >= odpuc.NumRec Then Return False
                    End If

                    fHigh = odpuc.High(nDateSet)
                    fLow = odpuc.Low(nDateSet)
                    fClose = odpuc.Close(nDateSet)

                Else
                    'If this data ptr is an unaggregated
                    'strategy or data then use high/low as is            
                    fHigh = oDP.High(nCurrentRec)
                    fLow = oDP.Low(nCurrentRec)
                    fClose = oDP.Close(nCurrentRec)
                End If
            Case IOrder.enuOrderClass.OPTION_ORDER
                fHigh = oDP.PairPrice2(enuPrice.Hgh, dtLastInSetDate)
                fLow = oDP.PairPrice2(enuPrice.Low, dtLastInSetDate)
                fClose = oDP.PairPrice2(enuPrice.Cls, dtLastInSetDate)
        End Select
        ' Market-on-open is ready at once when it carries a StopOffset, and market-on-close at
        ' once when any position is open. Otherwise these and the range breakouts wait until at
        ' least one bar after the signal record.
        Select Case True
            Case oOrder.OrderType = IOrder.enuOrderType.MARKET_ON_OPEN
                If oOrder.StopOffset > 0 Then
                    bReady = True
                ElseIf nCurrentRec >= nStartRecFromSignal + 1 Then
                    bReady = True
                End If
            Case oOrder.OrderType = IOrder.enuOrderType.MARKET_ON_CLOSE
                If bAnyOpenPosition Then
                    bReady = True
                ElseIf nCurrentRec >= nStartRecFromSignal + 1 Then
                    bReady = True
                End If
            Case oOrder.OrderType = IOrder.enuOrderType.RANGE_BREAKOUT_STOP_MARKET_ON_OPEN
                If nCurrentRec >= nStartRecFromSignal + 1 Then
                    bReady = True
                End If
            Case oOrder.OrderType = IOrder.enuOrderType.RANGE_BREAKOUT_STOP_LIMIT_ON_OPEN
                If nCurrentRec >= nStartRecFromSignal + 1 Then
                    bReady = True
                End If
            Case oOrder.OrderType = IOrder.enuOrderType.MARKET_IF_TOUCHED OrElse _
                 (oOrder.OrderType = IOrder.enuOrderType.DELAYED_ENTRY AndAlso oOrder.StopTriggered)
                If oOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.BARS Then
                    bReady = nCurrentRec >= nCurrentRecFromSignal + 1 Or bAnyOpenPosition
                Else
                    bReady = nCurrentRec >= (nStartRecFromSignal + 1) Or bAnyOpenPosition
                End If

                ' Example: a buy limit at 50 on a bar with low 49.8 is touched, and dOrderLevel
                ' becomes 50.
                If bReady Then
                    If oOrder.OrderClass = IOrder.enuOrderClass.STRATEGY_ORDER Then
                        ' Offsets are measured from nStartRec and dEntry. Strategy orders are
                        ' priced off oDP, other classes off the option contract.
                        dOrderPrice = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, False)
                    Else
                        dOrderPrice = COrderUtils.GetPriceFromOffset(oDP, oOption.Contract, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, False)

                    End If

                    'Check if market if touched. 
                    If oOrder.OrderAction = IOrder.enuOrderAction.BuyLong Or oOrder.OrderAction = IOrder.enuOrderAction.ExitShort Then
                        'If buy, Low <= Price , Touched, Else NOT touched
                        bReady = CompareDoubleToSingle(dOrderPrice, fLow, 0.00001) >= 0
                    Else
                        'If sell, Market if touched, low <= market if touched, Else High >= market if touched                        
                        bReady = CompareDoubleToSingle(dOrderPrice, fHigh, 0.00001) <= 0
                    End If

                    If bReady Then
                        dOrderLevel = dOrderPrice
                    End If
                End If
            ' DELAYED_ENTRY first waits here as a stop. Once it is ready, StopTriggered is set on
            ' the order object itself and the function calls itself once, so the limit side (the
            ' touch branch above) is tested on the same bar. The flag persists, so later calls go
            ' straight to the touch branch and the recursion is only one level deep.
            Case oOrder.OrderType = IOrder.enuOrderType.STOP_ON_MARKET OrElse _
                 (oOrder.OrderType = IOrder.enuOrderType.DELAYED_ENTRY AndAlso Not oOrder.StopTriggered)
                If oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.BARS Then
                    bReady = nCurrentRec >= nCurrentRecFromSignal + 1 Or bAnyOpenPosition
                Else
                    bReady = nCurrentRec >= (nStartRecFromSignal + 1) Or bAnyOpenPosition
                End If

                ' Example: a buy stop at 105 is ready on a bar whose high is 105.2. A sell stop at
                ' 95 is ready once the low is 95 or below.
                If bReady Then

                    If oOrder.OrderClass = IOrder.enuOrderClass.STRATEGY_ORDER Then
                        dOrderPrice = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.StopOffset, oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntry, False)
                    Else
                        dOrderPrice = COrderUtils.GetPriceFromOffset(oDP, oOption.Contract, nStartRec, oOrder.ATRPeriods, oOrder.StopOffset, oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntry, False)
                    End If

                    'Check if the order is available. 
                    If oOrder.OrderAction = IOrder.enuOrderAction.ExitLong Or oOrder.OrderAction = IOrder.enuOrderAction.SellShort Then
                        'If sell, stop must be > current, else not available
                        bReady = CompareDoubleToSingle(dOrderPrice, fLow, 0.00001) >= 0
                    Else
                        'If buy, stop must be < current, else not available
                        bReady = CompareDoubleToSingle(dOrderPrice, fHigh, 0.00001) <= 0
                    End If
                    If bReady Then
                        dOrderLevel = dOrderPrice
                    End If
                End If
        End Select
        'For Stop orders, need to recalculate stop price again after it is assigned. so do the check again.
        'After the limit/stop is available, check right away for the first time, 
        If oOrder.OrderType = IOrder.enuOrderType.DELAYED_ENTRY And bReady AndAlso Not oOrder.StopTriggered Then
            'Now that the Stop is Touched, Set it to Stop Price trigger so limit order is always available
            oOrder.StopTriggered = bReady
            'at least the second time, get the limit value first before get the condition. So call IsOrderReady again.
            Return IsOrderReady(oOrder, oDP, oOption, nSigRec, nStartRec, nCurrentRec, bAnyOpenPosition, dEntry, dOrderLevel)
        End If
        Return bReady
' Reached when the unconfirmed series or the date cannot be found. The function returns False and
' leaves dOrderLevel unchanged.
ErrHand:
        Exit Function
    End Function

    ''' <summary>
    ''' An order is rejected when its quantity is zero or negative, or when a limit or stop offset
    ''' resolves to a price of 0 or below.
    ''' </summary>
    Private Function IsOrderValid(ByVal oOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal dEntry As Double) As Boolean
        Dim dOffsetPrice As Double
        If oOrder.Quantity <= 0 Then Return False

        If COrderUtils.IsLimitOrder(oOrder.OrderType) Then
            dOffsetPrice = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, False)
            If dOffsetPrice <= 0 Then Return False
        End If

        If COrderUtils.IsStopOrder(oOrder.OrderType) Then
            dOffsetPrice = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.StopOffset, oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntry, False)
            If dOffsetPrice <= 0 Then Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Returns the fill price for oOrder on nCurrentRec, or 0 when the data cannot be located.
    ''' dEntry is the previous fill price. fClose is the signal bar's close, while open, high and
    ''' low come from the current bar.
    ''' </summary>
    Private Function GetOrderFillPrice(ByVal oOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal oOption As IOptionContract, ByVal nStartRec As Integer, ByVal nCurrentRec As Integer, ByVal nLastOrderRec As Integer, ByVal dEntry As Double, ByVal fCloseableQuantity As Single, ByVal bLossStop As Boolean, ByVal bPositionStop As Boolean, ByVal bDirection As Boolean) As Double
        Dim dOffsetPrice As Double, dLimitPrice As Double, dtSignalDate As Date, dtLastInSetDate As Date
        Dim fOpen As Single, fClose As Single, fHigh As Single, fLow As Single, fEntryPrice As Single, dFillPrice As Double
        Dim nCurrentRecFromSignal As Integer, nStartRecFromSignal As Integer

        dtSignalDate = oDP.Date(nStartRec)
        ' In a calculated period the lookup date comes from the last record sharing the signal
        ' record's date, not from nCurrentRec. Outside calculated periods it is the current bar's
        ' date.
        If oDP.Period.Calculated Then
            'Move the entry date to the last in the day, keep the exit date
            nCurrentRecFromSignal = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oDP, nStartRec)

            If nCurrentRecFromSignal < 0 Then
                'If nothing is found on or before the start date
                'then something is up so lets just bail.
                GoTo GoodExit
            End If

            dtLastInSetDate = oDP.CloseDate(nCurrentRecFromSignal)

        Else
            dtLastInSetDate = oDP.Date(nCurrentRec)
        End If


        Select Case oOrder.OrderClass
            Case IOrder.enuOrderClass.DATA_PTR
                fClose = oOption.HistClose(oDP, nStartRec)
                fOpen = oOption.HistOpen(oDP, nCurrentRec)
                fEntryPrice = oOption.HistClose(oDP, nCurrentRec)
                fLow = oOption.HistLow(oDP, nCurrentRec)
                fHigh = oOption.HistHigh(oDP, nCurrentRec)

            Case IOrder.enuOrderClass.CHANNEL_ORDER
                fClose = oOption.HistClose(oDP, nStartRec)
                fOpen = oOption.HistOpen(oDP, nCurrentRec)
                fEntryPrice = oOption.HistClose(oDP, nCurrentRec)
                fLow = oOption.HistLow(oDP, nCurrentRec)
                fHigh = oOption.HistHigh(oDP, nCurrentRec)
            Case IOrder.enuOrderClass.PAIRED_ORDER
                'If this is a paired order, only get the dates when the order was active.
                fClose = oDP.PairPrice1(enuPrice.Cls, dtSignalDate)
                fOpen = oDP.PairPrice1(enuPrice.Opn, dtLastInSetDate)
                fEntryPrice = oDP.PairPrice1(enuPrice.Cls, dtLastInSetDate)
                fLow = oDP.PairPrice1(enuPrice.Low, dtLastInSetDate)
                fHigh = oDP.PairPrice1(enuPrice.Hgh, dtLastInSetDate)
            Case IOrder.enuOrderClass.OPTION_ORDER
                fClose = oDP.PairPrice2(enuPrice.Cls, dtSignalDate)
                fOpen = oDP.PairPrice2(enuPrice.Opn, dtLastInSetDate)
                fEntryPrice = oDP.PairPrice2(enuPrice.Cls, dtLastInSetDate)
                fLow = oDP.PairPrice2(enuPrice.Low, dtLastInSetDate)
                fHigh = oDP.PairPrice2(enuPrice.Hgh, dtLastInSetDate)
            Case IOrder.enuOrderClass.STRATEGY_ORDER
                If oOrder.OrderClass = IOrder.enuOrderClass.STRATEGY_ORDER AndAlso oDP.Period.Calculated Then
                    'If this data ptr is the aggregation (not the days in the aggregation)
                    'then use the last confirmation dp for the range high/low

                    'Need to find the index of the freqeuncy when
                    'this entry became active (not the original)
                    '(v3.1176 at 20050103) start at the top and stop at the bottom
                    Dim odpuc As CNSDPBase = _
                        oDP.GetDP(enuDPConfirmation.UnConfirmed, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)

                    If odpuc Is Nothing Then GoTo GoodExit

                    'Get the first unconfirmed data point
                    nStartRecFromSignal = odpuc.FindRecordByDate(dtSignalDate)
                    nCurrentRecFromSignal = odpuc.FindRecordByDate(dtLastInSetDate)

                    If nStartRecFromSignal < 0 OrElse nCurrentRecFromSignal < 0 Then
                        GoTo GoodExit
                    End If

                    If oOrder.OrderType = IOrder.enuOrderType.RANGE_BREAKOUT_STOP_MARKET_ON_OPEN OrElse oOrder.OrderType = IOrder.enuOrderType.RANGE_BREAKOUT_STOP_LIMIT_ON_OPEN Then
                        'If the order type is RANGE_BREAKOUT_ON_OPEN/DELAYED_ENTRY, 
                        'the entry values should be from the next date.
                        'If the next date is the last date, then do nothing. 
                        nCurrentRecFromSignal = nCurrentRecFromSignal + 1
                        If nCurrentRecFromSignal >= odpuc.NumRec Then GoTo GoodExit
                    End If

                    fClose = odpuc.Close(nStartRecFromSignal)
                    fOpen = odpuc.Open(nCurrentRecFromSignal)
                    fEntryPrice = odpuc.Close(nCurrentRecFromSignal)
                    fLow = odpuc.Low(nCurrentRecFromSignal)
                    fHigh = odpuc.High(nCurrentRecFromSignal)
                Else
                    fClose = oDP.Close(nStartRec)
                    fOpen = oDP.Open(nCurrentRec)
                    fEntryPrice = oDP.Close(nCurrentRec)
                    fLow = oDP.Low(nCurrentRec)
                    fHigh = oDP.High(nCurrentRec)
                End If
        End Select
        If oOrder.OrderType = IOrder.enuOrderType.MARKET_ON_OPEN Then
            If oOrder.StopOffset > 0 Then
                ' For MARKET_ON_OPEN the raw StopOffset value, not a price computed from it, is
                ' passed on as the offset price.
                dOffsetPrice = CSng(oOrder.StopOffset)
                If nCurrentRec = nLastOrderRec AndAlso dEntry <> 0 Then 'IF RE ENTERING BEFORE COMPLETED, get the close price as the open price.
                    fOpen = dEntry
                End If
            End If
        ElseIf oOrder.OrderType = IOrder.enuOrderType.STOP_ON_MARKET Then
            If oOrder.OrderClass = IOrder.enuOrderClass.STRATEGY_ORDER Then
                dOffsetPrice = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.StopOffset, oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntry, False)
            Else
                dOffsetPrice = COrderUtils.GetPriceFromOffset(oDP, oOption.Contract, nStartRec, oOrder.ATRPeriods, oOrder.StopOffset, oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntry, False)
            End If
        ElseIf oOrder.OrderType = IOrder.enuOrderType.MARKET_IF_TOUCHED Or _
                oOrder.OrderType = IOrder.enuOrderType.DELAYED_ENTRY Then
            If oOrder.OrderClass = IOrder.enuOrderClass.STRATEGY_ORDER Then
                dLimitPrice = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, False)
            Else
                dLimitPrice = COrderUtils.GetPriceFromOffset(oDP, oOption.Contract, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, False)
            End If

        Else
            dOffsetPrice = 0
            dLimitPrice = 0
        End If

        dFillPrice = COrderUtils.GetFillPrice(oOrder.OrderClass, oOrder.OrderType, oOrder.OrderAction, bLossStop, bPositionStop, bDirection, dOffsetPrice, dLimitPrice, fCloseableQuantity, fOpen, fHigh, fLow, fClose, True)
        'check if the fill price is within the HL range.
        If oOrder.OrderType <> IOrder.enuOrderType.MARKET_ON_CLOSE AndAlso Not ((CompareDoubleToSingle(dFillPrice, fLow, 0.00001) >= 0) And (CompareDoubleToSingle(dFillPrice, fHigh, 0.00001) <= 0)) Then
            ' Any fill except market-on-close that falls outside the bar's low/high (tolerance
            ' 0.00001) is replaced by the bar's open. Example: low 10, high 12, computed fill
            ' 12.5, open 11 gives a fill of 11.
            Return fOpen
        Else
            Return dFillPrice
        End If
' Reached when the data cannot be located. The function then returns 0 as the fill price.
GoodExit:
        Exit Function
    End Function

    ''' <summary>
    ''' The value passed is quantity times fill price for a single position built from oTPPosition.
    ''' PositionValueToPrice returns the converted price through fPLConvert. The fill price is
    ''' narrowed to Single first.
    ''' </summary>
    Private Function ConvertToUnderlyerPrice(ByVal oTPPosition As CTradePlanPosition, ByVal oData As CTradePlanData, ByVal nRec As Integer, ByVal dFillPrice As Double) As Single
        Dim fPLConvert As Single, oPosInfo As CPositionInfo, alPosInfo As List(Of CPositionInfo)
        'Normal case. Convert Pl into to convert into the underlyer price.
        'The total number of quantity is always in positive. The P/L for long position is +, Short is -
        'We can convert P/L = Cls - EntryPrice * 100.
        oPosInfo = CreatePositionInfo(oTPPosition, oData)

        alPosInfo = New List(Of CPositionInfo)
        alPosInfo.Add(oPosInfo)
        PositionValueToPrice(oPosInfo.Quantity * CSng(dFillPrice), alPosInfo, oData.oDP, nRec, oData.oDP.Close(nRec), True, fPLConvert)
        'This P/L is not derived from AmounInvested which is positive. the P/L is positive/negative depending on the position type
        'So the fEntry price is positive and fClose will always be positive. 
        Return fPLConvert
    End Function

    ''' <summary>
    ''' Each call appends one entry. The four arrays grow in step to nNumPlanExits + 1 before the
    ''' counter moves on, so they stay index-aligned.
    ''' </summary>
    Private Sub CalculateTradeStats(ByVal oPosition As CTradePlanPosition, ByVal nEntryRec As Integer, ByVal nExitRec As Integer, ByVal fEntryValue As Single, ByVal fExitValue As Single, ByVal anTBO As Integer(), ByVal oProfitData As IProfitData, ByVal tCommissions As TypeTradeCommissions, ByVal nBarsInTrade As Integer, ByVal nNumBarsPerYear As Integer)
        Dim fProfit As Single, dUnit As Double, fCommissions As Single

        'Calculate the amount of Profit
        'if nBarsInTrade is 0 (entry/exit on the same day because of pyramiding. set the bars in trade = 1, 
        If nBarsInTrade = 0 Then
            nBarsInTrade = 1
        End If

        oProfitData.Calculate(nEntryRec, fEntryValue, nExitRec, fExitValue)
        fProfit = CalculateProfit(fExitValue, fEntryValue, oProfitData, oPosition.fClosableQuantity > 0)
        fCommissions = CalculateCommissions(tCommissions, oProfitData, fEntryValue, fExitValue)

        ReDim Preserve oPosition.afReturnNet(oPosition.nNumPlanExits), oPosition.afReturnGross(oPosition.nNumPlanExits), _
                      oPosition.afTimeWidth(oPosition.nNumPlanExits), oPosition.afAmountInvested(oPosition.nNumPlanExits)

        ' Returns are measured against the entry price when PriceFactor is 1, otherwise against
        ' the margin read after oProfitData.Calculate.
        If oProfitData.PriceFactor = 1 Then
            dUnit = fEntryValue
        Else
            dUnit = oProfitData.Margin
        End If
        ' Example: profit 5, commissions 1, unit 100, 10 bars and 252 bars a year give a net
        ' return of (4/100/10)*252 = 1.008 and a gross return of 1.26. The time width is 10/252,
        ' about 0.04.
        oPosition.afReturnNet(oPosition.nNumPlanExits) = ((fProfit - fCommissions) / CSng(dUnit) / nBarsInTrade) * nNumBarsPerYear
        oPosition.afReturnGross(oPosition.nNumPlanExits) = (fProfit / CSng(dUnit) / nBarsInTrade) * nNumBarsPerYear
        'Using the Total number of bar).
        oPosition.afTimeWidth(oPosition.nNumPlanExits) = nBarsInTrade / nNumBarsPerYear
        ' This is the absolute quantity before the current order is applied, because both callers
        ' update it only after this call.
        oPosition.afAmountInvested(oPosition.nNumPlanExits) = Math.Abs(oPosition.fClosableQuantity)
        'After all done. increment PositionExit. 
        oPosition.nNumPlanExits += 1
    End Sub


    ''' <summary>
    ''' Returns profit per one unit of price, not scaled by quantity. With PriceFactor above 1 the
    ''' difference is multiplied by it: long entry 2.00, close 2.50, factor 100 gives 50. Otherwise
    ''' it is the plain difference: short entry 50, close 48 gives 2.
    ''' </summary>
    Public Function CalculateProfit(ByVal fClose As Single, _
                               ByVal fEntryPrice As Single, _
                               ByVal oProfitData As IProfitData, _
                               ByVal bLong As Boolean) As Single

        Const sPROC As String = "Calculate Profit"

        Dim sNativeLevel As String = String.Empty

        Try

            Dim fProfit As Single

            Dim fDirection As Single

            If bLong Then
                fDirection = 1
            Else
                fDirection = -1
            End If

            If oProfitData.PriceFactor > 1 Then
                If fDirection > 0 Then
                    'Long option is a gain when the option price exceeds the entry price.
                    fProfit = CDbl(fClose - fEntryPrice) * oProfitData.PriceFactor * fDirection
                Else
                    'Short option is a gain when the option price is below the entry price.
                    fProfit = CDbl(fEntryPrice - fClose) * oProfitData.PriceFactor * Math.Abs(fDirection)
                End If
            Else
                If fDirection > 0 Then
                    fProfit = (fDirection * fClose) - (fDirection * fEntryPrice)
                Else
                    fProfit = (Math.Abs(fDirection) * fEntryPrice) - (Math.Abs(fDirection) * fClose)
                End If
            End If

            Return fProfit

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeLevel)
            ' When the filter accepts the exception, it is logged and the function returns 0.
            ' Otherwise the exception propagates.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                     "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeLevel, False)
        End Try
    End Function

    ''' <summary>
    ''' afAPRNet and afAPRGross must be indexed like aoOrders. Only the first nNumOrders entries are
    ''' read.
    ''' </summary>
    Public Sub CalculateTradePlanOrders(ByVal alTBO() As Integer, ByVal nNumBarsPerYear As Integer, ByVal oProfitData As IProfitData, ByVal aoOrders() As COrderStrategy, ByVal afAPRNet() As Single, ByVal afAPRGross() As Single, ByVal nNumOrders As Integer)
        Const sPROC As String = "CalculateTradePlanOrders"

        Dim sNativeLevel As String = String.Empty

        Try
            'This calculates the Entries and exits of the TradePlanOrders.
            Dim eSigSign As modSignals.enuSigSign, i As Integer, nBarsInTrade As Integer, dUnit As Double

            'These Order objects were created during InterActive so we just need to do our stats here
            For i = 0 To nNumOrders - 1
                ' Orders with no exit record, a NONE execution on either side, or a zero entry or
                ' exit value are left untouched.
                If aoOrders(i).nExitRec <> 0 AndAlso
                    aoOrders(i).nEntryExecution <> enuOrderExecution.NONE And
                    aoOrders(i).nExitExecution <> enuOrderExecution.NONE And
                    aoOrders(i).fEntryValue <> 0.0 And
                    aoOrders(i).fExitValue <> 0.0 Then
                    oProfitData.Calculate(aoOrders(i).nEntryRec, aoOrders(i).fEntryValue, aoOrders(i).nExitRec, aoOrders(i).fExitValue)

                    aoOrders(i).fMargin = oProfitData.Margin
                    nBarsInTrade = alTBO(aoOrders(i).nExitRec) - alTBO(aoOrders(i).nEntryRec)

                    If nBarsInTrade = 0 Then
                        'if nBarsInTrade is 0 (entry/exit on the same day because of pyramiding. set the bars in trade = 1, 
                        nBarsInTrade = 1
                    End If
                    eSigSign = IIf(Not aoOrders(i).bLong, -1, 1)

                    If oProfitData.PriceFactor = 1 Then 'If equity (Type 1), use strikes. 
                        dUnit = aoOrders(i).fEntryValue
                    Else
                        dUnit = aoOrders(i).fMargin
                    End If

                    ' dUnit only guards against a zero base here. The percentages come from the
                    ' APR arrays passed in.
                    If dUnit = 0 Or eSigSign = enuSigSign.None Then
                        aoOrders(i).fAPR = 0
                        aoOrders(i).fProfitPctGross = 0
                        aoOrders(i).fProfitPctNet = 0
                    Else
                        ' This undoes the annualisation: an APR of 1.26 over 10 bars at 252 bars a
                        ' year gives 1.26 * 10/252 = 0.05. Integer / Integer yields Double, so the
                        ' ratio is not truncated.
                        aoOrders(i).fProfitPctGross = afAPRGross(i) * (nBarsInTrade / nNumBarsPerYear)
                        aoOrders(i).fProfitPctNet = afAPRNet(i) * (nBarsInTrade / nNumBarsPerYear)
                        aoOrders(i).fAPR = afAPRNet(i)
                    End If
                End If
            Next


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeLevel)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                     "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeLevel, False)
        End Try

    End Sub
#End Region

End Class
