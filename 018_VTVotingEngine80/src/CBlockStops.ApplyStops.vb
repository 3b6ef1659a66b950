' Turns a bar-indexed signal array into executed trades with a state machine that prices entries,
' computes stop exits and applies re-entry rules through other routines of this class. Each trade
' is recorded in a COrderStrategy array, which is then expanded into trade plan orders. The main
' ApplyStops loop depends on moving its loop index back and forth, so that the For loop's
' increment brings it back to a chosen bar under a new state. The lighter ApplyStops overload only
' marks entries and stop exits on the signal array. CreateOrders builds the entry and exit legs
' for each order, two legs for a single symbol or four for a pair trader, and computes annualized
' returns with and without commissions before handing everything to CBlockTradePlans.
#If DOTNET = 1 Then
Imports System.Runtime.InteropServices
#End If
Imports VTBase80
Imports VTBase80.VTMath80
Imports VTVBA80.VBARoutines80
Imports VTUtility80.modMath
Imports VTUtility80.modSort
Imports VTUtility80.ProgressHandlers
Imports VTBase80.modMovingAverages
Imports VTIndicators80
Imports VTUtility80.modProfit
Imports VTUtility80.modSignals
Imports VTBase80.modTimeRoutines
Imports VTBase80.DecisionPointInfo80

Partial Public Class CBlockStops
    Inherits CStrategyBlockBase
    Implements IDisposable, System.Runtime.Serialization.ISerializable

#Region "    Variables"
#End Region

#Region "    Private Functions"
    ''' <summary>
    ''' Returns the number of completed or still-open trades and rewrites anSig in place. Each bar
    ''' is handled by the current state, and a state can rewind nTBOSignalLoop so that Next returns
    ''' to the same bar. For example, a long signal at bar 10 sets PendingLong and moves the index
    ''' to 9. Next then brings it back to 10, so CalcEntryOrder works on the signal bar itself.
    ''' </summary>
    Friend Function ApplyStops(ByVal oDP As CNSDPBase, _
                               ByVal anTBO() As Int32, _
                               ByVal afClose() As Single, _
                               ByVal nNumBarsPerYear As Int32, _
                               ByVal tCommissions As TypeTradeCommissions, _
                               ByVal anLongAdvisor() As Int16, _
                               ByVal anShortAdvisor() As Int16, _
                               ByRef anSig() As Int32, _
                               ByVal anExitSig() As Int32, _
                               ByVal nNumSig As Int32, _
                               ByRef aoOrders() As COrderStrategy, _
                               ByVal nBeg As Int32, _
                               ByVal nEnd As Int32, _
                               ByVal bUseRepeatingSignals As Boolean, _
                               ByVal bAllTrades As Boolean, _
                               ByVal bMechanicalExits As Boolean, _
                               ByVal bOneOrderOnly As Boolean) As Int32

        Dim i As Int32
        ' CalcEntryOrder sets this; True means the entry was filled and the trade is open.
        Dim bInTrade As Boolean
        Dim nEntryTargetPrice As Single
        Dim rProfit As Single
        Dim nEntryRec As Int32
        Dim nExitRec As Int32
        Dim nEvent As Int32
        Dim nTradeNum As Int32
        Dim sExitReason As String
        Dim sEntryTargetReason As String
        Dim bExecuted() As Boolean
        Dim adDates() As Date
        Dim afOHLC() As Single
        Dim afOHLC1() As Single
        Dim afOHLC2() As Single
        Dim nNumRecs As Int32
        Dim anSM() As String
        Dim bSkipReentry As Boolean
        ' Because states rewind the index, a signal bar is seen again in the None state. This
        ' check stops that bar from starting a second entry.
        Dim nLastSignal As Int32
        Dim nExitExecution As enumExitExecution
        Dim nEntryExecution As enumEntryExecution
        Dim nEvent1 As Int32
        Dim tPSTD As tPSTD
        Dim oNNOp As INSTradePeriodPC
        ' Handle returned by GetCachedExits, shared by every exit calculation in this call.
        Dim nExitCache As Int32

        'Getting entry and exit execution rule
        If oDP.Period.Calculated Then
            ' Calculated periods ignore the configured rules and always execute both entries and
            ' exits at the market on the open.
            nEntryExecution = enumEntryExecution.enuMarketOnOpen
            nExitExecution = enumExitExecution.enuMarketOnOpen
        Else
            nEntryExecution = mtEntryExecution.mnExecution
            nExitExecution = mtExitExecution.mnExecution
        End If

        ' Starts at -1 so that a signal on bar 0 is not mistaken for one already used.
        nLastSignal = -1
        nTradeNum = 0
        ReDim aoOrders(0 To nNumSig - 1)
        ' Holds the state to fall back to when re-entry rules reject a new trade. It becomes the
        ' opposite pending entry when TradeCalculate reversed the position, and None otherwise.
        Dim nStateInsurance As enuSignalState = enuSignalState.None
        'Eligibility Requirements
        If oDP.Period.Calculated Then
            ' Bars dated before the first record of the base period data cannot be traded. Their
            ' signals are cleared and nBeg is moved past them. For example, if bars 0 to 2 precede
            ' the base data's first date, anSig(0..2) become None and the loop starts at 3.
            Dim oDP_Base = oDP.GetDP(enuDPConfirmation.None, _
                                     oDP.Period.BasePeriodicity, _
                                     oDP.Period.BaseCompression)
            If Not oDP_Base Is Nothing AndAlso oDP_Base.NumRec > 0 Then
                For i = nBeg To nEnd
                    If oDP.Date(i) < oDP_Base.Date(0) Then
                        anSig(i) = enuSignal.None
                        nBeg = i + 1
                    Else
                        Exit For
                    End If
                Next i
            Else
                ' Without base data no trade is produced; aoOrders has already been resized to
                ' nNumSig empty slots.
                Return 0
            End If
        End If

        'Getting Entry Boundary
        If mbUseEntries Then
            ' Time boundary data is loaded only for intraday data. Otherwise adDates and oNNOp
            ' stay unset when they are passed to IsValidEntry.
            If oDP.Periodicity = enuPeriodicity.Intraday Then
                GetEntryExecutionTimeBoundaryData(oDP, adDates, oNNOp, nNumRecs, nEvent1)
            End If
            'Getting Entry Range Data
            If mtEntryExecution.mnExecution = enumEntryExecution.enuMarketRange Or mtEntryExecution.mnExecution = enumEntryExecution.enuLimitRange Then
                If GetEntryExecutionData(oDP, afOHLC1, afOHLC2, nEvent) = False Then
                    Return 0
                End If
            End If
        End If

        ' Fetched once for the whole range up to nEnd and passed to each Cache_CalculateExit call
        ' below.
        nExitCache = GetCachedExits(oDP, nEnd)
        Dim nTBOSignalLoop As Int32
        Dim nLastEntryBar As Int32
        Dim nEntryBar As Int32
        Dim nNewTradeBar As Int32
        Dim nPatternLen As Int32
        Dim nExitState As enuSignalState
        nExitState = enuSignalState.None
        For nTBOSignalLoop = nBeg To nEnd
            Select Case nExitState
                Case enuSignalState.None
                    ' Returning to None ends any re-entry chain. nNewTradeBar is reset to -1 so
                    ' the next ReEntry state takes it from the entry bar again.
                    nLastEntryBar = 0
                    nNewTradeBar = -1
                    ' Long is tested before short, so a bar carrying both flags enters long.
                    If (anSig(nTBOSignalLoop) And enuSignal.Long) <> 0 And nLastSignal <> nTBOSignalLoop Then
                        If IsValidEntry(True, nTBOSignalLoop, oDP, adDates, oNNOp, nNumRecs, nEvent1) Then
                            nEntryBar = nTBOSignalLoop
                            nExitState = enuSignalState.PendingLong
                            nLastSignal = nTBOSignalLoop
                            ' Rewinds one bar so that PendingLong runs on this same signal bar
                            ' after Next.
                            nTBOSignalLoop -= 1
                            ' The order is created before pricing so CalcEntryOrder can fill it.
                            ' nTradeNum is only advanced once that call succeeds.
                            aoOrders(nTradeNum) = New COrderStrategy
                        Else
                            ' A rejected entry removes just the long flag from the bar.
                            ' Subtracting is sound here because the flag was tested as set above.
                            anSig(nTBOSignalLoop) -= enuSignal.Long
                        End If
                    ElseIf (anSig(nTBOSignalLoop) And enuSignal.Short) <> 0 And nLastSignal <> nTBOSignalLoop Then
                        If IsValidEntry(False, nTBOSignalLoop, oDP, adDates, oNNOp, nNumRecs, nEvent1) Then
                            nEntryBar = nTBOSignalLoop
                            nExitState = enuSignalState.PendingShort
                            nLastSignal = nTBOSignalLoop
                            nTBOSignalLoop -= 1
                            aoOrders(nTradeNum) = New COrderStrategy
                        Else
                            anSig(nTBOSignalLoop) -= enuSignal.Short
                        End If
                    Else
                        ' A bar without an entry keeps its flags if it lies at or before the
                        ' previous trade's exit record, where exit processing marked it. Later
                        ' idle bars are cleared to 0.
                        If nTradeNum > 0 AndAlso nTBOSignalLoop <= aoOrders(nTradeNum - 1).nExitRec Then
                            'conintue
                        Else
                            anSig(nTBOSignalLoop) = 0
                        End If
                    End If

                Case enuSignalState.PendingLong
                    ' Only when this returns True is the entry resolved; the trade is then counted
                    ' and its entry record taken from the loop index.
                    If (CalcEntryOrder(True, oDP, afOHLC1, afOHLC2, _
                                      nEvent, anLongAdvisor, anSig, _
                                      nTBOSignalLoop, nEnd, nEntryBar, _
                                      bMechanicalExits, nEntryExecution, _
                                      nTBOSignalLoop, bInTrade, _
                                      aoOrders(nTradeNum) _
                                      )) Then

                        nEntryRec = nTBOSignalLoop
                        nTradeNum += 1
                        If bInTrade Then
                            nExitState = enuSignalState.InLong
                            ' For this entry execution value the index is rewound, so InLong
                            ' starts exit calculation on the entry bar itself rather than the next
                            ' bar.
                            If aoOrders(nTradeNum - 1).nEntryExecution = 50331648 Then
                                nTBOSignalLoop -= 1
                            End If
                        Else
                            ' An unfilled entry becomes a zero-length order. Its exit and
                            ' signal-exit records equal the entry bar, that bar gets the P4Error
                            ' flag, and the machine returns to None.
                            aoOrders(nTradeNum - 1).nExitRec = nTBOSignalLoop
                            aoOrders(nTradeNum - 1).nSigExitRec = nTBOSignalLoop
                            anSig(nTBOSignalLoop) = anSig(nTBOSignalLoop) Or enuSignal.P4Error
                            nExitState = enuSignalState.None
                        End If
                    End If
                Case enuSignalState.InLong

                    ' Fills tPSTD with stop data from the entry record and entry price.
                    ' TradeCalculate then uses it to find nExitRec, and it may change nExitState,
                    ' for example to InShort when the position reverses.
                    Cache_CalculateExit(nExitCache, _
                                tPSTD, _
                                oDP, _
                                True, _
                                nEntryRec, _
                                nEnd, _
                                aoOrders(nTradeNum - 1).fEntryValue, _
                                anLongAdvisor, _
                                anShortAdvisor)
                    TradeCalculate(True, bUseRepeatingSignals, bAllTrades, nExitExecution, oDP, nEnd, _
                    nEntryRec, nExitRec, tPSTD, rProfit, sExitReason, nEntryTargetPrice, sEntryTargetReason, _
                    anSig, anExitSig, nExitState, anSM, afOHLC, bExecuted)

                    ' Jumps to the exit bar less one, so PendingExitLong runs on nExitRec itself.
                    nTBOSignalLoop = nExitRec - 1
                    ' The reversal must be read before nExitState is overwritten on the next line;
                    ' otherwise a rejected re-entry could not fall into the opposite entry.
                    nStateInsurance = IIf(nExitState = enuSignalState.InShort, enuSignalState.PendingShort, enuSignalState.None)
                    nExitState = enuSignalState.PendingExitLong
                Case enuSignalState.PendingExitLong
                    ' The boolean argument says whether every bit of 496 is set in the exit bar's
                    ' signal.
                    If (CalcExitOrder(True, nExitExecution, oDP, anSig, nTBOSignalLoop, nEnd, nExitRec, _
                       (anSig(nExitRec) And 496) = 496, _
                         rProfit, sExitReason, nEntryTargetPrice, sEntryTargetReason, anSM, afOHLC, bExecuted, nPatternLen, aoOrders(nTradeNum - 1))) Then
                        'Do insurance check
                        nTBOSignalLoop = nPatternLen - 1
                        ' Moves the index so that ReEntryLong runs at bar nPatternLen after Next.
                        nExitState = enuSignalState.ReEntryLong
                        If bOneOrderOnly Then
                            ' With bOneOrderOnly the loop stops after the first exit is placed.
                            ' The trade still open is then handled by the end-of-range block
                            ' below.
                            Exit For
                        End If
                    End If
                Case enuSignalState.ReEntryLong
                    'insurance check
                    'set the initial entry bar to the entrybar in the last trade unless it is an NDP
                    If nNewTradeBar < 0 Then
                        ' Seeded once per re-entry chain from the last trade's entry bar. It then
                        ' keeps its value across repeated re-entries until the None state resets
                        ' it.
                        nNewTradeBar = nEntryBar
                    End If
                    ' On success, bSkipReentry chooses the side: True gives PendingLong and False
                    ' gives PendingShort. The short re-entry case maps them the same way.
                    If ApplyReEntryRules(anTBO, nNumBarsPerYear, afClose, oDP.ProfitData, True, anSig, nTBOSignalLoop, nEnd, nNewTradeBar, nEntryBar, nLastEntryBar, bSkipReentry) Then
                        If bSkipReentry Then
                            nExitState = enuSignalState.PendingLong
                        Else
                            nExitState = enuSignalState.PendingShort
                        End If
                    Else
                        ' After a rejection with a pending reversal, the exit bar becomes the new
                        ' entry bar and the loop returns to it. Otherwise the index is rewound one
                        ' bar so the fallback state re-examines the current bar.
                        If nStateInsurance <> enuSignalState.None Then
                            nEntryBar = nExitRec
                            nTBOSignalLoop = nExitRec - 1
                        Else
                            nTBOSignalLoop -= 1
                        End If
                        nExitState = nStateInsurance
                    End If
                    If nExitState = enuSignalState.PendingShort OrElse nExitState = enuSignalState.PendingLong Then
                        ' A fresh order slot is needed only when another entry is pending; None
                        ' reuses the slot later.
                        aoOrders(nTradeNum) = New COrderStrategy
                    End If
                ' Mirrors PendingLong for short entries, using the short advisor array.
                Case enuSignalState.PendingShort
                    'Pending Short

                    If (CalcEntryOrder(False, oDP, afOHLC1, afOHLC2, nEvent, anShortAdvisor, anSig, nTBOSignalLoop, nEnd, nEntryBar, bMechanicalExits, nEntryExecution, nTBOSignalLoop, bInTrade, aoOrders(nTradeNum))) Then
                        'begin insurance check
                        nEntryRec = nTBOSignalLoop
                        nTradeNum += 1
                        If bInTrade Then
                            nExitState = enuSignalState.InShort
                            If aoOrders(nTradeNum - 1).nEntryExecution = 50331648 Then
                                nTBOSignalLoop -= 1
                            End If
                        Else
                            aoOrders(nTradeNum - 1).nExitRec = nTBOSignalLoop
                            aoOrders(nTradeNum - 1).nSigExitRec = nTBOSignalLoop
                            anSig(nTBOSignalLoop) = anSig(nTBOSignalLoop) Or enuSignal.P4Error
                            nExitState = enuSignalState.None
                        End If
                    End If
                ' Mirrors InLong. Here a reversal to InLong makes PendingLong the fallback state.
                Case enuSignalState.InShort
                    'insurance check
                    Cache_CalculateExit(nExitCache, _
                                                      tPSTD, _
                                                      oDP, _
                                                      False, _
                                                      nEntryRec, _
                                                      nEnd, _
                                                      aoOrders(nTradeNum - 1).fEntryValue, _
                                                      anLongAdvisor, _
                                                      anShortAdvisor)

                    TradeCalculate(False, bUseRepeatingSignals, bAllTrades, nExitExecution, oDP, nEnd, _
                       nEntryRec, nExitRec, tPSTD, rProfit, sExitReason, nEntryTargetPrice, sEntryTargetReason, _
                       anSig, anExitSig, nExitState, anSM, afOHLC, bExecuted)

                    nTBOSignalLoop = nExitRec - 1
                    nStateInsurance = IIf(nExitState = enuSignalState.InLong, enuSignalState.PendingLong, enuSignalState.None)
                    nExitState = enuSignalState.PendingExitShort
                ' Mirrors PendingExitLong for short trades.
                Case enuSignalState.PendingExitShort
                    If (CalcExitOrder(False, nExitExecution, oDP, anSig, nTBOSignalLoop, nEnd, nExitRec, _
                        (anSig(nExitRec) And 496) = 496, _
                         rProfit, sExitReason, nEntryTargetPrice, sEntryTargetReason, anSM, afOHLC, bExecuted, nPatternLen, aoOrders(nTradeNum - 1))) Then
                        'Do insurance check
                        nTBOSignalLoop = nPatternLen - 1
                        nExitState = enuSignalState.ReEntryShort
                        If bOneOrderOnly Then
                            Exit For
                        End If
                    End If


                ' Mirrors ReEntryLong, with the same side mapping from bSkipReentry.
                Case enuSignalState.ReEntryShort

                    'insurance check
                    'set the initial entry bar to the entrybar in the last trade unless it is an NDP
                    If nNewTradeBar < 0 Then
                        nNewTradeBar = nEntryBar
                    End If
                    If ApplyReEntryRules(anTBO, nNumBarsPerYear, afClose, oDP.ProfitData, False, anSig, nTBOSignalLoop, nEnd, nNewTradeBar, nEntryBar, nLastEntryBar, bSkipReentry) Then
                        If bSkipReentry Then
                            nExitState = enuSignalState.PendingLong
                        Else
                            nExitState = enuSignalState.PendingShort
                        End If
                    Else
                        If nStateInsurance <> enuSignalState.None Then
                            nEntryBar = nExitRec
                            nTBOSignalLoop = nExitRec - 1
                        Else
                            nTBOSignalLoop -= 1
                        End If
                        nExitState = nStateInsurance
                    End If
                    If nExitState = enuSignalState.PendingShort OrElse nExitState = enuSignalState.PendingLong Then
                        aoOrders(nTradeNum) = New COrderStrategy
                    End If

            End Select
            ' Grows the array when the count reaches its length. For example, a length of 4 with
            ' nTradeNum 4 becomes bounds 0 to 8, giving nine slots.
            If nTradeNum >= aoOrders.Length Then
                ReDim Preserve aoOrders(0 To nTradeNum * 2)
            End If
        Next nTBOSignalLoop
        ' Trades still open or pending an exit at nEnd are resolved here, so the last trade always
        ' gets an exit.
        If nEntryRec <= nEnd And nTradeNum > 0 Then
            Select Case nExitState
                Case enuSignalState.InLong
                    ' Only orders whose exit execution is still 0 are closed. For entry execution
                    ' 251658240, the order is instead closed at nEnd and marked with P4Error.
                    If aoOrders(nTradeNum - 1).nExitExecution = 0 Then
                        If Not aoOrders(nTradeNum - 1).nEntryExecution = 251658240 Then
                            CalculateExit(nExitCache, _
                                           tPSTD, _
                                           oDP, _
                                           True, _
                                           nEntryRec, _
                                           nEnd, _
                                           aoOrders(nTradeNum - 1).fEntryValue, _
                                           anLongAdvisor, _
                                           anShortAdvisor)

                            TradeCalculate(True, bUseRepeatingSignals, bAllTrades, nExitExecution, oDP, nEnd, _
                                 nEntryRec, nExitRec, tPSTD, rProfit, sExitReason, nEntryTargetPrice, sEntryTargetReason, _
                                 anSig, anExitSig, nExitState, anSM, afOHLC, bExecuted)
                            ' Passing True for the flag argument and nExitRec as the start forces
                            ' the exit order to be placed on the computed exit bar.
                            CalcExitOrder(True, nExitExecution, oDP, anSig, nExitRec, nEnd, nExitRec, _
                                      True, rProfit, sExitReason, nEntryTargetPrice, sEntryTargetReason, anSM, afOHLC, _
                                      bExecuted, nPatternLen, aoOrders(nTradeNum - 1))

                        Else
                            aoOrders(nTradeNum - 1).nExitRec = nEnd
                            aoOrders(nTradeNum - 1).nSigExitRec = nEnd
                            anSig(nEnd) = anSig(nEnd) Or enuSignal.P4Error
                        End If
                    End If
                Case enuSignalState.InShort
                    If aoOrders(nTradeNum - 1).nExitExecution = 0 Then
                        If Not aoOrders(nTradeNum - 1).nEntryExecution = 251658240 Then
                            Cache_CalculateExit(nExitCache, _
                                       tPSTD, _
                                       oDP, _
                                       False, _
                                       nEntryRec, _
                                       nEnd, _
                                       aoOrders(nTradeNum - 1).fEntryValue, _
                                       anLongAdvisor, _
                                       anShortAdvisor)
                            TradeCalculate(False, bUseRepeatingSignals, bAllTrades, nExitExecution, oDP, nEnd, _
                            nEntryRec, nExitRec, tPSTD, rProfit, sExitReason, nEntryTargetPrice, sEntryTargetReason, _
                                anSig, anExitSig, nExitState, anSM, afOHLC, bExecuted)

                            CalcExitOrder(False, nExitExecution, oDP, anSig, nExitRec, nEnd, nExitRec, True, rProfit, sExitReason, nEntryTargetPrice, sEntryTargetReason, anSM, afOHLC, bExecuted, nPatternLen, aoOrders(nTradeNum - 1))
                        Else
                            aoOrders(nTradeNum - 1).nExitRec = nEnd
                            aoOrders(nTradeNum - 1).nSigExitRec = nEnd
                            anSig(nEnd) = anSig(nEnd) Or enuSignal.P4Error
                        End If
                    End If

                ' An exit found inside the loop but not yet placed is placed here with the same
                ' forced flag.
                Case enuSignalState.PendingExitLong
                    CalcExitOrder(True, nExitExecution, oDP, anSig, nExitRec, nEnd, nExitRec, True, rProfit, sExitReason, nEntryTargetPrice, sEntryTargetReason, anSM, afOHLC, bExecuted, nPatternLen, aoOrders(nTradeNum - 1))
                Case enuSignalState.PendingExitShort
                    CalcExitOrder(False, nExitExecution, oDP, anSig, nExitRec, nEnd, nExitRec, True, rProfit, sExitReason, nEntryTargetPrice, sEntryTargetReason, anSM, afOHLC, bExecuted, nPatternLen, aoOrders(nTradeNum - 1))

            End Select
        End If

        ' Trims to the exact trade count. A count of 0 gives the bounds 0 to -1, which is an empty
        ' array.
        If nTradeNum <> aoOrders.Length Then
            ReDim Preserve aoOrders(0 To nTradeNum - 1)
        End If

        If nTradeNum > 0 Then
            ' Trade plan legs are built only when at least one trade exists; the return value is
            ' not used.
            CreateOrders(oDP, _
                         tCommissions, _
                         anTBO, _
                         nNumBarsPerYear, _
                         anSig, _
                         nTradeNum, _
                         aoOrders _
                         )
        End If
        Return nTradeNum

    End Function

    ''' <summary>
    ''' Signal-only variant: it marks stop exits and reversals directly on anSig without building
    ''' orders. It returns True when at least one entry bar was found. A value of exactly 1 starts a
    ''' long trade and exactly 2 a short one; any other value on an idle bar is cleared.
    ''' </summary>
    Friend Function ApplyStops(ByVal oDP As CNSDPBase, _
                               ByRef anSig() As Int32, _
                               ByVal anLongScore() As Int16, _
                               ByVal anShortScore() As Int16, _
                               ByVal nNumSig As Int32, _
                               ByVal nBeg As Int32, _
                               ByVal nEnd As Int32, _
                               ByVal bUseRepeatingSignals As Boolean, _
                               ByVal bAllTrades As Boolean _
                               ) As Boolean
        Dim nExitRec As Int32
        Dim bLong As Boolean
        'Getting entry and exit execution rule
        Dim nEntryExecution As enumEntryExecution
        Dim nExitExecution As enumExitExecution
        Dim tPSTD As tPSTD
        If oDP.Period.Calculated Then
            nEntryExecution = enumEntryExecution.enuMarketOnOpen
            nExitExecution = enumExitExecution.enuMarketOnOpen
        Else
            nEntryExecution = mtEntryExecution.mnExecution
            nExitExecution = mtExitExecution.mnExecution
        End If
        bLong = oDP.SymbolType = enuSymbolType.GSPCPeriod

        Dim nExitCache As Int32
        ' The exit cache covers bars up to nEnd and is reused for every trade.
        nExitCache = GetCachedExits(oDP, nEnd)
        Dim nTBOSignalLoop As Int32
        Dim nEntryBar As Int32

        Dim nState As enuSignalState = enuSignalState.None
        ApplyStops = False

        For nTBOSignalLoop = nBeg To nEnd
            If nState = enuSignalState.None Then
                'set the order of precendance
                If anSig(nTBOSignalLoop) = 1 Then
                    nEntryBar = nTBOSignalLoop
                    nState = enuSignalState.InLong
                    ' The entry bar's value is replaced with 65537, or 131074 for a short entry,
                    ' before the exit is computed.
                    anSig(nTBOSignalLoop) = 65537
                    ApplyStops = True
                ElseIf anSig(nTBOSignalLoop) = 2 Then
                    nEntryBar = nTBOSignalLoop
                    nState = enuSignalState.InShort
                    anSig(nTBOSignalLoop) = 131074
                    ApplyStops = True

                Else
                    anSig(nTBOSignalLoop) = 0

                End If
            Else

                If nState = enuSignalState.InLong Then
                    ' The entry price is the close of the entry bar. The reporting outputs of
                    ' TradeCalculate are passed as zeros and Nothing because only the exit bar and
                    ' the state are needed.
                    Cache_CalculateExit(nExitCache, tPSTD, oDP, True, nEntryBar, nEnd, oDP.Close(nEntryBar), anLongScore, anShortScore)
                    TradeCalculate(True, bUseRepeatingSignals, bAllTrades, nExitExecution, oDP, nEnd, nEntryBar, nExitRec, tPSTD, 0, vbNullString, 0, vbNullString, anSig, Nothing, nState, Nothing, Nothing, Nothing)
                    ' The index is set to the exit bar itself, so Next continues after it and the
                    ' exit bar is not read again as a fresh entry.
                    nTBOSignalLoop = nExitRec
                    anSig(nTBOSignalLoop) = anSig(nTBOSignalLoop) Or enuSignal.ExitLong

                    ' When TradeCalculate reversed the position, the exit bar also carries the new
                    ' entry flag and becomes the next entry bar, so the trade continues without
                    ' passing through None.
                    If nState = enuSignalState.InShort Then
                        anSig(nTBOSignalLoop) = anSig(nTBOSignalLoop) Or enuSignal.EnterShort
                        nEntryBar = nTBOSignalLoop
                    End If
                ElseIf nState = enuSignalState.InShort Then
                    Cache_CalculateExit(nExitCache, tPSTD, oDP, False, nEntryBar, nEnd, oDP.Close(nEntryBar), anLongScore, anShortScore)
                    TradeCalculate(False, bUseRepeatingSignals, bAllTrades, nExitExecution, oDP, nEnd, nEntryBar, nExitRec, tPSTD, 0, vbNullString, 0, vbNullString, anSig, Nothing, nState, Nothing, Nothing, Nothing)
                    nTBOSignalLoop = nExitRec
                    anSig(nTBOSignalLoop) = anSig(nTBOSignalLoop) Or enuSignal.ExitShort

                    If nState = enuSignalState.InLong Then
                        anSig(nTBOSignalLoop) = anSig(nTBOSignalLoop) Or enuSignal.EnterLong
                        nEntryBar = nTBOSignalLoop

                    End If
                End If

            End If
        Next nTBOSignalLoop
        ' A trade still open after the loop only has its exit cache computed to nEnd; no exit flag
        ' is written.
        If nState = enuSignalState.InLong And nEntryBar <= nEnd Then
            Cache_CalculateExit(nExitCache, tPSTD, oDP, True, nEntryBar, nEnd, oDP.Close(nEntryBar), anLongScore, anShortScore)

        ElseIf nState = enuSignalState.InShort And nEntryBar <= nEnd Then
            Cache_CalculateExit(nExitCache, tPSTD, oDP, False, nEntryBar, nEnd, oDP.Close(nEntryBar), anLongScore, anShortScore)
        End If


    End Function


    'create trade plan orders
    Private Function CreateOrders(ByVal oDP As CNSDPBase, _
                                     ByVal tCommissions As TypeTradeCommissions, _
                                     ByVal anTBO() As Int32, _
                                     ByVal nNumBarsPerYear As Int32, _
                                     ByVal anSig() As Int32, _
                                     ByVal nNumOrders As Int32, _
                                     ByRef aoOrders() As COrderStrategy _
                                     ) As Boolean
        ' For each of the first nNumOrders orders, builds entry and exit trade plan legs, then
        ' computes profit and two annualized returns. The arrays are then passed to
        ' CalculateTradePlanOrders together with the orders.
        Dim oOrder As COrderStrategy
        Dim oOrderData As New VTReportingEngine80.COrderData
        Dim oTradePlans As New CBlockTradePlans
        CreateOrders = False
        Dim adROA() As Single
        Dim rProfit As Double
        Dim i As Int32
        Dim nBarsInTrade As Int32
        Dim adROATE() As Single
        Dim nOrderIndex As Int32
        Dim dTradeCommission As Double

        ' Both arrays are indexed by nOrderIndex, which advances once per order in either branch,
        ' so it always equals i.
        ReDim adROA(0 To nNumOrders - 1)
        ReDim adROATE(0 To nNumOrders - 1)

        oTradePlans = New CBlockTradePlans


        For i = 0 To nNumOrders - 1
            oOrder = aoOrders(i)
            If oDP.IsPairTrader Then
                ' Pair traders get four legs (bounds 0 to 3), other symbols two. Legs 0 and 1 are
                ' created for both cases just below.
                ReDim oOrder.aoOrderTradePlan(3)
            Else
                ReDim oOrder.aoOrderTradePlan(1)
            End If
            oOrder.aoOrderTradePlan(0) = New COrderTradePlan
            oOrder.aoOrderTradePlan(1) = New COrderTradePlan
            If Not oDP.IsPairTrader Then

                With oOrder.aoOrderTradePlan(0)
                    .sSymbol = oDP.Symbol
                    .sCountry = oDP.Country
                    .sExchange = oDP.Exchange
                    .nSymbolType = oDP.SymbolType
                    .bMainSymbol = True
                    ' Quantity +1 for a long order and -1 for a short one; the exit leg negates
                    ' it.
                    .fQuantity = IIf(oOrder.bLong, 1, -1)
                    .nTBO = oDP.TBO(oOrder.nEntryRec)
                    .dDate = oDP.Date(oOrder.nEntryRec)
                    .fPrice = oOrder.fEntryValue

                    ' Must run before Margin is read two lines down, so the leg records the margin
                    ' and exchange rate of this order.
                    oDP.ProfitData.SetCalculatedFields(oOrder.fMargin, oOrder.fEntryExchangeRate)
                    .fExchangeRate = oOrder.fEntryExchangeRate
                    .dMargin = oDP.ProfitData.Margin
                    .nStep = 0
                    .sCondition = SigOrderTypeName(oOrder.nEntryExecution)
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.ProfitData, .fPrice, .fQuantity, True)

                End With
                With oOrder.aoOrderTradePlan(1)
                    .sSymbol = oDP.Symbol
                    .sCountry = oDP.Country
                    .sExchange = oDP.Exchange
                    .nSymbolType = oDP.SymbolType
                    .bMainSymbol = True
                    .fQuantity = -1 * oOrder.aoOrderTradePlan(0).fQuantity
                    .nTBO = oDP.TBO(oOrder.nExitRec)
                    .dDate = oDP.Date(oOrder.nExitRec)
                    .fPrice = oOrder.fExitValue
                    .fExchangeRate = oOrder.fExitExchangeRate
                    .nSymbolType = oDP.SymbolType

                    .dMargin = oDP.ProfitData.Margin
                    .nStep = 1

                    ' The exit condition is "In Trade" when every bit of either mask is present in
                    ' the exit execution. Otherwise it is named from the signal at the signal exit
                    ' record.
                    If (oOrder.nExitExecution And 251658240) = 251658240 Or _
                        (oOrder.nExitExecution And 496) = 496 Then
                        .sCondition = "In Trade"
                    Else
                        .sCondition = SigExitName(anSig(oOrder.nSigExitRec))
                    End If
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.ProfitData, .fPrice, .fQuantity, False)

                End With
                ' Profit comes from the exit price against the entry price, with the direction
                ' taken from the order.
                rProfit = oTradePlans.CalculateProfit(oOrder.aoOrderTradePlan(1).fPrice, oOrder.aoOrderTradePlan(0).fPrice, oDP.ProfitData, oOrder.bLong)
                dTradeCommission = oOrder.aoOrderTradePlan(0).fCommissions + oOrder.aoOrderTradePlan(1).fCommissions
                ' Duration is the difference of TBO values, not of record indexes. For example, a
                ' profit of 2 over 10 units with 252 per year gives ROATE 50.4. With 0.5
                ' commission, ROA is (1.5 / 10) * 252 = 37.8.
                nBarsInTrade = anTBO(oOrder.nExitRec) - anTBO(oOrder.nEntryRec)
                adROATE(nOrderIndex) = rProfit / nBarsInTrade * nNumBarsPerYear
                adROA(nOrderIndex) = (rProfit - dTradeCommission) / nBarsInTrade * nNumBarsPerYear

                nOrderIndex += 1
            Else
                'pair trades, where there are basically two gsppairs as the underlying symbols.
                'First the entry orders are calculated, then the exit orders are calculated.
                oOrder.aoOrderTradePlan(2) = New COrderTradePlan
                ' Pair trades add exit legs 2 and 3 for the same two symbols.
                oOrder.aoOrderTradePlan(3) = New COrderTradePlan

                'entry
                oDP.PairDP1.ProfitData.Calculate(oOrder.nEntryRec, _
                                         oOrder.fEntryPairPrice1, _
                                         oOrder.nEntryRec, _
                                         oOrder.fEntryPairPrice1)

                ' Each pair leg's profit data is calculated at the entry record with the entry
                ' price as both its entry and exit values, then its own margin and rate are
                ' applied. Both entry and exit legs below read the margin, price factor and
                ' exchange rate from this entry-time state.
                oDP.PairDP1.ProfitData.SetCalculatedFields(oDP.PairDP1.ProfitData.Margin, oDP.PairDP1.ProfitData.ExchangeRate)
                oDP.PairDP2.ProfitData.Calculate(oOrder.nEntryRec, _
                                         oOrder.fEntryPairPrice2, _
                                         oOrder.nEntryRec, _
                                         oOrder.fEntryPairPrice2)
                oDP.PairDP2.ProfitData.SetCalculatedFields(oDP.PairDP2.ProfitData.Margin, oDP.PairDP2.ProfitData.ExchangeRate)
                With oOrder.aoOrderTradePlan(0)
                    .sSymbol = oDP.PairDP1.Symbol
                    .sCountry = oDP.PairDP1.Country
                    .sExchange = oDP.PairDP1.Exchange
                    .nSymbolType = oDP.PairDP1.SymbolType
                    ' Leg 0 follows the order's direction.
                    .fQuantity = IIf(oOrder.bLong, 1, -1)
                    .nTBO = oDP.TBO(oOrder.nEntryRec)
                    .dDate = oDP.Date(oOrder.nEntryRec)
                    .fPrice = oOrder.fEntryPairPrice1

                    .dMargin = oDP.PairDP1.ProfitData.Margin
                    .dPriceFactor = oDP.PairDP1.ProfitData.PriceFactor
                    .fExchangeRate = oDP.PairDP1.ProfitData.ExchangeRate
                    .nStep = 0
                    .nLegID = 0
                    .sCondition = SigOrderTypeName(oOrder.nEntryExecution)
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.PairDP1.ProfitData, .fPrice, .fQuantity, True)

                End With
                With oOrder.aoOrderTradePlan(1)
                    .sSymbol = oDP.PairDP2.Symbol
                    .sCountry = oDP.PairDP2.Country
                    .sExchange = oDP.PairDP2.Exchange
                    .nSymbolType = oDP.PairDP2.SymbolType
                    ' Leg 1 takes the opposite direction, sized by the absolute PairWeight2 at the
                    ' signal entry record and rounded to two decimals. For example, a long order
                    ' with weight -1.237 gives -1.24.
                    .fQuantity = CSng(Math.Round(CSng(IIf(Not oOrder.bLong, 1, -1)) * Math.Abs(oDP.PairWeight2(oOrder.nSigEntryRec)), 2))
                    .nTBO = oDP.TBO(oOrder.nEntryRec)
                    .dDate = oDP.Date(oOrder.nEntryRec)
                    .fPrice = oOrder.fEntryPairPrice2
                    .dMargin = oDP.PairDP2.ProfitData.Margin
                    .dPriceFactor = oDP.PairDP2.ProfitData.PriceFactor
                    .fExchangeRate = oDP.PairDP2.ProfitData.ExchangeRate
                    .nStep = 0
                    .nLegID = 1
                    .sCondition = SigOrderTypeName(oOrder.nEntryExecution)
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.PairDP2.ProfitData, .fPrice, .fQuantity, True)
                End With



                ' Exit legs negate the entry quantities and use the exit pair prices.
                With oOrder.aoOrderTradePlan(2)
                    .sSymbol = oDP.PairDP1.Symbol
                    .sCountry = oDP.PairDP1.Country
                    .sExchange = oDP.PairDP1.Exchange
                    .nSymbolType = oDP.PairDP1.SymbolType
                    .fQuantity = -1 * oOrder.aoOrderTradePlan(0).fQuantity
                    .nTBO = oDP.TBO(oOrder.nExitRec)
                    .dDate = oDP.Date(oOrder.nExitRec)
                    .fPrice = oOrder.fExitPairPrice1
                    .dMargin = oDP.PairDP1.ProfitData.Margin
                    .dPriceFactor = oDP.PairDP1.ProfitData.PriceFactor
                    .fExchangeRate = oDP.PairDP1.ProfitData.ExchangeRate
                    .nStep = 1
                    .nLegID = 0

                    If (oOrder.nExitExecution And 251658240) = 251658240 Or _
                        (oOrder.nExitExecution And 496) = 496 Then
                        .sCondition = "In Trade"
                    Else
                        .sCondition = SigExitName(anSig(oOrder.nSigExitRec))

                    End If
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.PairDP1.ProfitData, .fPrice, .fQuantity, False)

                End With
                With oOrder.aoOrderTradePlan(3)
                    .sSymbol = oDP.PairDP2.Symbol
                    .sCountry = oDP.PairDP2.Country
                    .sExchange = oDP.PairDP2.Exchange
                    .nSymbolType = oDP.PairDP2.SymbolType
                    .fQuantity = -1 * oOrder.aoOrderTradePlan(1).fQuantity
                    .nTBO = oDP.TBO(oOrder.nExitRec)
                    .dDate = oDP.Date(oOrder.nExitRec)
                    .fPrice = oOrder.fExitPairPrice2
                    .dMargin = oDP.PairDP2.ProfitData.Margin
                    .dPriceFactor = oDP.PairDP2.ProfitData.PriceFactor
                    .fExchangeRate = oDP.PairDP2.ProfitData.ExchangeRate
                    .nStep = 1
                    .nLegID = 1

                    If (oOrder.nExitExecution And 251658240) = 251658240 Or _
                        (oOrder.nExitExecution And 496) = 496 Then
                        .sCondition = "In Trade"
                    Else
                        .sCondition = SigExitName(anSig(oOrder.nSigExitRec))

                    End If
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.PairDP2.ProfitData, .fPrice, .fQuantity, False)

                End With
                ' Pair profit sums both legs, with the second leg valued in the opposite direction
                ' to the order.
                rProfit = oTradePlans.CalculateProfit(oOrder.aoOrderTradePlan(2).fPrice, oOrder.aoOrderTradePlan(0).fPrice, oDP.PairDP1.ProfitData, oOrder.bLong) + _
                    oTradePlans.CalculateProfit(oOrder.aoOrderTradePlan(3).fPrice, oOrder.aoOrderTradePlan(1).fPrice, oDP.PairDP2.ProfitData, Not oOrder.bLong)
                ' Commissions from all four legs are subtracted for ROA; ROATE leaves them out.
                dTradeCommission = oOrder.aoOrderTradePlan(0).fCommissions + oOrder.aoOrderTradePlan(1).fCommissions + oOrder.aoOrderTradePlan(2).fCommissions + oOrder.aoOrderTradePlan(3).fCommissions
                nBarsInTrade = anTBO(oOrder.nExitRec) - anTBO(oOrder.nEntryRec)
                adROATE(nOrderIndex) = rProfit / nBarsInTrade * nNumBarsPerYear
                adROA(nOrderIndex) = (rProfit - dTradeCommission) / nBarsInTrade * nNumBarsPerYear

                nOrderIndex += 1

            End If
        Next


        ' The orders, now holding their trade plan legs, are passed on with both return arrays for
        ' the final trade plan calculation.
        oTradePlans.CalculateTradePlanOrders(anTBO, _
                                             nNumBarsPerYear, _
                                             oDP.ProfitData, _
                                             aoOrders, _
                                             adROA, _
                                             adROATE, _
                                             nNumOrders)
        oTradePlans = Nothing
        CreateOrders = False
    End Function
#End Region

End Class
