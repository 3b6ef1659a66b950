' Holds entry filtering, exit pricing and re-entry handling for a stop block, all working on one
' signal bit array, anSig, indexed by bar. IsValidEntry checks an entry's direction and intraday
' time window. CalcExitOrder picks an exit bar and price for the chosen execution mode, maps
' calculated periods onto their base-periodicity data, writes exit bits into anSig and fills the
' order. PrepareReEntryExecution fills mtReEntryExecution.afOptParam from a saved result, from
' optimization through OptimizeReEntry and its ReEntryOptimizator callback, or from defaults.
' ApplyReEntryRules reads those parameters, so they must be set before it runs.
Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTUtility80
Imports System.Runtime.Serialization

Partial Public Class CBlockStops
    Inherits CStrategyBlockBase
    Implements System.IDisposable
    Implements System.Runtime.Serialization.ISerializable
    'Properties

#Region "Entry Execution"
    ''' <summary>
    ''' Entries pass the time check only inside the intraday window from open plus nMinsAfterOpen to
    ''' close minus nMinsBeforeClose, both ends inclusive. For example, open 9:30 with 15 minutes
    ''' gives 9:45, and close 16:00 with 10 minutes gives 15:50, so a 9:40 bar is rejected.
    ''' </summary>
    Private Function IsValidEntry(ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal oDP As CNSDPBase, ByRef adDate() As Date, ByRef oTP As INSTradePeriodPC, ByRef nMinsAfterOpen As Integer, ByRef nMinsBeforeClose As Integer) As Boolean
        Dim bValid As Boolean
        Dim dAfterTime As Date
        Dim dBeforeCloseTime As Date
        ' These sentinels make a side whose minute count is zero never reject a bar.
        dAfterTime = Date.MinValue
        dBeforeCloseTime = Date.MaxValue
        ' With entries disabled, every entry is accepted before direction or time is checked.
        If (mbUseEntries = False) Then
            Return True
        End If
        ' enuBoth admits either direction; otherwise only the matching long or short setting
        ' passes.
        bValid = (bLong = True And (mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth Or mtEntryExecution.mnEnterTrades = enumEnterTrades.enuLongs)) Or _
                    (bLong = False And (mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth Or mtEntryExecution.mnEnterTrades = enumEnterTrades.enuShorts))

        If bValid = False Then
            Return False
        End If

        ' Only intraday data has open and close times to compare against.
        If Not oDP.Periodicity = enuPeriodicity.nspIntraday Then
            Return True 'No times to compare on daily
        End If
        If nMinsAfterOpen = 0 And nMinsBeforeClose = 0 Then
            Return True 'No times to compare
        End If
        If nMinsAfterOpen <> 0 Then
            dAfterTime = oTP.MakeOpenDate(adDate(nEntryRec))
            dAfterTime = dAfterTime.AddMinutes(nMinsAfterOpen)
        End If
        If nMinsBeforeClose <> 0 Then
            dBeforeCloseTime = oTP.MakeCloseDate(adDate(nEntryRec))
            dBeforeCloseTime = dBeforeCloseTime.AddMinutes(-nMinsBeforeClose)
        End If

        Return (adDate(nEntryRec) >= dAfterTime And adDate(nEntryRec) <= dBeforeCloseTime)
    End Function

#End Region


#Region "Exit Execution"


    ''' <summary>
    ''' Returns True when an exit is found for the position signalled at nSigRec, evaluated at bar
    ''' nRec. On success it sets nExitRec, fills the price, masks and exchange rate on oOrder, and
    ''' marks anSig. bEndOfData forces an exit at nEnd at its close.
    ''' </summary>
    Private Function CalcExitOrder(ByVal bLong As Boolean, ByVal nExecution As enumExitExecution, ByVal oDP As CNSDPBase, ByVal anSig() As Integer, ByVal nRec As Integer, ByVal nEnd As Integer, ByVal nSigRec As Integer, ByVal bEndOfData As Boolean, ByRef fLossLevel As Single, ByRef sLossStop As String, ByRef fProfitLevel As Single, ByRef sProfitStop As String, _
                                   ByVal asStops() As String, ByVal afStopLevels() As Single, ByVal abStopActive() As Boolean, _
                                   ByRef nExitRec As Integer, ByRef oOrder As COrderStrategy) As Boolean
        Dim bFoundExit As Boolean
        Dim nCurrentBar As Integer
        Dim oBase As COTDPBase
        Dim nBaseEnd As Integer
        Dim nBaseRec As Integer
        Dim nBaseSigRec As Integer
        Dim nExeSigRec As Integer
        Dim nExeExitRec As Integer
        Dim nExeRec As Integer
        Dim fStopLevel As Single
        Dim nExitExecution As Integer
        Dim dCurrentTime As Date
        Dim dBaseDate As Date
        Dim oBaseCalc As CNSDPBase
        Dim dEndDate As Date

        bFoundExit = False


        ' For a calculated period, prices come from the underlying base-periodicity series. Each
        ' record index is turned into a date and found again in that series.
        If oDP.Period.Calculated Then
            If nSigRec = 433 Then
                nSigRec = nSigRec
            End If

            oBase = oDP
            ' The exit is evaluated only when nRec is at or past the last record sharing its date,
            ' when that last record is nEnd, or at end of data. Any other bar returns False with
            ' nothing changed.
            nBaseRec = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oBase, nRec)
            If nRec >= nBaseRec Then
            ElseIf nBaseRec = nEnd Then
            ElseIf bEndOfData Then
            Else
                Return False
            End If

            ' This is the base-periodicity series that all prices below are read from in
            ' calculated mode.
            oBaseCalc = oDP.GetDP(enuDPConfirmation.None, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
            If oBaseCalc Is Nothing Then Return False

            ' The signal bar is first moved to the last record of its date, then found in the base
            ' series by its close date. A miss in either step stops the exit.
            nBaseSigRec = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oBase, nSigRec)
            If nBaseSigRec < 0 Then Return False
            dBaseDate = oDP.CloseDate(nBaseSigRec)
            nExeSigRec = oBaseCalc.FindRecordByDate(dBaseDate)
            If nExeSigRec < 0 Then Return False
            If nExeSigRec > oBaseCalc.NumRec - 1 Then Return False

            ' The current bar and the end bar are mapped the same way, giving nExeRec for stop
            ' checks and nBaseEnd for end-of-data pricing.
            dCurrentTime = oDP.CloseDate(nRec)
            nExeRec = oBaseCalc.FindRecordByDate(dCurrentTime)
            dEndDate = oDP.CloseDate(nEnd)
            nBaseEnd = oBaseCalc.FindRecordByDate(dEndDate)

            If nExeRec < 0 Then Return False
            If nExeSigRec < 0 Then Return False
            If nBaseEnd < 0 Then Return False

        Else
            ' Without a calculated period, both series are the same data, so indexes carry over
            ' unchanged.
            oBaseCalc = oDP
            nExeRec = nRec
            nBaseEnd = nEnd
            nExeSigRec = nSigRec
        End If

        ' At end of data the execution switch is skipped, and the end-of-data block below sets the
        ' exit instead.
        If bEndOfData = False Then
            Select Case nExecution
                ' Fills at the signal bar's close and exits on the signal bar itself.
                Case enumExitExecution.enuMarketOnClose
                    oOrder.fExitValue = oBaseCalc.Close(nExeSigRec)
                    oOrder.fExitPairPrice1 = oBaseCalc.PairPrice1(enuPrice.Close, oBaseCalc.Date(nExeSigRec))
                    oOrder.fExitPairPrice2 = oBaseCalc.PairPrice2(enuPrice.Close, oBaseCalc.Date(nExeSigRec))
                    nExitExecution = TradeExecution.enuTrade + TradeExecution.enuClose
                    nExitRec = nSigRec
                    bFoundExit = True
                Case enumExitExecution.enuMarketReversal
                    oOrder.fExitValue = oBaseCalc.Close(nExeSigRec)
                    oOrder.fExitPairPrice1 = oBaseCalc.PairPrice1(enuPrice.Close, oBaseCalc.Date(nExeSigRec))
                    oOrder.fExitPairPrice2 = oBaseCalc.PairPrice2(enuPrice.Close, oBaseCalc.Date(nExeSigRec))
                    nExitExecution = TradeExecution.enuTrade + TradeExecution.enuClose
                    nExitRec = nSigRec
                    bFoundExit = True
                ' Exits at the open of the bar after nRec, which needs that bar to lie within
                ' nEnd; otherwise no exit is found. In calculated mode the price still comes from
                ' the base record of the signal date.
                Case enumExitExecution.enuMarketOnCloseThruStop
                    If nRec + 1 <= nEnd Then
                        nExitRec = nRec + 1
                        nExitExecution = TradeExecution.enuTrade + TradeExecution.enuOpen

                        If oDP.Period.Calculated Then
                            nExeExitRec = nExeSigRec
                        Else
                            nExeExitRec = nExitRec
                        End If

                        oOrder.fExitValue = oBaseCalc.Open(nExeExitRec)
                        oOrder.fExitPairPrice1 = oBaseCalc.PairPrice1(enuPrice.Open, oBaseCalc.Date(nExeExitRec))
                        oOrder.fExitPairPrice2 = oBaseCalc.PairPrice2(enuPrice.Open, oBaseCalc.Date(nExeExitRec))
                        bFoundExit = True
                    End If
                ' Same next-bar rule, but in calculated mode the price is the close of the base
                ' record of the signal date, not an open.
                Case enumExitExecution.enuMarketOnOpen
                    If nRec + 1 <= nEnd Then
                        nExitRec = nRec + 1
                        nExitExecution = TradeExecution.enuTrade + TradeExecution.enuOpen
                        If oDP.Period.Calculated Then
                            nExeExitRec = nExeSigRec
                            If nExeExitRec < 0 Then Return False
                            oOrder.fExitValue = oBaseCalc.Close(nExeExitRec)
                            oOrder.fExitPairPrice1 = oBaseCalc.PairPrice1(enuPrice.Close, oBaseCalc.Date(nExeExitRec))
                            oOrder.fExitPairPrice2 = oBaseCalc.PairPrice2(enuPrice.Close, oBaseCalc.Date(nExeExitRec))
                        Else
                            nExeExitRec = nExitRec
                            oOrder.fExitValue = oBaseCalc.Open(nExeExitRec)
                            oOrder.fExitPairPrice1 = oBaseCalc.PairPrice1(enuPrice.Open, oBaseCalc.Date(nExeExitRec))
                            oOrder.fExitPairPrice2 = oBaseCalc.PairPrice2(enuPrice.Open, oBaseCalc.Date(nExeExitRec))
                        End If

                        bFoundExit = True
                    End If
                ' The loss stop is checked first, and the profit stop only when the loss stop did
                ' not trigger. If neither stop has a name, no exit is possible here.
                Case enumExitExecution.enuStopMarket
                    If sLossStop.Length = 0 And sProfitStop.Length = 0 Then
                        Exit Select
                    End If
                    If sLossStop.Length > 0 Then
                        ' A positive level is tested against the current base bar's open, high and
                        ' low. The order side is Not bLong because the exit trades against the
                        ' position. A zero or negative level on a named stop means exit at the
                        ' next bar's open.
                        If fLossLevel > 0 Then
                            bFoundExit = CheckStopMarketOrder(Not bLong, fLossLevel, oBaseCalc.Open(nExeRec), oBaseCalc.High(nExeRec), oBaseCalc.Low(nExeRec), fStopLevel)
                            If bFoundExit = True Then
                                nExitRec = nRec
                                nExitExecution = TradeExecution.enuTrade + TradeExecution.enuStopMarket
                                oOrder.fExitValue = fStopLevel
                            End If
                        ElseIf nRec + 1 <= nEnd Then
                            nExitRec = nRec + 1
                            nExitExecution = TradeExecution.enuTrade + TradeExecution.enuOpen
                            If oDP.Period.Calculated Then
                                nExeExitRec = nExeSigRec
                                If nExeExitRec < 0 Then Return False
                            Else
                                nExeExitRec = nExitRec
                            End If
                            oOrder.fExitValue = oBaseCalc.Open(nExeExitRec)
                            oOrder.fExitPairPrice1 = oBaseCalc.PairPrice1(enuPrice.Open, oBaseCalc.Date(nExeExitRec))
                            oOrder.fExitPairPrice2 = oBaseCalc.PairPrice2(enuPrice.Open, oBaseCalc.Date(nExeExitRec))
                            bFoundExit = True
                        End If
                    End If
                    If sProfitStop.Length > 0 And bFoundExit = False Then
                        If fProfitLevel > 0 Then
                            ' The profit side uses a limit-order check instead of a stop-market
                            ' check, with the same next-open fallback for a non-positive level.
                            bFoundExit = CheckLimitOrder(Not bLong, fProfitLevel, oBaseCalc.Open(nExeRec), oBaseCalc.High(nExeRec), oBaseCalc.Low(nExeRec), fStopLevel)
                            If bFoundExit = True Then
                                nExitRec = nRec
                                nExitExecution = TradeExecution.enuTrade + TradeExecution.enuStopLimit
                                oOrder.fExitValue = fStopLevel
                            End If
                        ElseIf nRec + 1 <= nEnd Then
                            nExitRec = nRec + 1
                            nExitExecution = TradeExecution.enuTrade + TradeExecution.enuOpen
                            If oDP.Period.Calculated Then
                                nExeExitRec = nExeSigRec
                                If nExeExitRec < 0 Then Return False
                            Else
                                nExeExitRec = nExitRec
                            End If
                            oOrder.fExitValue = oBaseCalc.Open(nExeExitRec)
                            oOrder.fExitPairPrice1 = oBaseCalc.PairPrice1(enuPrice.Open, oBaseCalc.Date(nExeExitRec))
                            oOrder.fExitPairPrice2 = oBaseCalc.PairPrice2(enuPrice.Open, oBaseCalc.Date(nExeExitRec))
                            bFoundExit = True
                        End If
                    End If

                ' An unknown execution mode returns False before anSig or the order is touched.
                Case Else
                    Return False
            End Select

        End If

        ' When no exit is found, or at end of data, and nRec has reached nEnd, the current stop
        ' names, levels and active flags are attached to the order.
        If bFoundExit = False Or bEndOfData = True Then
            If nRec >= nEnd Then
                If Not asStops Is Nothing Then
                    If asStops.Length > 0 Then
                        oOrder.asStops = asStops
                        oOrder.afStopLevels = afStopLevels
                        oOrder.abStopActive = abStopActive
                    End If
                End If
            End If
        End If

        ' End of data overrides any exit found above: the exit moves to nEnd at the close of the
        ' matching base record.
        If bEndOfData = True Then
            nExitRec = nEnd
            nExitExecution = TradeExecution.enuTrade + TradeExecution.enuEndOfData
            oOrder.fExitValue = oBaseCalc.Close(nBaseEnd)
            oOrder.fExitPairPrice1 = oBaseCalc.PairPrice1(enuPrice.Close, oBaseCalc.Date(nBaseEnd))
            oOrder.fExitPairPrice2 = oBaseCalc.PairPrice2(enuPrice.Close, oBaseCalc.Date(nBaseEnd))
        End If


        ' Only when every bit of this mask is set on nEnd are those bits added to the execution
        ' code and the long and short signal bits at nEnd swapped.
        If (anSig(nEnd) And 496) = 496 Then 'Opposite signal exists
            nExitExecution = nExitExecution Or 496
            If (anSig(nEnd) And enumSignalMasks.enuSigLMask) <> 0 Then
                anSig(nEnd) = anSig(nEnd) And (Not enumSignalMasks.enuSigLMask)
                anSig(nEnd) = anSig(nEnd) Or enumSignalMasks.enuSigSMask 'Short signals are nornally New Trends
            ElseIf (anSig(nEnd) And enumSignalMasks.enuSigSMask) <> 0 Then
                anSig(nEnd) = anSig(nEnd) And (Not enumSignalMasks.enuSigSMask)
                anSig(nEnd) = anSig(nEnd) Or enumSignalMasks.enuSigLMask
            End If
        ElseIf bFoundExit = False And bEndOfData = True Then
            If (anSig(nEnd) And enumSignalMasks.enuSigLMask) <> 0 Then
                anSig(nEnd) = anSig(nEnd) And (Not enumSignalMasks.enuSigLMask)
            ElseIf (anSig(nEnd) And enumSignalMasks.enuSigSMask) <> 0 Then
                anSig(nEnd) = anSig(nEnd) And (Not enumSignalMasks.enuSigSMask)
            End If

        End If

        If bFoundExit = True Or bEndOfData = True Then
            ' If the order's entry signal bar differs from nSigRec, active and exit bits are
            ' cleared from nSigRec up to the bar before the exit, so earlier marks do not remain
            ' inside the trade.
            If oOrder.nSigEntryRec <> nSigRec Then
                For nCurrentBar = nSigRec To nExitRec - 1
                    anSig(nCurrentBar) = anSig(nCurrentBar) And (Not (enumSignalMasks.enuSigActive Or enumSignalMasks.enuExitMask))
                Next nCurrentBar
            End If
            oOrder.nSigExitRec = nSigRec
            oOrder.nSigExitMask = anSig(nSigRec)
            oOrder.nExitRec = nExitRec
            oOrder.nExitExecution = nExitExecution
            If bLong = True Then
                ' Longs get enuExitMask and shorts get enuExitSMask, each combined with the
                ' execution code. The order then stores the resulting mask.
                anSig(nExitRec) = anSig(nExitRec) Or enumSignalMasks.enuExitMask Or nExitExecution 'Exit a Long
            Else
                anSig(nExitRec) = anSig(nExitRec) Or enumSignalMasks.enuExitSMask Or nExitExecution 'Exit a Short
            End If
            oOrder.nExitMask = anSig(nExitRec)

            ' SetExchangeRate must run for the exit bar before ExchangeRate is read into the
            ' order.
            oDP.ProfitData.SetExchangeRate(nExitRec, oOrder.fExitValue)
            oOrder.fExitExchangeRate = oDP.ProfitData.ExchangeRate
        End If
        Return (bFoundExit)
    End Function
#End Region



    ''' <summary>
    ''' Returns the incoming bOptimize ORed with whether an optimization ran successfully. It
    ''' returns False at once when re-entry is disabled.
    ''' </summary>
    Private Function PrepareReEntryExecution(ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal tSettings As TypeAnalyzeSettings, ByVal oProfitData As IProfitData, ByVal bOptimize As Boolean, ByVal nPass As enuNeuralNetworkPass, ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByVal nNumSig As Integer, ByVal nBegBT As Integer, ByVal nLenBT As Integer, ByVal nBegFT As Integer, ByVal nLenFT As Integer) As Boolean
        Dim sLevel As String

        If mtReEntryExecution.mnExecution = enumReEntryExecution.enuNone Then Return False


        If mtReEntryExecution.bOptimize = True Then
            sLevel = oDP.Period.DescriptionTL()

            ' Optimization runs when the caller forces it or no saved result loads. When a result
            ' loads and bOptimize is False, nothing here changes afOptParam.
            If (bOptimize = True Or CStrategyBlockUtils.LoadResult(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "ReEntry", mtReEntryExecution.msName, tSettings, mtReEntryExecution.afOptParam) = False) Then
                ' With no backtest bars there is nothing to optimize over, so defaults are copied
                ' instead.
                If nLenBT > 0 Then
                    If nPass <> enuNeuralNetworkPass.enuNone Then
                        ' The progress text differs when collecting samples for a neural network
                        ' pass.
                        goProcess.ProcessMajor = String.Format("{0}: Collecting Samples...", oDP.Symbol)
                    Else
                        goProcess.ProcessMajor = String.Format("{0} {1}: Optimizing re-entry execution {2} {3}...", oDP.Symbol, msStrategyDisplayName, msUniqueID, sLevel)
                    End If

                    ' The OR keeps a True already passed in by the caller.
                    bOptimize = bOptimize Or OptimizeReEntry(oDP, oSymbol, anSig, anLongScore, anShortScore, nBegBT, nLenBT)
                    CStrategyBlockUtils.SaveResult(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "ReEntry", mtReEntryExecution.msName, tSettings, mtReEntryExecution.afOptParam)
                Else
                    mtReEntryExecution.afDefParam.CopyTo(mtReEntryExecution.afOptParam, 0)
                End If
            End If
        Else
            'No Optimization so just use the defaults
            mtReEntryExecution.afDefParam.CopyTo(mtReEntryExecution.afOptParam, 0)

        End If

        Return bOptimize

    End Function


#Region "ReEntry Optimization"
    ''' <summary>
    ''' Optimizes the re-entry parameters on a copy of the data cut at nStartRec + nNumRec. Each
    ''' parameter's min, max, increment and default come from mtReEntryExecution. The
    ''' ReEntryOptimizator callback installs each candidate, and the chosen parameters are copied
    ''' into afOptParam. Returns the optimizer's result.
    ''' </summary>
    Private Function OptimizeReEntry(ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer) As Boolean
        Dim bFoundExit As Boolean
        Dim nEnd As Integer
        Dim oDPStrat As COTDPBase
        Dim afParams() As Single
        Dim nJ As Integer
        Dim oOptimizeArgs As New SortedList

        Try
            bFoundExit = False

            nEnd = nStartRec + nNumRec

            ' The copy ends at nEnd, so optimization sees no bars beyond the backtest range.
            oDPStrat = CType(oDP, CDP).Copy(nEnd)

            ReDim afParams(mtReEntryExecution.mnNumParam - 1)

            If gtsOptimize.TraceInfo = True Then
                For nJ = 0 To mtReEntryExecution.mnNumParam - 1
                Next nJ
            End If

            bFoundExit = COptimizator.OptimizeMultiParams(Me, True, oDPStrat, oSymbol, anSig, anLongScore, anShortScore, nEnd, True, nStartRec, nNumRec, mtReEntryExecution.mnOptimizeBy, mtReEntryExecution.abOptimize, mtReEntryExecution.afMinParam, mtReEntryExecution.afMaxParam, mtReEntryExecution.afIncParam, mtReEntryExecution.afDefParam, afParams, mtReEntryExecution.mnNumParam, AddressOf ReEntryOptimizator, oOptimizeArgs)

            ' afParams must hold mnNumParam values, matching the size set by ReDim above.
            afParams.CopyTo(mtReEntryExecution.afOptParam, 0)

            If gtsOptimize.TraceInfo = True Then
                For nJ = 0 To mtReEntryExecution.mnNumParam - 1
                Next nJ
            End If


        Catch ex As Exception
            Throw ex
        End Try
        Return bFoundExit
    End Function


    ''' <summary>
    ''' Optimizer callback that copies each candidate parameter set into afOptParam, so evaluations
    ''' read the candidate through the same fields ApplyReEntryRules uses. It always returns True
    ''' and leaves anSig unchanged.
    ''' </summary>
    Private Function ReEntryOptimizator(ByRef anSig() As Integer, ByRef nNumSig As Integer, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oListArgs As SortedList, ByVal afParams() As Single) As Boolean
        Dim nJ As Integer

        For nJ = 0 To mtReEntryExecution.mnNumParam - 1
            mtReEntryExecution.afOptParam(nJ) = afParams(nJ)
        Next nJ

        ReEntryOptimizator = True

        Exit Function

    End Function
#End Region

    ''' <summary>
    ''' Decides whether bar nRec starts a re-entry, using afOptParam(0) as the maximum re-entry
    ''' count, afOptParam(1) as the maximum closed loss and afOptParam(2) as the maximum bar span
    ''' since the first entry. On success it increments nNumReEntry, sets nReEntryRec and
    ''' bReEntryLong, and marks anSig.
    ''' </summary>
    Private Function ApplyReEntryRules(ByVal alTBO() As Integer, ByVal nNumBarsPerYear As Integer, ByVal afClose() As Single, ByVal oProfitData As IProfitData, ByVal bLong As Boolean, ByRef anSig() As Integer, ByVal nRec As Integer, ByVal nEnd As Integer, ByVal nFirstEntryRec As Integer, ByRef nReEntryRec As Integer, ByRef nNumReEntry As Integer, ByRef bReEntryLong As Boolean) As Boolean
        Dim tPLStats As TypeProfitStats


        If nRec > nEnd Then Return False

        If mtReEntryExecution.mnExecution = enumReEntryExecution.enuNone Then Return False

        ' With afOptParam(0) = 2, a third attempt (nNumReEntry = 2) is refused.
        If nNumReEntry >= mtReEntryExecution.afOptParam(0) Then Return False

        ' With first entry at bar 100 and afOptParam(2) = 10, bar 110 gives 10 >= 10 and is
        ' refused.
        If nRec - nFirstEntryRec >= mtReEntryExecution.afOptParam(2) Then Return False


        ' Refused only when every bit of this mask is set on the bar.
        If (anSig(nRec) And 251658240) = 251658240 Then
            Return False 'Up and down can wipe each other out when looking at trends
        End If


        If nRec > nFirstEntryRec Then
            ' Stats cover bars nFirstEntryRec through nRec inclusive, hence the +1 count. A net of
            ' -500 against a limit of 300 gives 500 > 300, so the re-entry is refused.
            tPLStats.Calculate(anSig, afClose, alTBO, nNumBarsPerYear, oProfitData, nFirstEntryRec, nRec - nFirstEntryRec + 1)
            'Closed Loss
            If -tPLStats.fTotalNet > mtReEntryExecution.afOptParam(1) Then
                Return False
            End If
        End If

        ' The counter and bar are updated before the mode check, and the mode decides how anSig is
        ' marked.
        nNumReEntry = nNumReEntry + 1
        nReEntryRec = nRec
        If mtReEntryExecution.mnExecution = enumReEntryExecution.enuReEnter Then
            If bLong = True Then
                ' Re-entering keeps the direction: the opposite signal bit is cleared and the
                ' same-side bit plus the re-entry bit are set.
                anSig(nReEntryRec) = (anSig(nReEntryRec) And (Not enumSignalMasks.enuSigSMask)) Or enumSignalMasks.enuSigLMask Or enumSignalMasks.enuReEntryMask
            Else
                anSig(nReEntryRec) = (anSig(nReEntryRec) And (Not enumSignalMasks.enuSigLMask)) Or enumSignalMasks.enuSigSMask Or enumSignalMasks.enuReEntryMask
            End If
            bReEntryLong = bLong
        ElseIf mtReEntryExecution.mnExecution = enumReEntryExecution.enuReverse Then
            If bLong = True Then
                ' Reversing clears the same-side bit and the re-entry bit, then sets the opposite
                ' side and the reverse bit, so bReEntryLong flips.
                anSig(nReEntryRec) = (anSig(nReEntryRec) And (Not enumSignalMasks.enuSigLMask) And (Not enumSignalMasks.enuReEntryMask)) Or enumSignalMasks.enuSigSMask Or enumSignalMasks.enuReverseMask
            Else
                anSig(nReEntryRec) = (anSig(nReEntryRec) And (Not enumSignalMasks.enuSigSMask) And (Not enumSignalMasks.enuReEntryMask)) Or enumSignalMasks.enuSigLMask Or enumSignalMasks.enuReverseMask
            End If
            bReEntryLong = (Not bLong)
        Else
            Return False
        End If

        Return True
    End Function

End Class
