' Runs the selected strategies' analyses, merges their signals into one vote line, order list and
' source list, and answers chart clicks and current-order queries from the merged signals. Analyze
' must collect every strategy's wrapped signals before VoteStrategiesClassic runs. Inside the
' merge, moRanking analyzes before moVote, and the merge then reads the voted source blocks that
' moVote produces. CurrentOrderDetails reads the orders that the merge stores to describe the
' order that matters at the last bar, and ClickVote routes clicks to the advisor or to a child
' strategy. Each public method catches exceptions accepted by FilterNativeException and logs them
' through LogError rather than rethrowing.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTUtility80
Imports VTBase80

Partial Public Class CStrategyManager
    Inherits VTBase80.CStrategyBlockBase
    Implements VTUtility80.IStrategyManager

    ' New Voting Interface
    Public Overrides Function CurrentOrderDetails(ByVal oDP As VTBase80.CNSDPBase, ByVal oSignals As VTBase80.CVotingSignalsBase, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean

        ' Reports the order that matters at the reference bar through the ByRef outputs. A pending
        ' entry on that bar gets a suggested 2×ATR stop offset. An order exiting on that bar gets
        ' its closest stop or its exit condition. In optimize-master mode, an order still open
        ' past that bar gets only its chart template. Returns False when there are no orders or
        ' the master bar date is not found. Otherwise it returns True, even if no order matched,
        ' and nAdvisor and sChartTemplate are written only when an order matches.
        Dim i As Integer
        Dim j As Integer
        Dim nCount As Integer
        Dim nVotedSignalsSource As Integer
        Dim nLastBarOrderRec As Integer
        Dim oStrategyOrders() As VTBase80.COrderStrategy
        Dim oOrders() As VTBase80.COrderStrategy
        Dim bIsMaster As Boolean
        Dim fStopLevel As Single
        Dim sSources() As String
        Dim bStarted As Boolean

        Dim Msg As String = String.Empty
        Try
            ' Missing or empty inputs leave every ByRef output untouched and return the default
            ' False.
            If oDP Is Nothing Then GoTo ExitProcedure
            If oDP.NumRec <= 0 Then GoTo ExitProcedure
            If oSignals Is Nothing Then GoTo ExitProcedure

            ' These are reset before the scan; if no order matches, the caller receives these
            ' sentinel values together with a True result.
            dSignalDate = #1/1/1970#
            dEntryDate = #1/1/1970#

            sClosestStop = ""
            fClosestStopLevel = 0.0#

            nVotedSignalsSource = oSignals.VotedSignalsSource(nPeriodicity, nCompression, sSources)

            ' GetOrders fills oStrategyOrders with the stored orders for this periodicity and
            ' compression and returns their count; zero or less means there is nothing to
            ' describe.
            nCount = oSignals.GetOrders(nPeriodicity, nCompression, oStrategyOrders)

            If nCount <= 0 Then
                CurrentOrderDetails = False
                GoTo ExitProcedure
            End If

            ' ReDim to the source's upper bound makes both arrays the same length, so CopyTo from
            ' index 0 fits exactly.
            ReDim oOrders(UBound(oStrategyOrders))
            oStrategyOrders.CopyTo(oOrders, 0)

            'TT-956 - Performance Optimisation. Don't repeatedly calculate incrementally since order is sorted
            bIsMaster = (goGlobals.Mode = VTBase80.enuMode.OptimizeMasterOn) OrElse (goGlobals.Mode = VTBase80.enuMode.OptimizeMasterOff)
            ' In optimize-master mode the reference bar is the record dated goGlobals.OT_Now
            ' rather than the data's last record; a negative lookup means that date is not in the
            ' data and the function returns False.
            If bIsMaster Then
                nLastBarOrderRec = oDP.FindRecordByDate(goGlobals.OT_Now)
                If nLastBarOrderRec < 0 Then
                    CurrentOrderDetails = False
                    GoTo ExitProcedure
                End If
            Else
                nLastBarOrderRec = oDP.NumRec - 1
            End If

            ' Orders are scanned in array order, and the first order that hits one of the three
            ' branches ends the scan. dSignalDate is overwritten by every order with a valid
            ' signal record, so it ends as the signal date of the order that stopped the scan, or
            ' of the last valid order if none did.
            For j = 0 To oOrders.Length - 1
                'If the signal has not been executed or if the signal has been executed but not exited
                If oOrders(j).nSigEntryRec > 0 And oDP.NumRec > oOrders(j).nSigEntryRec Then
                    dSignalDate = oDP.Date(oOrders(j).nSigEntryRec)

                    ' A signal on the reference bar whose fEntryValue is still zero has no fill
                    ' and so no real stop. A suggested offset of twice that bar's ATR is returned
                    ' instead, below the open for longs and above it for shorts. Example: an ATR
                    ' of 1.25 gives fClosestStopLevel 2.5, which is an offset rather than a price.
                    If (oOrders(j).nSigEntryRec = nLastBarOrderRec) And (oOrders(j).fEntryValue = 0) Then 'Not yet filled

                        If oOrders(j).bLong Then
                            sClosestStop = "Offset Below Open"
                            fClosestStopLevel = oDP.ATR(oOrders(j).nSigEntryRec) * 2
                        Else
                            sClosestStop = "Offset Above Open"
                            fClosestStopLevel = oDP.ATR(oOrders(j).nSigEntryRec) * 2
                        End If

                        sChartTemplate = StrategyTemplate(oSignals, oOrders(j))
                        Exit For
                    ElseIf oOrders(j).nExitRec = nLastBarOrderRec Then
                        dEntryDate = oDP.Date(oOrders(j).nEntryRec)
                        nAdvisor = oOrders(j).nADV
                        sChartTemplate = StrategyTemplate(oSignals, oOrders(j))

                        'TT-765. Ignore the ATM Standard stop if it has been hit
                        If (oOrders(j).nExitExecution And &H1F0) = &H1F0 Then
                            ' An order with no stops leaves sClosestStop empty and
                            ' fClosestStopLevel zero, as set by the reset above.
                            If oOrders(j).asStops Is Nothing OrElse oOrders(j).asStops.Length <= 0 Then Exit For

                            ' Only active stops with a positive level count. The first such stop
                            ' seeds the choice, and later stops replace it when higher for a long
                            ' or lower for a short. Example: a long with active stops at 95, 97
                            ' and 96 reports 97, and a short with the same levels reports 95.
                            For i = 0 To oOrders(j).asStops.Length - 1
                                If oOrders(j).abStopActive(i) And oOrders(j).afStopLevels(i) > 0 Then
                                    If Not bStarted Then
                                        fStopLevel = oOrders(j).afStopLevels(i)
                                        sClosestStop = oOrders(j).asStops(i)
                                        fClosestStopLevel = oOrders(j).afStopLevels(i)

                                        bStarted = True
                                    ElseIf (oOrders(j).bLong And oOrders(j).afStopLevels(i) > fStopLevel) Or (oOrders(j).bLong = False And oOrders(j).afStopLevels(i) < fStopLevel) Then
                                        fStopLevel = oOrders(j).afStopLevels(i)
                                        sClosestStop = oOrders(j).asStops(i)
                                        fClosestStopLevel = oOrders(j).afStopLevels(i)
                                    End If
                                End If
                            Next i
                        Else
                            ' The condition of the last trade-plan entry names the exit, or
                            ' "Unknown" when there is no trade plan, and the exit value becomes
                            ' the reported level.
                            If Not oOrders(j).aoOrderTradePlan Is Nothing AndAlso oOrders(j).aoOrderTradePlan.Length > 0 Then
                                sClosestStop = oOrders(j).aoOrderTradePlan(oOrders(j).aoOrderTradePlan.Length - 1).sCondition
                            Else
                                sClosestStop = "Unknown"
                            End If
                            fClosestStopLevel = oOrders(j).fExitValue
                        End If

                        Exit For
                    ElseIf bIsMaster AndAlso (oOrders(j).nExitRec > nLastBarOrderRec) AndAlso (oOrders(j).nSigEntryRec <= nLastBarOrderRec) _
                            AndAlso oOrders.Length > j + 1 AndAlso oOrders(j + 1).nSigEntryRec > nLastBarOrderRec Then 'Is open Master
                        ' An open master order is signalled at or before the reference bar, exits
                        ' after it, and is followed by an order signalled after it. Because a
                        ' following order is required, the last order in the array never matches
                        ' here. Only the chart template is reported.
                        sChartTemplate = StrategyTemplate(oSignals, oOrders(j))
                        Exit For
                    End If
                End If
            Next j

            ' Reaching this point returns True whether or not any order matched.
            CurrentOrderDetails = True

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, Msg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & Msg, False)
        End Try

ExitProcedure:
    End Function
    ''' <summary>
    ''' Routes a vote-line click. With an empty sBlockID the click is on the top-level vote: a plain
    ''' left click (button 1, shift 0) runs the advisor at lRec, while a shifted left click or
    ''' button 2 probes a single strategy, which needs sStrategyID. With a block ID, the click goes
    ''' to strategy sStrategyID with that block's child signals. And binds tighter than Or, so the
    ''' probe test reads (button 1 and shift 1) or button 2.
    ''' </summary>
    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, _
            ByVal sStrategyID As String, _
            ByVal sBlockID As String, _
            ByVal oDP As VTBase80.CNSDPBase, _
            ByVal oResult As VTBase80.CVotingResultBase, _
            ByVal oSignals As VTBase80.CVotingSignalsBase, _
            ByRef tSettings As VTBase80.TypeAnalyzeSettings, _
            ByVal oSymbol As VTBase80.INSSymbol, _
            ByVal nPeriodicity As VTBase80.enuPeriodicity, _
            ByVal nCompression As Short, _
            ByVal lRec As Integer, _
            ByVal sStrategyPath As String)

        Dim oStrategy As VTBase80.CStrategyBlockBase

        Dim Msg As String = String.Empty
        Try
            If oSignals Is Nothing Then GoTo ExitProcedure

            If sBlockID = "" Then 'Top level strategy, including vote. Could belong to more than one bock in the future
                If nButton = 1 And nShift = 0 Then
                    DoAdvisor(oDP, oSignals, oSymbol, nPeriodicity, nCompression, lRec, True)
                ElseIf nButton = 1 And nShift = 1 Or nButton = 2 Then
                    If sStrategyID = "" Then
                        MsgBox("The vote probe for multiple strategies is not yet implemented. Please click on the individual strategies vote line.", MsgBoxStyle.Information)
                    Else 'Probe of individual strategy
                        ' oSignals is replaced by the strategy's own child signals before the
                        ' call, so the strategy's ClickVote sees only its own signals; an unknown
                        ' ID ends the click silently.
                        oStrategy = GetStrategyByUniqueId(sStrategyID)
                        oSignals = oSignals.GetSignals(sStrategyID)
                        If oStrategy Is Nothing Then GoTo ExitProcedure
                        oStrategy.ClickVote(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, oSignals, tSettings, oSymbol, nPeriodicity, nCompression, lRec, sStrategyPath)
                    End If
                End If
            Else 'Routed to signals source for pairwise ranking or to strategy for strategy timeframe enabling
                ' In this branch the child signals are looked up by sBlockID, while the strategy
                ' is still found by sStrategyID.
                oStrategy = GetStrategyByUniqueId(sStrategyID)
                oSignals = oSignals.GetSignals(sBlockID)
                If oStrategy Is Nothing Then GoTo ExitProcedure
                oStrategy.ClickVote(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, oSignals, tSettings, oSymbol, nPeriodicity, nCompression, lRec, sStrategyPath)
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, Msg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & Msg, False)
        End Try

ExitProcedure:
    End Sub
    ''' <summary>
    ''' Track clicks are accepted but do nothing, because the Try block is empty.
    ''' </summary>
    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, _
            ByVal sUniqueID As String, _
            ByVal oDP As VTBase80.CNSDPBase, _
            ByVal oResult As VTBase80.CVotingResultBase, _
            ByVal oSignals As VTBase80.CVotingSignalsBase, _
            ByVal nPeriodicity As VTBase80.enuPeriodicity, _
            ByVal nCompression As Short, _
            ByRef tSettings As VTBase80.TypeAnalyzeSettings, _
            ByVal sName As String, ByVal nType As VTBase80.enuTrackType)

        Dim Msg As String = String.Empty
        Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, Msg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & Msg, False)
        End Try

    End Sub
    ''' <summary>
    ''' Runs each selected strategy's Analyze. Outside the voting-block passes, it also wraps each
    ''' strategy's signals, computes their statistics and merges them through VoteStrategiesClassic
    ''' into a new oSignals returned ByRef. In voting-block passes only the strategy analyses run
    ''' and oSignals is not replaced. When mbBoostPriority is set, the thread priority is set to
    ''' Normal for the run, and the saved thread priority and process priority class are restored in
    ''' the Finally block.
    ''' </summary>
    Public Overrides Sub Analyze(ByVal oDP As VTBase80.CNSDPBase, ByVal nPeriodicity As VTBase80.enuPeriodicity, _
            ByVal nCompression As Short, _
            ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
            ByVal bOptimize As Boolean, _
            ByRef tSettings As VTBase80.TypeAnalyzeSettings, _
            ByVal oSymbol As VTBase80.INSSymbol, _
            ByVal oResult As VTBase80.CVotingResultBase, _
            ByRef oSignals As VTBase80.CVotingSignalsBase) Implements VTUtility80.IStrategyManager.Analyze

        Dim i As Integer
        Dim nPeriod As VTUtility80.CPeriod
        Dim bBoostPriority As Boolean
        Dim nPriorityClass As ProcessPriorityClass
        Dim nThreadPriority As Threading.ThreadPriority
        Dim oStrategyRun() As TypeStrategyRun
        Dim bAnalyzeStrategy As Boolean
        Dim lRows As Integer
        Dim lStartOptimizationDataRow As Integer
        Dim lFirstTradableRec As Integer
        Dim lDataRep As Integer
        Dim bVotingBlock As Boolean
        Dim bOptimized As Boolean
        Dim nNumRun As Integer
        Dim lLastBarRec As Integer
        Dim oChildSignals As VTBase80.CVotingSignalsBase
        Dim oOriginalSettings As VTBase80.TypeAnalyzeSettings

        Dim Msg As String = String.Empty
        Try
            nPeriod = New VTUtility80.CPeriod(nPeriodicity, nCompression)

            Try
                bBoostPriority = mbBoostPriority
                If bBoostPriority Then
                    nPriorityClass = System.Diagnostics.Process.GetCurrentProcess.PriorityClass
                    nThreadPriority = System.Threading.Thread.CurrentThread.Priority
                    System.Threading.Thread.CurrentThread.Priority = System.Threading.ThreadPriority.Normal
                End If

                ' In these four passes every selected strategy runs regardless of its timeframe
                ' settings, and the interval, statistics and voting steps are skipped.
                bVotingBlock = (tSettings.nPass = enuNeuralNetworkPass.CoarseOptimizationCalculate) Or (tSettings.nPass = enuNeuralNetworkPass.CoarseOptimizationAnalyze) Or (tSettings.nPass = enuNeuralNetworkPass.FineOptimizationAnalyze) Or (tSettings.nPass = enuNeuralNetworkPass.Final)

                ' oStrategyRun is sized for all strategies but filled from index 0 with only those
                ' that will run; nNumRun counts them, so entries from nNumRun upward stay empty.
                ReDim oStrategyRun(mcolStrategies.Count - 1)

                For i = 0 To mcolStrategies.Count - 1
                    Dim oStrategy As CStrategyMain = CType(mcolStrategies.GetByIndex(i), CStrategyMain)
                    ' nAnalyzedStrategies selects no strategy (0), every strategy (1), or only
                    ' strategies whose UniqueID matches an entry of asStrategies
                    ' case-insensitively (2).
                    Select Case tSettings.nAnalyzedStrategies
                        Case 0
                            bAnalyzeStrategy = False
                        Case 1
                            bAnalyzeStrategy = True
                        Case 2
                            bAnalyzeStrategy = False
                            For j As Integer = 0 To tSettings.asStrategies.Length - 1
                                If StrComp(tSettings.asStrategies(j), oStrategy.UniqueID, vbTextCompare) = 0 Then
                                    bAnalyzeStrategy = True
                                    Exit For
                                End If
                            Next j
                    End Select
                    ' A selected strategy runs when it is enabled for this periodicity and
                    ' compression, covers all timeframes, or the pass is a voting-block pass.
                    If bAnalyzeStrategy AndAlso (oStrategy.TimeframeEnabled(nPeriod.Periodicity, nPeriod.Compression) Or oStrategy.AllTimeframes Or bVotingBlock) Then
                        oStrategyRun(nNumRun).moStrategy = oStrategy
                        nNumRun = nNumRun + 1
                    End If
                Next i

                If Not bVotingBlock Then

                    ' GetOptimizationIntervals fills the row count, start row, first tradable
                    ' record and tradable span length that the statistics calls below use.
                    CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, lRows, lStartOptimizationDataRow, lFirstTradableRec, lDataRep)

                    ' Both the first tradable record and the last record of the tradable span must
                    ' lie inside the data before their dates are stored; otherwise a fixed
                    ' placeholder date goes into both. Example: a first tradable record of 100
                    ' with length 50 ends at record 149, which needs NumRec of at least 150.
                    If (lFirstTradableRec >= 0) And (lFirstTradableRec < oDP.NumRec) And _
                        (((lFirstTradableRec + lDataRep) - 1) >= 0) And (((lFirstTradableRec + lDataRep) - 1) < oDP.NumRec) Then
                        tSettings.dFTStartDate = oDP.Date(lFirstTradableRec)
                        tSettings.dFTEndDate = oDP.Date((lFirstTradableRec + lDataRep) - 1)
                    Else
                        tSettings.dFTStartDate = #1/1/1900#
                        tSettings.dFTEndDate = #1/1/1900#
                    End If

                    ' lLastBarRec is the record the statistics are taken at: either the last
                    ' record, or the record found for dStatsDate.
                    If tSettings.bStatsAtLastBar Then
                        lLastBarRec = oDP.NumRec - 1
                    Else
                        lLastBarRec = oDP.FindRecordByDate(tSettings.dStatsDate)
                    End If

                End If

                ' Snapshot of the incoming settings. tSettings is reassigned from it before each
                ' strategy's Analyze, which receives tSettings ByRef.
                oOriginalSettings = tSettings

                For i = 0 To nNumRun - 1
                    goProcess.DoEvents(False)

                    tSettings = oOriginalSettings

                    ' The strategy's existing signals are looked up by UniqueID only in a
                    ' real-time profile with dynamic floating backtesting, and the first child is
                    ' taken when one exists.
                    If (Not oSignals Is Nothing) AndAlso goWorld.IsRTProfile AndAlso tSettings.bDynamicBacktest AndAlso tSettings.bFloatingBacktest AndAlso oStrategyRun(i).moStrategy.UniqueID <> "" Then
                        oChildSignals = oSignals.GetSignals(oStrategyRun(i).moStrategy.UniqueID)
                        If Not oChildSignals Is Nothing AndAlso oChildSignals.NumChildSignals > 0 Then
                            oChildSignals = oChildSignals.ChildSignals(0)
                        End If
                    End If

                    oStrategyRun(i).moStrategy.Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oChildSignals)

                    If Not bVotingBlock Then
                        ' The strategy's signals get voted statistics at lLastBarRec over the
                        ' optimization intervals. They are then copied into a fresh bag with the
                        ' strategy's UniqueID, feature flags and one child slot, which is the
                        ' moSignals that VoteStrategiesClassic reads.
                        oStrategyRun(i).moSignals = New CVotingSignals(oStrategyRun(i).moStrategy.UniqueID, oChildSignals.HasVote, _
                                            oChildSignals.HasTracks, oChildSignals.HasFilters, 1)

                        oChildSignals.CalcVotedStatistics(oDP, oSymbol, oDP.ProfitData, nPeriodicity, nCompression, lLastBarRec, lRows, lStartOptimizationDataRow, lFirstTradableRec, lDataRep, False, tSettings)

                        ' Copy the resulting signal data to the new signals property bag.
                        ' This is necessary for the fencing below to work. 
                        oChildSignals.CopyTo(oStrategyRun(i).moSignals, True, True, True)

                        ' Set the signals as a child of the new signal data property bag
                        oStrategyRun(i).moSignals.ChildSignals(0) = oChildSignals
                        ' Cleared so that the next strategy is not passed this child when the
                        ' real-time lookup above does not apply.
                        oChildSignals = Nothing

                        ' bOptimized records whether any strategy reported optimization, because
                        ' tSettings is reset from the snapshot on every iteration; it is written
                        ' back after voting.
                        If tSettings.bOptimized Then
                            bOptimized = True
                        End If
                    End If
                Next i

                ' Any run without a wrapped signals bag ends the method here, before combined
                ' signals are built. In voting-block passes moSignals is never set, so with at
                ' least one run the method returns at this point.
                For i = 0 To nNumRun - 1
                    If oStrategyRun(i).moSignals Is Nothing Then
                        Exit Sub
                    End If
                Next i

                If Not bVotingBlock Then
                    ' The combined bag carries a vote only and has one child slot per run;
                    ' VoteStrategiesClassic assigns the children.
                    oSignals = New CVotingSignals("", True, False, False, nNumRun)
                    With oSignals
                        .SetSymbol(oDP.Symbol)
                        .SetCountry(oDP.Country)
                        .SetExchange(oDP.Exchange)
                        .SetSymbolType(oDP.SymbolType)
                    End With

                    ' Starts from an empty vote line of NumRec records with zero votes; if voting
                    ' returns early without storing a vote line, this empty line is what remains.
                    oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing)

                    ' With no runs, statistics are calculated on the empty vote line and the
                    ' method returns.
                    If nNumRun = 0 Then 'Nothing to do
                        oSignals.CalcVotedStatistics(oDP, oSymbol, oDP.ProfitData, nPeriodicity, nCompression, lLastBarRec, lRows, lStartOptimizationDataRow, lFirstTradableRec, lDataRep, True, tSettings)
                        Exit Sub
                    End If

                    VoteStrategiesClassic(oStrategyRun, nNumRun, oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals)

                    oSignals.CalcVotedStatistics(oDP, oSymbol, oDP.ProfitData, nPeriodicity, nCompression, lLastBarRec, lRows, lStartOptimizationDataRow, lFirstTradableRec, lDataRep, True, tSettings)

                    ' Written after voting because every strategy iteration reset tSettings from
                    ' the snapshot.
                    tSettings.bOptimized = bOptimized
                End If

            Finally
                ' Restores the saved process priority class and thread priority even when an
                ' exception escapes the analysis.
                If bBoostPriority Then
                    System.Diagnostics.Process.GetCurrentProcess.PriorityClass = nPriorityClass
                    System.Threading.Thread.CurrentThread.Priority = nThreadPriority
                End If
            End Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, Msg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & Msg, False)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the strategy file path from AppPath, a Strategies folder and an .ots extension. For
    ''' example, "Trend" gives AppPath() &amp; "\Strategies\Trend.ots".
    ''' </summary>
    Private Function FormPath(ByVal sStrategyName As String) As String

        FormPath = AppPath() & "\Strategies\" & sStrategyName & ".ots"

    End Function
    ''' <summary>
    ''' Collects the manager's parameters into a sorted list through GetParameterList and wraps them
    ''' in a new CSFData; after a logged exception the function returns Nothing.
    ''' </summary>
    Public Function GetSFParameterList() As VTBase80.CSFData Implements VTUtility80.IStrategyManager.GetSFParameterList

        Dim Msg As String = String.Empty
        Try
            Dim oOptParams As System.Collections.SortedList
            Dim oInfo As VTBase80.CSFData

            oOptParams = New System.Collections.SortedList
            oInfo = New VTBase80.CSFData

            GetParameterList(oOptParams)

            oInfo.SetParameterData(oOptParams)
            GetSFParameterList = oInfo

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, Msg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & Msg, False)
        End Try

    End Function
    ''' <summary>
    ''' Inverse of GetSFParameterList: it takes the sorted list out of the CSFData and applies it
    ''' through SetParameters.
    ''' </summary>
    Public Sub SetSFParameters(ByVal oSFParameters As VTBase80.CSFData) Implements VTUtility80.IStrategyManager.SetSFParameters

        Dim Msg As String = String.Empty
        Try
            Dim oOptParams As System.Collections.SortedList

            oOptParams = oSFParameters.GetParameterData
            SetParameters(oOptParams)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, Msg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & Msg, False)
        End Try

    End Sub
    ''' <summary>
    ''' Merges the strategies' signals into oSignals. Ranking and voting produce voted source
    ''' blocks, and ApplyStrategyStops turns each block into an order. Each accepted order writes
    ''' its flagged records, advisor values and source name into compact vote-line arrays. Blocks
    ''' that start before the previous accepted order exits are skipped. Returns False without
    ''' storing a vote line when no strategy has voted signals or voting yields none; otherwise it
    ''' stores the vote line, orders and sources and returns True.
    ''' </summary>
    Private Function VoteStrategiesClassic(ByVal aoStrategyRun() As TypeStrategyRun, _
            ByVal nNumRun As Integer, _
            ByVal oDP As VTBase80.CNSDPBase, ByVal nPeriodicity As VTBase80.enuPeriodicity, _
                        ByVal nCompression As Short, ByVal nStartRec As Integer, _
            ByVal nNumRec As Integer, _
            ByVal bOptimize As Boolean, _
            ByRef tSettings As VTBase80.TypeAnalyzeSettings, _
            ByVal oSymbol As VTBase80.INSSymbol, _
            ByVal oResult As VTBase80.CVotingResultBase, _
            ByRef oSignals As VTBase80.CVotingSignalsBase) As Boolean

        Dim afCalcParams() As Single = {0}
        Dim nCount As Integer
        Dim i As Integer
        Dim naVoteLine() As Integer
        Dim naVoteRec() As Integer
        Dim naSourceLine() As Integer
        Dim naADVLong() As Short
        Dim naADVShort() As Short
        Dim naSourceLineOld() As Integer
        Dim naSourceLineCopy() As Integer
        Dim naStrategyVoteLine()() As Integer
        Dim naStrategyADVLong()() As Short
        Dim naStrategyADVShort()() As Short
        Dim oOrder As VTBase80.COrderStrategy
        Dim aoExecutedOrders() As VTBase80.COrderStrategy
        Dim aoStrategyOrders()() As VTBase80.COrderStrategy
        Dim oStrategy() As CStrategyMain
        Dim sSources() As String
        Dim asSource() As String
        Dim asOrders() As String
        Dim bApply As Boolean
        Dim nTotCount As Integer
        Dim lRec As Integer
        Dim hSource As Integer
        Dim lEndOptimizationDataRow As Integer
        Dim lSignalsExitRec As Integer
        Dim nVotedSignals As Integer
        Dim lStartSearchRec As Integer
        Dim lSourceCount As Integer
        Dim signalCount As Integer
        Dim nSourceVote As Integer
        Dim hLastSource As Integer
        Dim aoOTOrderMap As Hashtable
        Dim oLastSourceOrder As VTBase80.COrderStrategy
        Dim oLastTradeEntryStrategy As CStrategyMain
        Dim oClassicOTVotingBlock As CBlockClassicOTVoting
        Dim oCalculations As VTBase80.CCalculationsBase
        Dim sSource As String

        ReDim naStrategyVoteLine(nNumRun - 1), naStrategyADVLong(nNumRun - 1), naStrategyADVShort(nNumRun - 1), aoStrategyOrders(nNumRun - 1)

        ' lEndOptimizationDataRow is the last analysed record and serves as the upper bound of the
        ' per-record arrays. Example: a start of 0 with 500 records gives 499, so each array has
        ' 500 elements indexed by record.
        lEndOptimizationDataRow = nStartRec + nNumRec - 1

        ReDim naVoteLine(lEndOptimizationDataRow), naVoteRec(lEndOptimizationDataRow), naADVLong(lEndOptimizationDataRow), naADVShort(lEndOptimizationDataRow)
        ReDim aoExecutedOrders(lEndOptimizationDataRow), asOrders(lEndOptimizationDataRow)
        ReDim oStrategy(nNumRun - 1)

        ' aoOTOrderMap maps a signals UniqueID to its compacted index, which indexes oStrategy and
        ' the per-strategy arrays. Hashtable.Add throws on a duplicate UniqueID, and that
        ' exception reaches the handler in Analyze.
        aoOTOrderMap = New Hashtable(nNumRun)

        For i = 0 To nNumRun - 1
            ' Every run's bag becomes a child of oSignals, but only runs with voted signals get a
            ' compacted slot.
            oSignals.ChildSignals(i) = aoStrategyRun(i).moSignals

            If aoStrategyRun(i).moSignals.NumVotedSignals(nPeriodicity, nCompression) > 0 Then
                aoStrategyRun(i).moSignals.VotedSignalsRange(nPeriodicity, nCompression, nStartRec, nNumRec, naStrategyVoteLine(signalCount), naStrategyADVLong(signalCount), naStrategyADVShort(signalCount))
                aoStrategyRun(i).moSignals.GetOrders(nPeriodicity, nCompression, aoStrategyOrders(signalCount))
                oStrategy(signalCount) = CType(aoStrategyRun(i).moStrategy, CStrategyMain)

                aoOTOrderMap.Add(aoStrategyRun(i).moSignals.UniqueID, signalCount)

                signalCount = signalCount + 1

            End If
        Next i

        If signalCount = 0 Then
            VoteStrategiesClassic = False
            Exit Function
        End If

        ' Fix TT-717. Order of the calls is important
        'uses signals of moVote. So call it first!
        moRanking.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals)
        ' The vote ignores reinforcing signals unless mbUseReinforcingSignals is set.
        moVote.IgnoreReinforcedSignals = Not mbUseReinforcingSignals
        moVote.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals)

        ' naSourceLine receives the start record of each voted source block; as used below, it is
        ' indexed in step with sSources.
        nVotedSignals = oSignals.VotedSignals(nPeriodicity, nCompression, Nothing, naSourceLine, Nothing, Nothing)
        ' End fix
        If nVotedSignals = 0 Then
            VoteStrategiesClassic = False
            Exit Function
        End If

        ' naSourceLineOld receives the per-record source line over the analysed range. The return
        ' value becomes the search start record for ApplyStrategyStops, and zero ends voting.
        lStartSearchRec = oSignals.VotedSignalsRange(nPeriodicity, nCompression, nStartRec, nNumRec, naSourceLineOld, Nothing, Nothing)
        If lStartSearchRec = 0 Then
            VoteStrategiesClassic = False
            Exit Function
        End If

        lSourceCount = oSignals.VotedSignalsSource(nPeriodicity, nCompression, sSources)

        Dim nTolerance As Integer = moVote.Tolerance

        Dim bAllowMechanicalSignalExits As Boolean = Me.MechanicalExits

        For i = 0 To lSourceCount - 1

            ' A source entry is split on "|". Element 1 is the signals ID used for the map lookup,
            ' and each element after it counts toward a "(+n)" suffix on the display name.
            ' Example: "x|A|B|C" gives "A (+2)". Entries with fewer than two elements are passed
            ' over.
            asSource = sSources(i).Split("|"c)

            If asSource.Length > 1 Then

                sSource = asSource(1)

                hSource = aoOTOrderMap(sSource)

                If asSource.Length - 2 > 0 Then
                    sSource = sSource & " (+" & asSource.Length - 2 & ")"
                End If

                ' ApplyStrategyStops builds an order from this block, searching from the block's
                ' start record through the last analysed record. Example: a block starting at 420
                ' with a last record of 499 passes a length of 80. A False result means no order,
                ' and the last vote-line entry is then masked.
                If ApplyStrategyStops(oStrategy(hSource), oDP, naSourceLineOld, lStartSearchRec, naSourceLine(i), lEndOptimizationDataRow - naSourceLine(i) + 1, naStrategyADVLong(hSource), naStrategyADVShort(hSource), False, tSettings, oSymbol, oResult, lSignalsExitRec, oOrder) Then
                    bApply = True
                    ' When neither reversing-signal exits nor mechanical exits are allowed, a new
                    ' order is accepted only if its priority at its signal record is strictly
                    ' greater than the priority at the previous accepted order's exit record. Each
                    ' priority is the larger of the two priority series at that record. Example: 3
                    ' against 2 is accepted, and 2 against 2 is rejected. With no previous order,
                    ' or when either value is not positive, the order is accepted.
                    If (Not mbExitOnReversingSignals) AndAlso (Not bAllowMechanicalSignalExits) Then
                        oCalculations = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.votingPriority, enuTerm.short, afCalcParams)
                        nSourceVote = Math.Max(oCalculations.IntegerData(0, oOrder.nSigEntryRec), oCalculations.IntegerData(1, oOrder.nSigEntryRec))
                        If nTotCount > 0 Then
                            oLastSourceOrder = aoExecutedOrders(nTotCount - 1)
                            hLastSource = Math.Max(oCalculations.IntegerData(0, oLastSourceOrder.nExitRec), oCalculations.IntegerData(1, oLastSourceOrder.nExitRec))
                        Else
                            hLastSource = -1
                        End If
                        If hLastSource > 0 AndAlso nSourceVote > 0 Then
                            bApply = nSourceVote > hLastSource
                        End If
                    End If

                    ' A rejected order copies the records of its span back into naSourceLineOld
                    ' from naSourceLineCopy, a snapshot taken at the first rejection. It also
                    ' keeps only the &HF0F07F0 bits of the last vote-line entry.
                    If Not bApply Then
                        If naSourceLineCopy Is Nothing Then
                            ReDim naSourceLineCopy(naSourceLineOld.Length - 1)
                            naSourceLineOld.CopyTo(naSourceLineCopy, 0)
                        End If

                        If nCount > 0 Then
                            naVoteLine(nCount - 1) = naVoteLine(nCount - 1) And &HF0F07F0
                        End If

                        For lRec = oOrder.nSigEntryRec To oOrder.nExitRec
                            naSourceLineOld(lRec) = naSourceLineCopy(lRec)
                        Next lRec

                    Else
                        ' Orders signalled past the analysed range are not recorded, but the
                        ' skip-ahead below still uses their exit record.
                        If oOrder.nSigEntryRec <= lEndOptimizationDataRow Then
                            If oOrder.bLong Then
                                naADVLong(oOrder.nSigEntryRec) = oOrder.nADV
                            Else
                                naADVShort(oOrder.nSigEntryRec) = oOrder.nADV
                            End If

                            ' Add execution flags
                            For lRec = oOrder.nSigEntryRec To oOrder.nExitRec
                                ' Each non-zero source-line record within the order's span becomes
                                ' a vote-line entry, with its record in naVoteRec and the display
                                ' name in asOrders; nCount counts these entries.
                                If naSourceLineOld(lRec) <> 0 Then
                                    If nCount > 0 AndAlso lRec = naVoteRec(nCount - 1) Then 'One order multi-exit resulting from a short or med in and long exit within the same bar
                                        naVoteLine(nCount - 1) = naVoteLine(nCount - 1) Or naSourceLineOld(lRec)
                                        asOrders(nCount - 1) = sSource
                                    Else
                                        naVoteLine(nCount) = naSourceLineOld(lRec)

                                        naVoteRec(nCount) = lRec
                                        asOrders(nCount) = sSource
                                        nCount = nCount + 1
                                    End If
                                End If
                            Next lRec

                            ' aoExecutedOrders keeps accepted orders in acceptance order, tagged
                            ' with the bare source ID rather than the suffixed display name;
                            ' nTotCount counts them.
                            aoExecutedOrders(nTotCount) = oOrder
                            aoExecutedOrders(nTotCount).sSource = asSource(1)
                            nTotCount = nTotCount + 1

                            lSignalsExitRec = oOrder.nExitRec 'We are leaving our WIP initialization in, so that the template that is generated has more complete information
                            ' The strategy of the last accepted order supplies the advisor cutoff
                            ' after the loop.
                            oLastTradeEntryStrategy = oStrategy(hSource)
                        End If
                        ' Jumps to the first later source block that starts at or after this
                        ' order's exit record by setting i one below it, since Next i adds one. If
                        ' no such block exists, lRec ends past the last index and the source loop
                        ' stops. Example: with blocks starting at 10, 40, 60 and 90 and an exit at
                        ' 70, the loop continues at 90.
                        For lRec = i + 1 To lSourceCount - 1
                            If naSourceLine(lRec) >= oOrder.nExitRec Then
                                i = lRec - 1 'So in the outer loop, when we reach the end of the current block of code that works for this source, we either can start with a new one or can exit
                                Exit For
                            End If
                        Next lRec
                        If lRec > lSourceCount - 1 Then
                            Exit For
                        End If
                    End If
                Else
                    If nCount > 0 Then
                        naVoteLine(nCount - 1) = naVoteLine(nCount - 1) And &HF0F07F0
                    End If
                End If
            End If
        Next i

        ' With no accepted order there is no strategy to take the cutoff from, so the results are
        ' stored directly.
        If oLastTradeEntryStrategy Is Nothing Then GoTo ExitVotingProcedure

        oClassicOTVotingBlock = oLastTradeEntryStrategy.GetClassicOTVotingBlock()

        ' Other voting blocks may also inherit from IClassicOTVotingBlock.
        ' We need to ensure that at least one object of the
        ' associated type is loaded in order to obtain the advisor cutoff roperty
        ' therefore we need to use the ClassicOTVotingBlock class which is always loaded.
        ' Do not remove eval for oClassicOTVotingBlock below until the property and method that
        ' use ClassicOTVotingBlock move to the CStrategyMain class in which adv voting occurs
        ' (ie. on the strategy class)
        If oClassicOTVotingBlock Is Nothing Then GoTo ExitVotingProcedure

        Dim tStats As TSTATS
        ' Read-modify-write of the voted statistics, so only the advisor cutoff changes.
        oSignals.VotedStatistics(oDP.Periodicity, oDP.Compression, tStats)

        tStats.nAdvCutoff = CShort(oClassicOTVotingBlock.AdvisorCutOff)
        oSignals.SetVotedStatistics(oDP.Periodicity, oDP.Compression, tStats)

ExitVotingProcedure:

        ' QA11207 - Ensure that votes are set last after other attributes on the vote line
        ' OK.. so a little melewah from a pogramming perfective, but trust me on this one...
        oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, nCount, naVoteLine, naVoteRec, naADVLong, naADVShort)
        ' Entries in asOrders line up one-to-one with vote-line entries, while aoExecutedOrders
        ' holds one entry per accepted order.
        oSignals.SetOrders(nPeriodicity, nCompression, nTotCount, aoExecutedOrders)
        oSignals.SetVoteLineSource(nPeriodicity, nCompression, nCount, asOrders)

        ' Returns True whenever the merge ran, even when no order was accepted and every count is
        ' zero.
        VoteStrategiesClassic = True

    End Function


End Class
