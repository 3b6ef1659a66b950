' Turns raw wave signals into trades by finding where each position exits and rewriting the signal
' array to match. ApplyPureStops asks every stop in mcolStops for its exit and keeps the earliest
' one. CalculateExit packs that result into a tPSTD record, with fill prices moved to the exit
' bar's open where a level was gapped through. TradeCalculate takes a tPSTD record, lets
' generated, reversing and all-trades exits end the trade sooner, clears the signals inside the
' trade and marks the exit bar. GetStops, DoAssistant and DoVoteProbe are the public entry points
' for running the stops, listing their parameters and probing one bar. The matExits cache is keyed
' by symbol, bar count, end record, period and the last bar's prices, and entries older than
' fifteen seconds are freed.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports VTBase80
Imports System.Math
Imports VTUtility80
Imports VTIndicators80
Imports VTVBA80
Imports VTLanguage80

Partial Public Class CBlockStops
    Inherits CStrategyBlockBase
    Implements IDisposable, Runtime.Serialization.ISerializable

#Region " Variables "

    'Stop Caching

    'Modeled Stops

#End Region 'Variables

#Region " Pure Stops "

    ''' <summary>
    ''' Settles one trade that starts at nEntryRec. It first copies the stop result from tExits into
    ''' the ByRef outputs. It then runs three checks, each of which can move nExitRec to an earlier
    ''' bar. Next it rewrites the signals between entry and exit. Finally it ORs the exit flags onto
    ''' the exit bar and sets nState for the caller. On return nEntryRec equals the exit bar, so the
    ''' caller's next trade starts from there.
    ''' </summary>
    Private Sub TradeCalculate(ByVal bLong As Boolean, ByVal bUseRepeatingSignals As Boolean, ByVal bAllTrades As Boolean, ByVal nExitExecution As enumExitExecution, ByVal oDP As CNSDPBase, ByVal nEnd As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef tExits As tPSTD, ByRef fLossLevel As Single, ByRef sLossStop As String, ByRef fProfitLevel As Single, ByRef sProfitStop As String, ByRef anSig() As Integer, ByVal anExitSig() As Integer, ByRef nState As enuSignalState, ByRef asStops() As String, ByRef afStopLevels() As Single, ByRef abStopActive() As Boolean)
        Dim i As Integer
        Dim nEntrySig As Integer
        Dim fPrc As Single

        ' nEntrySig holds the exit signal kind, not an entry signal. The checks below may replace
        ' it, and it decides which branch marks the exit bar.
        nEntrySig = tExits.sigExit
        nExitRec = tExits.nBarExit
        fLossLevel = tExits.fLossLevel
        sLossStop = tExits.sLossStop
        fProfitLevel = tExits.fProfitLevel
        sProfitStop = tExits.sProfitStop
        asStops = tExits.asStops
        afStopLevels = tExits.afStopLevels
        abStopActive = tExits.abStopActive

        'Code for generated stop -- moved from StrategyBlockGenerate (CStrategyGenerateStop class file) ** START **
        'look for exit from generated stops, need to check them before reversing signals or other stops
        'because these should take priority if it needs to exit the trade early.
        If anExitSig IsNot Nothing Then
            ' Uses the separate anExitSig array rather than anSig. On a hit, nExitRec moves to
            ' that bar and fPrc holds the close of that bar, which becomes both the loss and the
            ' profit level.
            If GeneratedStop(bLong, oDP, anExitSig, nEntryRec, nExitRec, nEntrySig, fPrc) Then
                'Do NOT check for overriden Reversing Sig Exit. Gen Stop exit takes precedent!
                fLossLevel = fPrc
                fProfitLevel = fPrc
                sLossStop = "Generated Exit"
                sProfitStop = "Generated Exit"
            End If
        End If
        'Code for generated stop -- moved from StrategyBlockGenerate (CStrategyGenerateStop class file) ** END **

        If mbReversingSignals Then
            ' Scans only up to the nExitRec left by the generated-stop check. An opposite signal
            ' therefore wins only if it comes on or before that bar; on a tie it overwrites the
            ' labels. Its price is 0, so both levels become 0.
            If ReversingSignalStop(bLong, oDP, anSig, nEntryRec, nExitRec, nEntrySig, fPrc) Then
                'Do NOT check for overriden Reversing Sig Exit. Pure Stop exit takes precedent!
                fLossLevel = fPrc
                fProfitLevel = fPrc
                sLossStop = "Reversing Signals"
                sProfitStop = "Reversing Signals"
            End If
        End If

        If bAllTrades Then
            ' Runs last and sees the nExitRec narrowed by both earlier checks. If a same-direction
            ' signal comes on or before that bar, it replaces the exit with price 0.
            If AllTradesStop(bLong, oDP, anSig, nEntryRec, nExitRec, nEntrySig, fPrc) Then
                'Do NOT check for overriden All Trades Exit.  Pure Stop exit takes precedent!
                fLossLevel = fPrc
                fProfitLevel = fPrc
                sLossStop = "All Trades"
                sProfitStop = "All Trades"
            End If
        End If

        ' Every bar strictly inside the trade is cleared, so no new entries appear while the
        ' position is open. The only exceptions are same-direction signals, which become repeats
        ' when bUseRepeatingSignals is set, or stay as plain signals when only bAllTrades is set.
        ' For example, with entry 10 and exit 14, bars 11 to 13 are rewritten.
        For i = nEntryRec + 1 To nExitRec - 1
            If bLong Then
                If bUseRepeatingSignals And anSig(i) = enuSignal.BuySignal Then
                    anSig(i) = enuSignal.BuyRepeat
                ElseIf bAllTrades And anSig(i) = enuSignal.BuySignal Then
                    anSig(i) = enuSignal.BuySignal
                Else
                    anSig(i) = 0
                End If
            Else
                If bUseRepeatingSignals And anSig(i) = enuSignal.SellSignal Then
                    anSig(i) = enuSignal.SellRepeat
                ElseIf bAllTrades And anSig(i) = enuSignal.SellSignal Then
                    anSig(i) = enuSignal.SellSignal
                Else
                    anSig(i) = 0
                End If
            End If
        Next i
        ' The comparisons below test the whole value of anSig(nExitRec), not one bit. A bar that
        ' already carries any other flag therefore gets only the stop flag and no reverse entry.
        If nEntrySig = StopSignal.BuyStop Then 'stopped at end of a buy entry
            ' A same-bar reverse entry is added only when the exit is neither stop-market nor
            ' market-on-open. The opposite side must also be allowed by
            ' mtEntryExecution.mnEnterTrades. Otherwise the position goes flat.
            If nExitExecution <> enumExitExecution.enuStopMarket And nExitExecution <> enumExitExecution.enuMarketOnOpen Then 'add short entry on same bar
                If bLong And anSig(nExitRec) = enuSignal.SellSignal And (mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth Or mtEntryExecution.mnEnterTrades = enumEnterTrades.enuShorts) Then
                    anSig(nExitRec) = anSig(nExitRec) Or enuSignal.StopSignal Or enuSignal.SellSignal
                    nState = enuSignalState.InShort
                ElseIf Not bLong And anSig(nExitRec) = enuSignal.BuySignal And (mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth Or mtEntryExecution.mnEnterTrades = enumEnterTrades.enuLongs) Then
                    anSig(nExitRec) = anSig(nExitRec) Or enuSignal.StopSignal Or enuSignal.BuySignal
                    nState = enuSignalState.InLong
                Else
                    anSig(nExitRec) = anSig(nExitRec) Or enuSignal.StopSignal
                    nState = enuSignalState.None
                End If
            Else
                anSig(nExitRec) = anSig(nExitRec) Or enuSignal.StopSignal
                nState = enuSignalState.None
            End If
        ElseIf nEntrySig = StopSignal.SellStop Then 'stopped at end of a sell entry
            If nExitExecution <> enumExitExecution.enuStopMarket And nExitExecution <> enumExitExecution.enuMarketOnOpen Then 'add short entry on same bar
                If bLong And anSig(nExitRec) = enuSignal.BuySignal And (mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth Or mtEntryExecution.mnEnterTrades = enumEnterTrades.enuLongs) Then
                    anSig(nExitRec) = anSig(nExitRec) Or enuSignal.StopSignalShort Or enuSignal.BuySignal
                    nState = enuSignalState.InLong
                ElseIf Not bLong And anSig(nExitRec) = enuSignal.SellSignal And (mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth Or mtEntryExecution.mnEnterTrades = enumEnterTrades.enuShorts) Then
                    anSig(nExitRec) = anSig(nExitRec) Or enuSignal.StopSignalShort Or enuSignal.SellSignal
                    nState = enuSignalState.InShort
                Else
                    anSig(nExitRec) = anSig(nExitRec) Or enuSignal.StopSignalShort
                    nState = enuSignalState.None
                End If
            Else
                anSig(nExitRec) = anSig(nExitRec) Or enuSignal.StopSignalShort
                nState = enuSignalState.None
            End If
        ElseIf nEntrySig = 496 Then 'stopped at end of an all trades exit
            Dim nExit As Integer = 0
            If (anSig(nExitRec) And enuSignal.PLSig) = 0 Then
                nExit = &HF000000
            End If
            If bLong Then
                ' When the exit bar holds exactly a fresh same-direction signal, it is kept and
                ' also flagged as a repeat. The opposite-direction bit is cleared afterwards, so
                ' the bar can never reverse the trade.
                If anSig(nExitRec) = enuSignal.BuySignal Then
                    anSig(nExitRec) = anSig(nExitRec) Or enuSignal.BuyRepeat Or 496 Or nExit
                Else
                    ' On the long side, the &HF000000 bits are added only when PLSig is clear.
                    ' Because nExit is already 0 when PLSig is set, both branches give the same
                    ' result.
                    If (anSig(nExitRec) And enuSignal.PLSig) = 0 Then
                        anSig(nExitRec) = anSig(nExitRec) Or 496 Or nExit
                    Else
                        anSig(nExitRec) = anSig(nExitRec) Or 496
                    End If
                End If
                anSig(nExitRec) = anSig(nExitRec) And Not enuSignal.SellSignal
            Else
                If anSig(nExitRec) = enuSignal.SellSignal Then
                    anSig(nExitRec) = anSig(nExitRec) Or enuSignal.SellRepeat Or 496 Or nExit
                Else
                    anSig(nExitRec) = anSig(nExitRec) Or 496 Or nExit
                End If
                anSig(nExitRec) = anSig(nExitRec) And Not enuSignal.BuySignal
            End If
        Else 'Risk Management stops which allow the trade to REENTER
            ' Any other exit kind is ORed into the bar and leaves the position flat. Unlike the
            ' two stop-signal branches, it never opens a same-bar reverse entry.
            anSig(nExitRec) = anSig(nExitRec) Or nEntrySig
            nState = enuSignalState.None
        End If

        nEntryRec = nExitRec
    End Sub

    ''' <summary>
    ''' Returns True at the first bar from nEntryRec through nExitBar whose WaveSig-masked signal is
    ''' the opposite direction. On a hit it sets nExitBar to that bar, sets nSigExit to ReversalStop
    ''' and gives exit price 0. The entry bar itself is included in the scan. On a miss the ByRef
    ''' values stay unchanged.
    ''' </summary>
    Private Function ReversingSignalStop(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByRef anSig() As Integer, ByVal nEntryRec As Integer, ByRef nExitBar As Integer, ByRef nSigExit As Integer, ByRef fPrcExit As Single) As Boolean
        Dim nBar As Integer
        Dim nSig As Integer

        If bLong Then
            nSig = enuSignal.SellSignal
        Else
            nSig = enuSignal.BuySignal
        End If

        For nBar = nEntryRec To nExitBar
            If (anSig(nBar) And WaveSig) = nSig Then
                nSigExit = StopSignal.ReversalStop
                nExitBar = nBar
                fPrcExit = 0.0!
                Return True
            End If
        Next nBar

        Return False
    End Function

    ''' <summary>
    ''' Works like ReversingSignalStop but looks for a same-direction signal and starts one bar
    ''' after entry. This way the entry's own signal never ends the trade.
    ''' </summary>
    Private Function AllTradesStop(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByRef anSig() As Integer, ByVal nEntryRec As Integer, ByRef nExitBar As Integer, ByRef nSigExit As Integer, ByRef fPrcExit As Single) As Boolean
        Dim nBar As Integer
        Dim nSig As Integer

        If bLong Then
            nSig = enuSignal.BuySignal
        Else
            nSig = enuSignal.SellSignal
        End If

        For nBar = nEntryRec + 1 To nExitBar
            If (anSig(nBar) And WaveSig) = nSig Then
                nSigExit = StopSignal.AllTradesStop
                nExitBar = nBar
                fPrcExit = 0.0!
                Return True
            End If
        Next nBar

        Return False
    End Function

    ''' <summary>
    ''' Matches when any bit of the stop-plus-signal mask is set, not all of them. VB treats a
    ''' nonzero And result as True. The exit price is the close of the matching bar. oDP must not be
    ''' Nothing when a match is found.
    ''' </summary>
    Private Function GeneratedStop(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByRef anSig() As Integer, ByVal nEntryRec As Integer, ByRef nExitBar As Integer, ByRef nSigExit As Integer, ByRef fPrcExit As Single) As Boolean
        Dim nBar As Integer
        Dim nSig As Integer

        If bLong Then
            nSig = enuSignal.StopSignal Or enuSignal.BuySignal
        Else
            nSig = enuSignal.StopSignalShort Or enuSignal.SellSignal
        End If

        For nBar = nEntryRec + 1 To nExitBar
            If anSig(nBar) And nSig Then
                nSigExit = StopSignal.GeneratedStop
                nExitBar = nBar
                fPrcExit = oDP.Close(nExitBar)
                Return True
            End If
        Next nBar

        Return False
    End Function

    ''' <summary>
    ''' Runs every configured stop for one trade and stores the outcome in tPSTD. Entry price is the
    ''' entry bar's close. A level of 0 or less means no price. It becomes 0, or the exit bar's
    ''' close when the exit kind is 496. Positive levels are moved to the exit bar's open when that
    ''' open already lies past them.
    ''' </summary>
    Private Sub CalculateExit(ByVal nCache As Integer, ByRef tPSTD As tPSTD, ByVal oDP As CNSDPBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal nEndRec As Integer, ByVal fEntryValue As Single, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        Dim abStopActive() As Boolean
        Dim afStopLevels() As Single
        Dim asStops() As String
        Dim fLossLevel As Single
        Dim fProfitLevel As Single
        Dim nExitRec As Integer, nSigExit As enuStops
        Dim sLossStop As String, sProfitStop As String

        ApplyPureStops(mcolStops, oDP, bLong, nEntryRec, nEndRec, anLongAdvisor, anShortAdvisor, nSigExit, nExitRec, fLossLevel, sLossStop, fProfitLevel, sProfitStop, fEntryValue, asStops, afStopLevels, abStopActive)

        If bLong Then
            tPSTD.fPrcEntry = oDP.Close(nEntryRec)
            If fLossLevel <= 0.0! Then
                If nSigExit = 496 Then
                    tPSTD.fLossLevel = oDP.Close(nExitRec)
                Else
                    tPSTD.fLossLevel = 0.0!
                End If
            Else
                ' This handles a long stop gapped through. For example, with a loss level of 50
                ' and an exit-bar open of 48, the fill becomes 48, because the price opened below
                ' the stop.
                If fLossLevel > oDP.Open(nExitRec) Then
                    tPSTD.fLossLevel = oDP.Open(nExitRec)
                Else
                    tPSTD.fLossLevel = fLossLevel
                End If
            End If
            tPSTD.sLossStop = sLossStop
            If fProfitLevel <= 0.0! Then
                If nSigExit = 496 Then
                    tPSTD.fProfitLevel = oDP.Close(nExitRec)
                Else
                    tPSTD.fProfitLevel = 0.0!
                End If
            Else
                ' This handles a long target gapped past. For example, with a profit level of 55
                ' and an exit-bar open of 57, the fill becomes 57.
                If fProfitLevel < oDP.Open(nExitRec) Then
                    tPSTD.fProfitLevel = oDP.Open(nExitRec)
                Else
                    tPSTD.fProfitLevel = fProfitLevel
                End If
            End If
            tPSTD.sProfitStop = sProfitStop
            tPSTD.nBarEntry = nEntryRec
            tPSTD.nBarExit = nExitRec
            tPSTD.nBarSigEntry = nEntryRec
            tPSTD.nBarSigExit = nExitRec
            tPSTD.sigExit = nSigExit
            tPSTD.nRec = 0
            tPSTD.asStops = asStops
            tPSTD.afStopLevels = afStopLevels
            tPSTD.abStopActive = abStopActive
        Else
            tPSTD.fPrcEntry = oDP.Close(nEntryRec)
            If fLossLevel <= 0.0! Then
                If nSigExit = 496 Then
                    tPSTD.fLossLevel = oDP.Close(nExitRec)
                Else
                    tPSTD.fLossLevel = 0.0!
                End If
            Else
                ' The short side mirrors the long side. A buy-back loss level below the open, such
                ' as 50 against an open of 52, fills at 52. A profit level above the open fills at
                ' the open.
                If fLossLevel < oDP.Open(nExitRec) Then
                    tPSTD.fLossLevel = oDP.Open(nExitRec)
                Else
                    tPSTD.fLossLevel = fLossLevel
                End If
            End If
            tPSTD.sLossStop = sLossStop
            If fProfitLevel <= 0.0! Then
                If nSigExit = 496 Then
                    tPSTD.fProfitLevel = oDP.Close(nExitRec)
                Else
                    tPSTD.fProfitLevel = 0.0!
                End If
            Else
                If fProfitLevel > oDP.Open(nExitRec) Then
                    tPSTD.fProfitLevel = oDP.Open(nExitRec)
                Else
                    tPSTD.fProfitLevel = fProfitLevel
                End If
            End If
            tPSTD.sProfitStop = sProfitStop
            tPSTD.nBarEntry = nEntryRec
            tPSTD.nBarExit = nExitRec
            tPSTD.nBarSigEntry = nEntryRec
            tPSTD.nBarSigExit = nExitRec
            tPSTD.sigExit = nSigExit
            tPSTD.nRec = 0
            tPSTD.asStops = asStops
            tPSTD.afStopLevels = afStopLevels
            tPSTD.abStopActive = abStopActive
        End If
    End Sub

    ''' <summary>
    ''' Asks each stop in oColStops, in sorted order, for its exit, and keeps the one on the
    ''' earliest bar. Ties on the same bar are settled by level. For each stop, asStops,
    ''' afStopLevels and abStopActive receive its name, its larger next level and its active flag.
    ''' If no stop fires, nExitRec stays nEndRec and nSigExit stays WaveSignals.
    ''' </summary>
    Private Sub ApplyPureStops(ByVal oColStops As SortedList, _
                               ByVal oDP As CNSDPBase, _
                               ByVal bLong As Boolean, _
                               ByVal nEntryRec As Integer, _
                               ByVal nEndRec As Integer, _
                               ByVal anLongAdvisor() As Short, _
                               ByVal anShortAdvisor() As Short, _
                               ByRef nSigExit As enuStops, _
                               ByRef nExitRec As Integer, _
                               ByRef fLossLevel As Single, _
                               ByRef sLossStop As String, _
                               ByRef fProfitLevel As Single, _
                               ByRef sProfitStop As String, _
                               ByVal fEntryValue As Single, _
                               ByRef asStops() As String, _
                               ByRef afStopLevels() As Single, _
                               ByRef abStopActive() As Boolean)
        Dim j As Integer, nMinEndRec As Integer
        Dim oStop As CStopBase
        Dim tStrategy As TypeStopInfo
        Dim tExitInfo As VTBase80.INSStops.TypeExitInfo
        Dim bEnterAtClose As Boolean

        fLossLevel = 0.0!
        fProfitLevel = 0.0!
        sLossStop = ""
        sProfitStop = ""

        ' nMinEndRec is the earliest exit seen so far. It starts at the end record, so a stop that
        ' exits later than that is ignored.
        nExitRec = nEndRec
        nMinEndRec = nExitRec
        tExitInfo.nExitBar = nExitRec
        nSigExit = enuStops.WaveSignals
        bEnterAtClose = (mtExitExecution.mnExecution = enumExitExecution.enuMarketOnCloseThruStop)

        ' The three output arrays have one slot per stop. With an empty collection they become
        ' empty arrays, because ReDim to -1 gives zero elements.
        ReDim asStops(oColStops.Count - 1)
        ReDim afStopLevels(oColStops.Count - 1)
        ReDim abStopActive(oColStops.Count - 1)

        For j = 0 To oColStops.Count - 1
            'Frame 4 -
            tStrategy = oColStops.GetByIndex(j)

            'Calculate the Next Day's Stop(se), & the current Adjusted Next Day's Stop(se)
            '------------------------------------------------------------------------------
            tExitInfo.bActive = False 'reset active state of stop
            ' Only nExitBar is set before the loop. Each stop therefore receives whatever nExitBar
            ' the previous stop left in tExitInfo, while the level and signal fields are cleared
            ' here for every stop.
            tExitInfo.fNextLossLevel = 0.0!
            tExitInfo.fNextProfitLevel = 0.0!
            tExitInfo.fCurrentLossLevel = 0.0!
            tExitInfo.fCurrentProfitLevel = 0.0!
            tExitInfo.nSigExit = 0
            oStop = tStrategy.oStop
            oStop.CalculateExit(bLong, oDP, goIndiLib, nEntryRec, fEntryValue, bEnterAtClose, anLongAdvisor, anShortAdvisor, tExitInfo)
            asStops(j) = oStop.Name
            ' Reports the larger of the two next-bar levels, so a stop with only one level set
            ' shows that level.
            afStopLevels(j) = CSng(Math.Max(tExitInfo.fNextLossLevel, tExitInfo.fNextProfitLevel))
            abStopActive(j) = tExitInfo.bActive

            'Determine if Stop[se] is/are exited on this bar per above rules
            '---------------------------------------------------------------
            If tExitInfo.nSigExit <> 0 Then
                ' A strictly earlier exit replaces everything kept so far. The side is chosen as
                ' loss whenever a loss level is present or no profit level is, and the other side
                ' is cleared.
                If tExitInfo.nExitBar < nMinEndRec Then
                    nMinEndRec = tExitInfo.nExitBar
                    nSigExit = tExitInfo.nSigExit
                    If tExitInfo.fCurrentLossLevel > 0.0! Or tExitInfo.fCurrentProfitLevel <= 0.0! Then
                        fLossLevel = tExitInfo.fCurrentLossLevel
                        sLossStop = tStrategy.oStop.Name
                        fProfitLevel = 0.0!
                        sProfitStop = ""
                    Else
                        fProfitLevel = tExitInfo.fCurrentProfitLevel
                        sProfitStop = tStrategy.oStop.Name
                        fLossLevel = 0.0!
                        sLossStop = ""
                    End If
                ElseIf tExitInfo.nExitBar = nMinEndRec Then
                    ' The first stop to land on the current earliest bar is taken without
                    ' comparison. This covers the case where that bar is still nEndRec and
                    ' nSigExit is still WaveSignals. The unused side is left as it was, which is
                    ' zero at that point.
                    If nSigExit = enuStops.WaveSignals Then 'First Stop is taken
                        nSigExit = tExitInfo.nSigExit
                        If tExitInfo.fCurrentLossLevel > 0.0! Or tExitInfo.fCurrentProfitLevel <= 0.0! Then
                            fLossLevel = tExitInfo.fCurrentLossLevel
                            sLossStop = tStrategy.oStop.Name
                        Else
                            fProfitLevel = tExitInfo.fCurrentProfitLevel
                            sProfitStop = tStrategy.oStop.Name
                        End If
                    ElseIf tExitInfo.fCurrentLossLevel <> 0.0! Or tExitInfo.fCurrentProfitLevel <> 0.0! Then
                        ' A later stop on the same bar replaces a level only when it exits sooner
                        ' in price. For a long loss the higher stop wins; for example, 97 beats
                        ' 95. For a short loss the lower one wins. For a long profit the lower
                        ' target wins, and for a short profit the higher one does.
                        If tExitInfo.fCurrentLossLevel > 0.0! Or tExitInfo.fCurrentProfitLevel <= 0.0! Then
                            If bLong Then
                                If fLossLevel = 0.0! Or tExitInfo.fCurrentLossLevel > fLossLevel Then
                                    fLossLevel = tExitInfo.fCurrentLossLevel
                                    nSigExit = tExitInfo.nSigExit
                                    sLossStop = tStrategy.oStop.Name
                                End If
                            Else
                                If fLossLevel = 0.0! Or tExitInfo.fCurrentLossLevel < fLossLevel Then
                                    fLossLevel = tExitInfo.fCurrentLossLevel
                                    nSigExit = tExitInfo.nSigExit
                                    sLossStop = tStrategy.oStop.Name
                                End If
                            End If
                        Else
                            If bLong Then
                                If fProfitLevel = 0.0! Or tExitInfo.fCurrentProfitLevel < fProfitLevel Then
                                    fProfitLevel = tExitInfo.fCurrentProfitLevel
                                    nSigExit = tExitInfo.nSigExit
                                    sProfitStop = tStrategy.oStop.Name
                                End If
                            Else
                                If fProfitLevel = 0.0! Or tExitInfo.fCurrentProfitLevel > fProfitLevel Then
                                    fProfitLevel = tExitInfo.fCurrentProfitLevel
                                    nSigExit = tExitInfo.nSigExit
                                    sProfitStop = tStrategy.oStop.Name
                                End If
                            End If
                        End If
                    Else
                        'Do nothing - stop is not lit for this bar
                    End If
                Else
                    'Do nothing - signal is past rec of next currently known exit 
                End If
            End If
        Next j

        nExitRec = nMinEndRec
    End Sub

    ''' <summary>
    ''' Returns the Stop column of the last enabled, non-deleted row. It returns an empty string
    ''' when there is no such row. Earlier enabled rows are overwritten, not joined.
    ''' </summary>
    Private Function GetStopDetails(ByVal dtStopsTable As DataTable) As String
        Dim oRow As DataRow
        Dim sReturn As String = ""

        For Each oRow In dtStopsTable.Rows
            If oRow.RowState <> DataRowState.Deleted Then
                If CBool(oRow("Enabled")) Then
                    sReturn = CStr(oRow("Stop"))
                End If
            End If
        Next oRow

        Return sReturn
    End Function

    ''' <summary>
    ''' Runs the stops live from record nRec to the last bar and fills aoOrders. It first decides
    ''' whether to optimize, gets the optimization intervals, then prepares and applies the stops in
    ''' that order. oDP must also be a COTDPBase, or the CType cast throws.
    ''' </summary>
    Public Sub GetStops(ByVal oDP As CNSDPBase, _
                        ByVal anSig() As Integer, _
                        ByVal anLongScore() As Short, _
                        ByVal anShortScore() As Short, _
                        ByVal nRec As Integer, _
                        ByVal oSymbol As INSSymbol, _
                        ByVal tSettings As TypeAnalyzeSettings, _
                        ByVal oResult As CVotingResultBase, _
                        ByRef aoOrders() As COrderStrategy)
        Dim sNativeEx As String = String.Empty
        Dim bOptimize, bCalculateStops As Boolean, nRetCode As Boolean
        Dim nStart, nPSMStep, nStartLastExit, nEndLastExit As Integer

        Try
            ' With no bars there is nothing to prepare, so the method returns and aoOrders is left
            ' untouched.
            If oDP.NumRec = 0 Then Exit Sub

            bOptimize = VTUtility80.CStrategyBlockUtils.NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization)
            Call VTUtility80.CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, nStart, nStartLastExit, nPSMStep, nEndLastExit)

            bCalculateStops = PrepareStops(oDP, oSymbol, oResult, tSettings, bOptimize, 0, anSig, anLongScore, anShortScore, 1, nStart, nStartLastExit, nPSMStep, nEndLastExit, nRetCode)
            With CType(oDP, COTDPBase)
                ApplyStops(oDP, .ArrTBO, .ArrClose, .TradePeriodPC.NumBarsPerYear, tSettings.tCommissions, anLongScore, anShortScore, anSig, Nothing, 1, aoOrders, nRec, oDP.NumRec - 1, True, False, mbMechanicalExits, False)
            End With
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeEx)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeEx, False)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a text listing of the entry, stop and re-entry parameters, then shows it in
    ''' FrmSystemAssistant. Parameters come from a saved optimization result when LoadResult finds
    ''' one, and from the defaults otherwise.
    ''' </summary>
    Public Sub DoAssistant(ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal tSettings As TypeAnalyzeSettings)
        Try
            Dim sDetails As String = ""
            Dim nNumLen As Integer = 20
            Dim sTitle As String = "Assistant for " & msUniqueID
            Dim sHelp As String = sTitle
            Dim anParams() As Single
            Dim tStrat As TypeStopInfo, i As Integer

            If mtEntryExecution.mnExecution = CBlockStops.enumEntryExecution.enuMarketRange OrElse _
                mtEntryExecution.mnExecution = CBlockStops.enumEntryExecution.enuLimitRange Then
                If Not CStrategyBlockUtils.LoadResult(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Entry", mtEntryExecution.msName, tSettings, anParams) Then
                    anParams = mtEntryExecution.afDefParam
                End If
                ' Range entry modes read two values from anParams, so the loaded or default array
                ' must hold at least two elements.
                sDetails = "Parameters (entry):" & ControlChars.CrLf & _
                           "Bars".PadRight(nNumLen + 10) & anParams.GetValue(0) & ControlChars.CrLf & _
                           "Time Limit".PadRight(nNumLen + 10) & anParams.GetValue(1) & ControlChars.CrLf
            End If

            If Len(sDetails) > 0 Then sDetails &= ControlChars.CrLf
            For Each tStrat In mcolStops.Values
                sDetails &= "Parameters (" & tStrat.oStop.Name & "):" & ControlChars.CrLf
                If tStrat.oStop.NumParameters > 0 Then
                    ' Only stops marked for optimization look up a saved result. The others always
                    ' show their default parameters.
                    If tStrat.bOptimize Then
                        If Not CStrategyBlockUtils.LoadResult(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Stops", tStrat.oStop.Name, tSettings, anParams) Then
                            anParams = tStrat.afDefParam
                        End If
                    Else
                        anParams = tStrat.afDefParam
                    End If
                    For i = 0 To tStrat.oStop.NumParameters - 1
                        sDetails &= tStrat.oStop.ParameterName(i).PadRight(nNumLen + 10) & anParams.GetValue(i) & ControlChars.CrLf
                    Next i
                Else
                    sDetails &= TL("This stop does not have any parameters.") & ControlChars.CrLf
                End If
                sDetails &= ControlChars.CrLf
            Next tStrat

            If Len(sDetails) > 0 Then sDetails &= ControlChars.CrLf
            If mtReEntryExecution.mnExecution <> enumReEntryExecution.enuNone Then
                If Not CStrategyBlockUtils.LoadResult(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "ReEntry", mtReEntryExecution.msName, tSettings, anParams) Then
                    anParams = mtReEntryExecution.afDefParam
                End If
                ' Re-entry shows three values, so anParams must hold at least three here.
                sDetails &= "Parameters (re-entry):" & ControlChars.CrLf & _
                       "Max Reentry".PadRight(nNumLen + 10) & anParams.GetValue(0) & ControlChars.CrLf & _
                       "Max Loss".PadRight(nNumLen + 10) & anParams.GetValue(1) & ControlChars.CrLf & _
                       "Time Limit".PadRight(nNumLen + 10) & anParams.GetValue(2) & ControlChars.CrLf
            End If

            Using frmAssistant As New FrmSystemAssistant(sTitle, Nothing, sHelp, "", "", sDetails, "", False, enuSystemClass.enuStopsClass)
                frmAssistant.ShowDialog()
            End Using
        Catch ex As Exception
            Dim sNativeEx As String = String.Empty
            If modOTError.FilterNativeException(IntPtr.Zero, sNativeEx) Then
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeEx, False)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Opens the stops probe form for one bar, passing the current entry, exit and re-entry
    ''' settings and their parameter tables.
    ''' </summary>
    Public Sub DoVoteProbe(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nRec As Integer)
        Dim sNativeEx As String = String.Empty
        Try
            ' An out-of-range record ends the call without showing anything. For example, with 100
            ' bars, nRec must be between 0 and 99.
            If nRec > oDP.NumRec - 1 Or nRec < 0 Then Exit Sub

            Dim oPeriod As New CPeriod(oDP.Periodicity, oDP.Compression)

            With New frmBlockStopsProbe(oDP, oSignals, oPeriod, nRec, mtEntryExecution, mdtEntryParameters, mtExitExecution, mdtStops, mtReEntryExecution, mdtReEntryParameters)
                .ShowDialog()
            End With
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeEx)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeEx, False)
        End Try
    End Sub

#End Region 'Pure Stops

#Region " Cached Exits "

    ''' <summary>
    ''' Returns the index of the matExits slot for this data and end record, or -1 when caching is
    ''' off. A slot matches only if its key fields and the last bar's open, high, low, close and
    ''' volume all equal the current values. A changed last bar therefore counts as a miss.
    ''' </summary>
    Private Function GetCachedExits(ByVal oDP As CNSDPBase, ByVal nEndRec As Integer) As Integer
        Dim nCache As Integer, i As Integer
        If Not mbCacheExits Then Return -1
        For nCache = 0 To mnNumCachedExits - 1
            i = nCache
            If matExits(i).bModelCached And matExits(i).sSymbol = oDP.Symbol And matExits(i).lNumRec = oDP.NumRec And matExits(i).nEndRec = nEndRec And _
                matExits(i).nPeriodicity = oDP.Periodicity And matExits(i).nCompression = oDP.Compression Then
                If matExits(i).fOpenPrice = oDP.Open(oDP.NumRec - 1) And _
                   matExits(i).fHighPrice = oDP.High(oDP.NumRec - 1) And _
                   matExits(i).fLowPrice = oDP.Low(oDP.NumRec - 1) And _
                   matExits(i).fClosePrice = oDP.Close(oDP.NumRec - 1) And _
                   matExits(i).fVolume = oDP.Volume(oDP.NumRec - 1) _
                Then Return nCache
            End If
        Next nCache
        'Do Optimizisation
        ResetCachedStops(15)
        Dim nCachedStop As Integer = -1
        For nCache = 0 To mnNumCachedExits - 1
            If matExits(nCache).bModelCached = False Then
                nCachedStop = nCache
                Exit For
            End If
        Next nCache
        ' When no free slot exists, the array grows by one and the new last slot is used. For
        ' example, with 3 slots in use, the count becomes 4 and index 3 is returned.
        If nCachedStop = -1 Then
            mnNumCachedExits = mnNumCachedExits + 1
            ReDim Preserve matExits(mnNumCachedExits - 1)
            nCachedStop = mnNumCachedExits - 1
        End If
        InitializeCache(nCachedStop, oDP, nEndRec)
        Return nCachedStop
    End Function

    ''' <summary>
    ''' Sizes every per-bar array of slot nCache to oDP.NumRec. It then stores the key fields that
    ''' GetCachedExits matches on, plus the creation time used for expiry.
    ''' </summary>
    Private Sub InitializeCache(ByVal nCache As Integer, ByVal oDP As CNSDPBase, ByVal nEndRec As Integer)
        Dim nNumRec As Integer, i As Integer
        nNumRec = oDP.NumRec
        i = nCache
        ReDim matExits(i).abLongFilterPass(nNumRec - 1)
        ReDim matExits(i).abShortFilterPass(nNumRec - 1)
        ReDim matExits(i).atLongs(nNumRec - 1)
        ReDim matExits(i).atShorts(nNumRec - 1)
        ReDim matExits(i).abCalculatedLong(nNumRec - 1)
        ReDim matExits(i).abCalculatedShort(nNumRec - 1)
        'Set Default Cached Values
        matExits(i).bCachedFilter = False
        ' bModelCached both marks the slot as valid for lookups and keeps it from being picked as
        ' a free slot.
        matExits(i).bModelCached = True 'Locks it to prevent alrogithm from overwriting it
        matExits(i).sSymbol = oDP.Symbol
        matExits(i).nPeriodicity = oDP.Periodicity
        matExits(i).nCompression = oDP.Compression
        matExits(i).lNumRec = oDP.NumRec
        matExits(i).nEndRec = nEndRec
        matExits(i).fOpenPrice = oDP.Open(oDP.NumRec - 1)
        matExits(i).fHighPrice = oDP.High(oDP.NumRec - 1)
        matExits(i).fLowPrice = oDP.Low(oDP.NumRec - 1)
        matExits(i).fClosePrice = oDP.Close(oDP.NumRec - 1)
        matExits(i).fVolume = oDP.Volume(oDP.NumRec - 1)
        matExits(i).dCreation = Now
    End Sub
    ''' <summary>
    ''' Disposes every slot and empties the array, so the next lookup starts from a slot count of
    ''' zero.
    ''' </summary>
    Private Sub ResetCachedStops()
        Dim i As Integer
        For i = 0 To mnNumCachedExits - 1
            matExits(i).Dispose()
        Next i
        mnNumCachedExits = 0
        ReDim matExits(-1)
    End Sub
    ''' <summary>
    ''' Frees slots older than nNumSec seconds but does not shrink the array. A tick is 100
    ''' nanoseconds, so 15 seconds is 150,000,000 ticks.
    ''' </summary>
    Private Sub ResetCachedStops(ByVal nNumSec As Integer)
        Dim i As Integer
        For i = 0 To mnNumCachedExits - 1
            If Math.Abs(Now.Ticks - matExits(i).dCreation.Ticks) > nNumSec * 10000000L Then
                matExits(i).bModelCached = False
                matExits(i).Dispose()
            End If
        Next i
    End Sub

#End Region 'Cached Exits

End Class
