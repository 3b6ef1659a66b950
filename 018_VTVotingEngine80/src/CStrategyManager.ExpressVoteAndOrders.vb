' Tallies the strategy runs' signals into one voted signal set, applies money management to it,
' and turns trade orders back into per-record signal arrays. VoteStrategiesExpress runs the
' ranking block, then the voting block, then the stops block over a wrapper signal object, and
' copies the result back into the caller's signals. ApplyStrategyStops takes a strategy's stops,
' trade-plans or fulcrum block and produces its first order. FindOrder, CopyOrder and AdjustOrder
' locate, realign and merge orders into destination arrays whose filled records must stay in
' ascending order.
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTUtility80
Imports VTUtility80.modProfit
Imports VTUtility80.modSignals

Partial Public Class CStrategyManager
	Inherits CStrategyBlockBase
	Implements VTUtility80.IStrategyManager

    ''' <summary>
    ''' Picks the first block that exists in this order: stops, then trade plans, then fulcrum. It
    ''' returns False when the strategy has none of them or when the chosen block produces no order.
    ''' On success it returns the first order through oOrder and that order's exit record through
    ''' nLastExitRec.
    ''' </summary>
    Private Function ApplyStrategyStops(ByVal oStrategy As CStrategyMain, ByVal oDP As CNSDPBase, ByVal anSig() As Int32, ByVal nNumSig As Integer, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As VTBase80.INSSymbol, ByVal oResult As VTBase80.CVotingResultBase, ByRef nLastExitRec As Integer, ByRef oOrder As VTBase80.COrderStrategy) As Boolean

        ' The same data provider is used as a COTDPBase so the block calls can read its bar time
        ' array and trade-period bar count.
        Dim oDPIntra As COTDPBase = oDP
        Dim nNumOrders As Integer
        ' The array has room for two orders, but only element 0 is ever read back.
        Dim aoOrder(1) As COrderStrategy
        Dim moStopsStrategy As CBlockStops
        Dim moTradePlansStrategy As CBlockTradePlans
        Dim moFulcrumStrategy As CBlockFulcrum
        Dim bCacheExits As Boolean
        Dim bReversingSignals As Boolean
        Dim bOneOrderOnly As Boolean

        'Try to evaluate the stops block of the voting strategy
        moStopsStrategy = oStrategy.GetStopsBlock
        ' The nested checks mean a trade-plans or fulcrum block is looked at only when there is no
        ' stops block.
        If moStopsStrategy Is Nothing Then
            moTradePlansStrategy = oStrategy.GetTradePlansBlock
            If moTradePlansStrategy Is Nothing Then
                'Try to evaluate the fulcrum block of the voting strategy
                moFulcrumStrategy = oStrategy.GetFulcrumBlock
                If moFulcrumStrategy Is Nothing Then
                    'If the voting strategy does not have market exposure, then do not add it
                    Return False
                End If
            End If
        End If

        ' The block settings changed below are shared state on the strategy's blocks, so Finally
        ' restores them even if applying the block throws.
        Try
            'Evaluate the stops block of the voting strategy
            If Not moStopsStrategy Is Nothing Then
                'Prepare the voting strategy stops block for the tests
                bReversingSignals = moStopsStrategy.ReversingSignals
                bCacheExits = moStopsStrategy.CacheExits
                ' Exit caching is turned off for this run; the saved value and ResetCache in
                ' Finally put the stops block back afterwards.
                moStopsStrategy.CacheExits = False

                moStopsStrategy.ReversingSignals = mbExitOnReversingSignals
                ' The last record is nStartRec + nNumRec - 1, so a start of 100 with 50 records
                ' evaluates records 100 through 149.
                nNumOrders = moStopsStrategy.ApplyStops(oDP, oDPIntra.ArrTBO, oDP.ArrClose, oDPIntra.TradePeriodPC.NumBarsPerYear, tSettings.tCommissions, anLongScore, anShortScore, anSig, Nothing, nNumSig, aoOrder, nStartRec, nStartRec + nNumRec - 1, mbUseReinforcingSignals, False, moStopsStrategy.MechanicalExits, True)
            ElseIf Not moTradePlansStrategy Is Nothing Then
                'Evaluate the plans block of the voting strategy
                'Prepare the voting strategy plans block for the tests
                bOneOrderOnly = moTradePlansStrategy.OneOrderOnly
                ' The block is forced to produce a single order, which matches the caller reading
                ' only the first one.
                moTradePlansStrategy.OneOrderOnly = True

                nNumOrders = moTradePlansStrategy.ApplyPlan(oDP, oDPIntra, oDPIntra.ArrTBO, oDP.ArrClose, oDPIntra.TradePeriodPC.NumBarsPerYear, tSettings.tCommissions, anLongScore, anShortScore, anSig, Nothing, nNumSig, aoOrder, nStartRec, nStartRec + nNumRec - 1, moTradePlansStrategy.MechanicalExits)
            Else
                'Evaluate the fulcrum block of the voting strategy
                'Prepare the voting strategy fulcrum block for the tests
                bOneOrderOnly = moFulcrumStrategy.OneOrderOnly
                moFulcrumStrategy.OneOrderOnly = True

                nNumOrders = moFulcrumStrategy.ApplyPlan(oDP, oDPIntra, oDPIntra.ArrTBO, oDP.ArrClose, oDPIntra.TradePeriodPC.NumBarsPerYear, tSettings.tCommissions, anLongScore, anShortScore, anSig, Nothing, nNumSig, aoOrder, nStartRec, nStartRec + nNumRec - 1, moFulcrumStrategy.MechanicalExits)
            End If
        Finally
            ' The branch chosen here mirrors the one taken in Try, so each saved value goes back
            ' to the block it was taken from.
            If Not moStopsStrategy Is Nothing Then
                'Restore the state of the voting strategy stops block
                moStopsStrategy.ReversingSignals = bReversingSignals
                moStopsStrategy.CacheExits = bCacheExits
                ' Clears whatever the stops block cached during this run, after its caching
                ' setting has been restored.
                moStopsStrategy.ResetCache()
            ElseIf Not moTradePlansStrategy Is Nothing Then
                moTradePlansStrategy.OneOrderOnly = bOneOrderOnly
            Else
                moFulcrumStrategy.OneOrderOnly = bOneOrderOnly
            End If
        End Try

        ' The check comes after the Finally block, so the block settings are restored even when no
        ' order results.
        If nNumOrders = 0 Then
            Return False
        End If

        ' Only the first order is returned, and its exit record lets the caller keep later entries
        ' from overlapping it.
        oOrder = aoOrder(0)
        nLastExitRec = oOrder.nExitRec
        Return True
    End Function

    ''' <summary>
    ''' Returns False when no run has voted signals, or when nothing is left after voting or after
    ''' money management. The order of blocks matters: ranking, then voting, then stops. Stops run
    ''' on a copy whose first child is the voted set, and the copy's signals are then written back
    ''' into oSignals.
    ''' </summary>
    Private Function VoteStrategiesExpress(ByVal aoStrategyRun() As TypeStrategyRun, ByVal nNumRun As Integer, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As VTBase80.INSSymbol, ByVal oResult As VTBase80.CVotingResultBase, ByRef oSignals As VTBase80.CVotingSignalsBase) As Boolean

        Dim nSig As Integer
        Dim nRun As Integer
        Dim bValid As Boolean
        Dim nDir() As Integer
        Dim nSignals As Integer
        Dim vLabel() As String
        Dim nLine As Integer
        Dim lVotedDir() As Integer
        Dim lSignal() As Integer
        Dim nNumVotedSources As Integer
        Dim vSources() As String
        Dim vSubSource() As String
        Dim nFind As Integer
        Dim oNewSignals As VTBase80.CVotingSignalsBase

        ' Each run's signals become a child of oSignals; bValid turns True as soon as any run has
        ' at least one voted signal at this periodicity and compression.
        For nRun = 0 To nNumRun - 1
            'Transfer the signals into the voting record type
            oSignals.ChildSignals(nRun) = aoStrategyRun(nRun).moSignals
            If aoStrategyRun(nRun).moSignals.NumVotedSignals(nPeriodicity, nCompression) > 0 Then
                bValid = True
            End If
        Next nRun

        'Check if there is at least one valid signal
        If Not bValid Then Return False

        'Perform the voting of strategies using the ranking block
        moRanking.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals)

        'Perform the voting of strategies using the voting block
        moVote.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals)

        'Save the internal signals of the voting
        nSignals = oSignals.VotedSignals(nPeriodicity, nCompression, Nothing, nDir, Nothing, Nothing)
        ' nDir and vSources are captured from the voting result before money management changes
        ' oSignals.
        If nSignals = 0 Then
            Return False
        End If

        'Save the labels of the internal signals
        nNumVotedSources = oSignals.VotedSignalsSource(nPeriodicity, nCompression, vSources)

        'Apply money management
        oNewSignals = New CVotingSignals(msUniqueID, True, False, False, oSignals.NumChildSignals + 1)
        ' The wrapper has one more child than oSignals: child 0 is the voted set itself and every
        ' original child moves up one slot.
        oSignals.CopyTo(oNewSignals, False, False, False)
        oNewSignals.ChildSignals(0) = oSignals
        For nRun = 0 To oSignals.NumChildSignals - 1
            oNewSignals.ChildSignals(nRun + 1) = oSignals.ChildSignals(nRun)
        Next nRun

        ' A result object is fetched for this manager's ID and the symbol, used only by the stops
        ' block, and disposed right after.
        oResult = moResultsMgr.GetResult(msUniqueID, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
        moStops.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oNewSignals)
        oResult.Dispose()
        ' The stops output replaces oSignals, so the signal count and directions are read again
        ' below.
        oNewSignals.CopyTo(oSignals, True, True, True)
        nSignals = oSignals.VotedSignals(nPeriodicity, nCompression, lSignal, lVotedDir, Nothing, Nothing)
        If nSignals = 0 Then
            Return False
        End If

        'Process the labels
        ReDim vLabel(nSignals - 1)
        ' Labels start empty, and a line's signal gets the &H3000000 bits added when
        ' MakeFullSignal returns True for it.
        For nLine = 0 To nSignals - 1
            vLabel(nLine) = ""
            'If the line signal is on all the lines but the actual strategy source, set it to all
            If MakeFullSignal(lSignal(nLine)) Then
                lSignal(nLine) = lSignal(nLine) Or &H3000000
            End If
        Next nLine

        For nSig = 0 To nNumVotedSources - 1
            ' A source such as "A|B|C|D" splits into four parts, so its label becomes "B (+2)";
            ' sources with no "|" get no label.
            vSubSource = vSources(nSig).Split(New Char() {"|"c})
            If vSubSource.Length > 1 Then
                If vSubSource.Length - 2 > 0 Then
                    vSubSource(1) = vSubSource(1) & " (+" & vSubSource.Length - 2 & ")"
                End If
                ' Array.BinarySearch needs lVotedDir sorted ascending; a miss gives a negative
                ' index and that source's label is skipped.
                nFind = Array.BinarySearch(Of Integer)(lVotedDir, nDir(nSig))
                If nFind >= 0 Then
                    vLabel(nFind) = vSubSource(1)
                End If
            End If
        Next nSig

        'Save signals
        oSignals.SetVoteLineSource(nPeriodicity, nCompression, nSignals, vLabel)
        Return True
    End Function

    ''' <summary>
    ''' Scans backwards from nSigRec to nSigRec - nTolerance, clamped at zero, and returns the index
    ''' of the first order whose signal-entry record matches. It returns -1 for a null array or when
    ''' nothing matches.
    ''' </summary>
    Private Function FindOrder(ByVal nSigRec As Integer, ByVal nTolerance As Integer, ByVal aoOrders() As VTBase80.COrderStrategy) As Integer
        Dim i As Integer
        Dim nSig As Integer
        Dim nNumOrders As Integer
        Dim nFirst As Integer

        If aoOrders Is Nothing Then
            Return -1
        End If

        nNumOrders = aoOrders.Length
        ' For example, nSigRec 3 with a tolerance of 5 scans records 3, 2, 1 and 0.
        nFirst = Math.Max(0, nSigRec - nTolerance)
        For nSig = nSigRec To nFirst Step -1
            For i = 0 To nNumOrders - 1
                With aoOrders(i)
                    ' VB's And binds tighter than Or, so trade-plan orders match only at nSigRec
                    ' itself, while other orders may match anywhere in the tolerance window.
                    If (StrComp(.sSource, CBlockTradePlans.BlockName, CompareMethod.Text) <> 0 Or StrComp(.sSource, CBlockTradePlans.BlockName, CompareMethod.Text) = 0 And nSig = nSigRec) And (.nSigEntryRec = nSig) Then
                        Return i
                    End If
                End With
            Next i
        Next nSig
        Return -1
    End Function

    ''' <summary>
    ''' Appends one order's entry, intermediate and exit records to the destination arrays. A record
    ''' equal to the last stored one is merged into that slot instead of getting a new one, so
    ''' orders must arrive in ascending record order. The caller must size the arrays so nNumDstRec
    ''' can grow. nRec ends at the last record written.
    ''' </summary>
    Private Sub CopyOrder(ByVal sStrategy As String, _
                          ByVal oOrder As VTBase80.COrderStrategy, _
                          ByVal anSrcSig() As Int32, _
                          ByVal anLongSrcScore() As Short, _
                          ByVal anShortSrcScore() As Short, _
                          ByRef nRec As Integer, _
                          ByRef anDstSig() As Int32, _
                          ByRef anDstRec() As Integer, _
                          ByRef anLongDstScore() As Short, _
                          ByRef anShortDstScore() As Short, _
                          ByRef anDstStrategy() As String, _
                          ByRef nNumDstRec As Integer)

        Dim nLastRec As Integer
        Dim nSig As Integer

        ' With an empty destination the last record is -1, so the first record always opens a new
        ' slot.
        If nNumDstRec > 0 Then
            nLastRec = anDstRec(nNumDstRec - 1)
        Else
            nLastRec = -1
        End If
        With oOrder
            ' If the signal entry equals the last stored record, its bits are merged into that
            ' slot; for example, a last stored record of 10 and an nSigEntryRec of 10 adds no
            ' slot.
            If .nSigEntryRec > nLastRec Then
                nNumDstRec += 1
                nLastRec = .nSigEntryRec
            End If
            ' For a long order &H1 is cleared, otherwise &H2, before the source's &H7 bits at the
            ' signal-entry record are ORed in.
            If .bLong Then
                anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) And Not &H1
            Else
                anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) And Not &H2
            End If
            anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) Or (anSrcSig(.nSigEntryRec) And &H7)
            anLongDstScore(.nSigEntryRec) = anLongSrcScore(.nSigEntryRec)
            anShortDstScore(.nSigEntryRec) = anShortSrcScore(.nSigEntryRec)
            anDstRec(nNumDstRec - 1) = .nSigEntryRec
            anDstStrategy(nNumDstRec - 1) = sStrategy
            nRec = .nSigEntryRec

            ' A delayed entry gets its own slot, unless it equals the last stored record, and only
            ' its scores are copied here.
            If .nEntryRec > .nSigEntryRec Then
                If .nEntryRec > nLastRec Then
                    nNumDstRec += 1
                    nLastRec = .nEntryRec
                End If
                anLongDstScore(.nEntryRec) = anLongSrcScore(.nEntryRec)
                anShortDstScore(.nEntryRec) = anShortSrcScore(.nEntryRec)
                anDstRec(nNumDstRec - 1) = .nEntryRec
                anDstStrategy(nNumDstRec - 1) = sStrategy
                nRec = .nEntryRec
            End If
            ' The &HF133800 bits are read at the entry record and ORed into whichever slot holds
            ' the entry.
            anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) Or (anSrcSig(.nEntryRec) And &HF133800)

            ' Records after the entry, up to the signal exit, that carry &H600 bits are copied.
            ' The slot is overwritten, not ORed, with just those bits.
            For nSig = .nEntryRec + 1 To .nSigExitRec
                If (anSrcSig(nSig) And &H600) <> 0 Then
                    If nSig > nLastRec Then
                        nNumDstRec += 1
                        nLastRec = nSig
                    End If
                    anDstSig(nNumDstRec - 1) = anSrcSig(nSig) And &H600
                    anLongDstScore(nSig) = anLongSrcScore(nSig)
                    anShortDstScore(nSig) = anShortSrcScore(nSig)
                    anDstRec(nNumDstRec - 1) = nSig
                    anDstStrategy(nNumDstRec - 1) = sStrategy
                    nRec = nSig
                End If
            Next nSig

            ' Exit records are copied only when nExitExecution is non-zero.
            If .nExitExecution Then
                If .nSigExitRec > nLastRec Then
                    nNumDstRec += 1
                    nLastRec = .nSigExitRec
                End If
                anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) Or (anSrcSig(.nSigExitRec) And &H7F0)
                anDstRec(nNumDstRec - 1) = .nSigExitRec
                anDstStrategy(nNumDstRec - 1) = sStrategy
                nRec = .nSigExitRec

                ' A delayed exit gets its own slot; either way the &HF0C0000 bits at the exit
                ' record are ORed into the current last slot.
                If .nExitRec > .nSigExitRec Then
                    If .nExitRec > nLastRec Then
                        nNumDstRec += 1
                        nLastRec = .nExitRec
                    End If
                    anDstRec(nNumDstRec - 1) = .nExitRec
                    anDstStrategy(nNumDstRec - 1) = sStrategy
                    nRec = .nExitRec
                End If
                anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) Or (anSrcSig(.nExitRec) And &HF0C0000)
            End If
        End With
    End Sub

    'This function adjust the order signal record and returns false if the new order signal is in conflict with the last order record.
    Private Function AdjustOrder(ByRef oOrder As VTBase80.COrderStrategy, ByVal oDP As VTBase80.CNSDPBase, ByVal anSig() As Int32, ByVal nCrtRec As Integer, ByVal oProfitData As VTBase80.IProfitData, ByVal tCommissions As VTBase80.TypeTradeCommissions, ByVal nLastExitRec As Integer) As Boolean
        Dim i As Integer
        Dim nSig As Integer
        Dim nFirstRec As Integer
        Dim nLastRec As Integer
        Dim oDPIntra As VTBase80.IOTDP
        Dim tProfit As modProfit.TypeProfit

        'Check if the entry is done after the last exit at the time of buy
        If oOrder.nEntryRec <= nLastExitRec Then
            ' An entry on or before the previous order's exit would overlap it, so the order is
            ' rejected.
            Return False
        End If

        'Check if the entry is done after the time of buy
        If oOrder.nSigEntryRec >= nCrtRec Then
            ' A signal entry at or after the current record needs no adjustment.
            Return True
        End If

        'Adjust the time of buy and put all relevant signals in the time of buy
        nSig = anSig(nCrtRec)
        anSig(nCrtRec) = anSig(oOrder.nSigEntryRec)
        anSig(oOrder.nSigEntryRec) = 0
        oOrder.nSigEntryRec = nCrtRec
        ' An entry earlier than nCrtRec is moved to nCrtRec and repriced at that bar's close.
        If oOrder.nEntryRec < nCrtRec Then
            'Adjust the time of buy and put all relevant signals in the time of buy
            anSig(nCrtRec) = anSig(nCrtRec) Or anSig(oOrder.nEntryRec)
            anSig(oOrder.nEntryRec) = 0
            'Adjust the buy price in case of the open, relevant signals and profit simulation
            oOrder.nEntryRec = nCrtRec
            oOrder.fEntryValue = oDP.Close(oOrder.nEntryRec)
            ' Entry and exit are both given as the new bar, so the profit data yields the exchange
            ' rate and margin for that point.
            oProfitData.Calculate(oOrder.nEntryRec, oOrder.fEntryValue, oOrder.nEntryRec, oOrder.fEntryValue)
            'Get entry exchange rate
            oOrder.fEntryExchangeRate = oProfitData.ExchangeRate
            oOrder.fMargin = oProfitData.Margin
            oDPIntra = oDP
            'Evaluate the profits
            If ((oOrder.fEntryValue <> 0) And (oOrder.fExitValue <> 0)) Then
                Call tProfit.Calculate(oDPIntra.ArrTBO, oDPIntra.TradePeriodPC.NumBarsPerYear, oProfitData, tCommissions, oOrder)
            End If
            'Move the tick switch date to the new entry rec if needed
            If oOrder.aoOrderTradePlan IsNot Nothing Then
                For i = 0 To oOrder.aoOrderTradePlan.Length - 1
                    ' Trade-plan steps dated before the new entry bar take that bar's time, date
                    ' and close.
                    If oOrder.aoOrderTradePlan(i).nTBO < oDPIntra.TBO(nCrtRec) Then
                        oOrder.aoOrderTradePlan(i).nTBO = oDPIntra.TBO(nCrtRec)
                        oOrder.aoOrderTradePlan(i).dDate = oDPIntra.Date(nCrtRec)
                        oOrder.aoOrderTradePlan(i).fPrice = oDPIntra.Close(nCrtRec)
                    End If
                Next i
            End If
        ElseIf oOrder.nEntryRec = nCrtRec Then
            ' When the entry already sits at nCrtRec, the bits it had before the move are ORed
            ' back in.
            anSig(nCrtRec) = anSig(nCrtRec) Or nSig
        End If

        'Make sure that all intermediary signals are set in the range
        nFirstRec = Math.Min(oOrder.nEntryRec, oOrder.nSigEntryRec)
        nLastRec = Math.Max(oOrder.nExitRec, oOrder.nSigExitRec)
        Return nLastRec >= nFirstRec
    End Function
End Class
