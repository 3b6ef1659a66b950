' Sets up the entry, exit and re-entry execution settings of the stops block, tunes stop and
' entry-execution parameters over the backtest range, and turns a signal into a priced entry
' order. The Init routines fill the shared execution records (mtEntryExecution, mtExitExecution,
' mtReEntryExecution), and their afOptParam arrays are what the rest of the file reads.
' PrepareStops and PrepareEntryExecution load earlier results, re-optimize through COptimizator
' when needed and save the results. The optimizer calls back into StopOptimizator or
' EntryOptimizator for each candidate parameter set. CalcEntryOrder then uses the chosen entry
' parameters, with GetEntryExecutionData supplying its price levels, to mark the entry record in
' the signal array and fill the order.
Option Strict Off
Option Explicit On

Imports System
Imports System.Math
Imports VTBase80
Imports VTUtility80



Partial Public Class CBlockStops
    Inherits CStrategyBlockBase

    '********************************************************************************************
    'Description:  InitReEntryExecution
    '
    'Parameters: 
    '
    'Modified: 
    '
    '********************************************************************************************
    Private Sub InitReEntryExecution(ByVal oIni As CIni)
        ' Builds the re-entry execution record from the ini file plus one parameter row per entry
        ' in mdtReEntryParameters. The optimize criterion falls back to the general OptimizeBy
        ' setting when the execution section has none.
        Dim i As Integer
        ' V6.2.0  Adding default indentify values to Optimizer tables.
        Dim nDefaultOptimizeBy As enuCalculationType = oIni.LoadData("General", "OptimizeBy", enuCalculationType.enuDetrendedMarketTimingPerformance) ' V6.2.5


        mtReEntryExecution.mnExecution = oIni.LoadData("Execution", "ReEntryExecution", enumReEntryExecution.enuNone)
        mtReEntryExecution.mnOptimizeBy = oIni.LoadData("Execution", "OptimizeReEntryBy", nDefaultOptimizeBy) ' V6.2.5
        ' The name is built from the enum value, so changing the execution mode changes the key
        ' its results are stored under.
        mtReEntryExecution.msName = "ReEntry_" & (mtReEntryExecution.mnExecution).ToString  ' V5.4.1  ' V6.0.0

        ' All six per-parameter arrays are sized from this count, so the table's row order fixes
        ' each parameter's index. With zero rows, ReDim to -1 gives empty arrays and the loop
        ' below is skipped.
        mtReEntryExecution.mnNumParam = mdtReEntryParameters.Rows.Count  ' V5.4.1
        mtReEntryExecution.bEnabled = True
        mtReEntryExecution.bOptimize = False
        ReDim mtReEntryExecution.abOptimize(mtReEntryExecution.mnNumParam - 1)
        ReDim mtReEntryExecution.afDefParam(mtReEntryExecution.mnNumParam - 1)
        ReDim mtReEntryExecution.afOptParam(mtReEntryExecution.mnNumParam - 1)
        ReDim mtReEntryExecution.afMinParam(mtReEntryExecution.mnNumParam - 1)
        ReDim mtReEntryExecution.afMaxParam(mtReEntryExecution.mnNumParam - 1)
        ReDim mtReEntryExecution.afIncParam(mtReEntryExecution.mnNumParam - 1)

        For i = 0 To mtReEntryExecution.mnNumParam - 1
            mtReEntryExecution.abOptimize(i) = mdtReEntryParameters.Rows.Item(i).Item("Optimize") ' v.4.1
            ' The record is marked for optimization if at least one of its parameters is flagged;
            ' it stays False when the table is empty.
            mtReEntryExecution.bOptimize = mtReEntryExecution.bOptimize Or mtReEntryExecution.abOptimize(i)
            mtReEntryExecution.afDefParam(i) = mdtReEntryParameters.Rows.Item(i).Item("DefaultValue")  ' v.4.1
            mtReEntryExecution.afMinParam(i) = mdtReEntryParameters.Rows.Item(i).Item("MinValue")  ' v.4.1
            mtReEntryExecution.afMaxParam(i) = mdtReEntryParameters.Rows.Item(i).Item("MaxValue")  ' v.4.1
            mtReEntryExecution.afIncParam(i) = mdtReEntryParameters.Rows.Item(i).Item("Increment")  ' v.4.1
            ' Starting the optimized values at the defaults means readers of afOptParam get usable
            ' values before any optimization runs.
            mtReEntryExecution.afOptParam(i) = mtReEntryExecution.afDefParam(i)
        Next

    End Sub

    '********************************************************************************************
    'Description:  InitDefaultEntryExecution
    '
    'Parameters: 
    '
    'Modified: 
    '
    '********************************************************************************************
    Private Sub InitDefaultEntryExecution()
        ' Init default Entry Execution
        mtEntryExecution.mnExecution = enumEntryExecution.enuMarketOnClose
        ' Default entry execution is market-on-close for both directions with no tunable
        ' parameters.
        mtEntryExecution.mnOptimizeBy = enuCalculationType.enuDetrendedMarketTimingPerformance  ' V6.2.0
        mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth
        mtEntryExecution.msName = "Entry_" & (mtEntryExecution.mnExecution).ToString & "_" & (mtEntryExecution.mnEnterTrades).ToString  ' V5.4.1  ' V6.0.0

        mtEntryExecution.bOptimize = False
        mtEntryExecution.bEnabled = True
        mtEntryExecution.mnNumParam = 0
        ' mnNumParam is 0, so each array is created empty (upper bound -1) rather than left as
        ' Nothing. Loops over the parameters then do nothing, and
        ' GetEntryExecutionTimeBoundaryData takes its zero-minutes branch.
        ReDim mtEntryExecution.abOptimize(mtEntryExecution.mnNumParam - 1)
        ReDim mtEntryExecution.afDefParam(mtEntryExecution.mnNumParam - 1)
        ReDim mtEntryExecution.afOptParam(mtEntryExecution.mnNumParam - 1)
        ReDim mtEntryExecution.afMinParam(mtEntryExecution.mnNumParam - 1)
        ReDim mtEntryExecution.afMaxParam(mtEntryExecution.mnNumParam - 1)
        ReDim mtEntryExecution.afIncParam(mtEntryExecution.mnNumParam - 1)

    End Sub

    '********************************************************************************************
    'Description: InitDefaultExitExecution
    '
    'Parameters: 
    '
    'Modified: 
    '
    '********************************************************************************************
    Private Sub InitDefaultExitExecution()
        ' Init default Exit Execution
        mtExitExecution.mnExecution = enumExitExecution.enuMarketOnClose
        ' Exit execution defaults to market-on-close. Its criterion is the one OptimizeStop passes
        ' to the optimizer for every stop.
        mtExitExecution.mnOptimizeBy = enuCalculationType.enuDetrendedMarketTimingPerformance  ' V6.2.0
        mtExitExecution.msName = "Exit_" & (mtExitExecution.mnExecution).ToString  ' V5.4.1  ' V6.0.0

    End Sub

    '********************************************************************************************
    'Description:  InitDefaultReEntryExecution
    '
    'Parameters: 
    '
    'Modified: 
    '
    '********************************************************************************************
    Private Sub InitDefaultReEntryExecution()
        ' Init default ReEntry Execution
        mtReEntryExecution.mnExecution = enumReEntryExecution.enuNone
        ' Resets re-entry to none with zero parameters. Empty arrays are kept, as in
        ' InitDefaultEntryExecution, so later loops over them are skipped.
        mtReEntryExecution.mnOptimizeBy = enuCalculationType.enuDetrendedMarketTimingPerformance   ' v.4.1
        mtReEntryExecution.msName = "ReEntry_" & (mtReEntryExecution.mnExecution).ToString  ' V5.4.1  ' V6.0.0

        mtReEntryExecution.mnNumParam = 0  ' V5.4.1
        ReDim mtReEntryExecution.abOptimize(mtReEntryExecution.mnNumParam - 1)
        ReDim mtReEntryExecution.afDefParam(mtReEntryExecution.mnNumParam - 1)
        ReDim mtReEntryExecution.afOptParam(mtReEntryExecution.mnNumParam - 1)
        ReDim mtReEntryExecution.afMinParam(mtReEntryExecution.mnNumParam - 1)
        ReDim mtReEntryExecution.afMaxParam(mtReEntryExecution.mnNumParam - 1)
        ReDim mtReEntryExecution.afIncParam(mtReEntryExecution.mnNumParam - 1)
    End Sub

    '********************************************************************************************
    'Description: PrepareStops
    '
    'Parameters: 
    '
    'Returns: 
    '
    'Modified: 
    '
    '********************************************************************************************
    Private Function PrepareStops(ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal tSettings As TypeAnalyzeSettings, ByVal bOptimize As Boolean, ByVal nPass As enuNeuralNetworkPass, ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByVal nNumSig As Integer, ByVal nBegBT As Integer, ByVal nLenBT As Integer, ByVal nBegFT As Integer, ByVal nLenFT As Integer, ByRef bDisable As Boolean) As Boolean
        ' Chooses the parameters for every enabled stop: saved results when allowed, fresh
        ' optimization over the backtest range when needed, and defaults otherwise. Returns True
        ' when an optimizer run reported success for at least one stop. bDisable is raised only
        ' when a stop needs optimizing but advanced strategies are not authorized.
        Dim bOptimizeStops, bSaveParams, bOptimizeAny As Boolean
        Dim nPercent, nLastPercentProcess, nStop As Integer
        Dim oCurParams As SortedList
        Dim oRS As SortedList
        Dim oStop As CStopBase
        Dim tStopInfo As TypeStopInfo
        Dim afParams() As Single
        Dim afSavedParams() As Single
        Dim sFreq As String
        Dim bAuth As Boolean

        sFreq = ""
        bAuth = goSecurity.AuthorizedRunAdvancedStrategies  ' V5.1.9

        'Check for parameters that can be optimized.
        For Each tStopInfo In mcolStops.Values
            ' The test here matches the condition used in the second loop (enabled, optimize flag,
            ' at least one parameter). So oCurParams is loaded in every case where that loop goes
            ' on to read it.
            If tStopInfo.bEnabled Then
                If tStopInfo.bOptimize Then
                    If tStopInfo.oStop.NumParameters > 0 Then
                        bOptimizeStops = True
                        Exit For
                    End If
                End If
            End If
        Next
        ' Saved results are looked up by periodicity, compression and backtest end date, so a
        ' different data setup or end date finds a different result set.
        If bOptimizeStops Then
            sFreq = oDP.Period.DescriptionTL

            'Load results for all previously optimized stops.
            CStrategyBlockUtils.LoadResults(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Stops", tSettings, oCurParams)
        End If

        'Create results for current optimization.
        oRS = New SortedList(mcolStops.Count)  ' v.3.9

        'Prepare all exit stops.
        For nStop = 0 To mcolStops.Count - 1
            ' Stops are visited by list position, and the percentage below is based on that
            ' position.
            tStopInfo = mcolStops.GetByIndex(nStop)
            If tStopInfo.bEnabled Then
                oStop = tStopInfo.oStop
                afParams = tStopInfo.afDefParam
                If tStopInfo.bOptimize AndAlso oStop.NumParameters > 0 Then

                    ' Leaving here returns False without saving. Stops handled earlier in the loop
                    ' keep the parameters already set on them.
                    If Not bAuth Then ' V5.1.9
                        bDisable = True
                        Exit Function
                    End If

                    'Set params for previously optimized Stops. else, use default params.
                    If oCurParams.Contains(oStop.Name) Then
                        afSavedParams = oCurParams.Item(oStop.Name)
                        ' A saved set whose length differs from the stop's current parameter count
                        ' is thrown away (afParams = Nothing), which forces re-optimization below.
                        If afSavedParams.Length = oStop.NumParameters Then
                            afParams = afSavedParams
                        Else
                            afParams = Nothing
                        End If
                    Else
                        afParams = Nothing
                    End If

                    'Optimize the stop if running a bt or not all parameters found.
                    If bOptimize Or (afParams Is Nothing) Then
                        ' With no backtest records (nLenBT = 0) nothing can be optimized, so
                        ' defaults are used and nothing is added to oRS for this stop.
                        If nLenBT > 0 Then
                            bOptimizeAny = bOptimizeAny Or OptimizeStop(tStopInfo, oDP, oSymbol, anSig, anLongScore, anShortScore, nBegBT, nLenBT)
                            ' oRS is keyed by stop name. SortedList.Add throws if two stops share
                            ' a name.
                            oRS.Add(oStop.Name, tStopInfo.afOptParam)
                            bSaveParams = True
                            afParams = tStopInfo.afOptParam
                        Else
                            afParams = tStopInfo.afDefParam
                        End If
                    Else
                        ' Reused saved parameters go into oRS as well, so a save triggered by
                        ' another stop writes them back and does not drop them from the stored
                        ' set.
                        oRS.Add(oStop.Name, afParams)
                    End If
                Else
                    afParams = tStopInfo.afDefParam
                End If

                'v5.4.1
                'Set the parameters for all active stops.
                SetStopParams(oStop, afParams)
            End If

            'Update status window of optimizer processing.
            If bOptimizeAny Then
                ' Example with three stops: nStop 0 gives 33%, which is above the last mark of 0,
                ' so status is shown and the mark becomes 38. nStop 1 gives 67% (above 38), and
                ' nStop 2 gives 100% (a multiple of 5). Nothing is shown until some optimization
                ' has succeeded.
                nPercent = CInt((nStop + 1) / mcolStops.Count * 100)
                If ((nPercent Mod 5) = 0) Or nPercent > nLastPercentProcess Then
                    ' Any nonzero pass shows the sample-collection message instead of the
                    ' percentage.
                    If nPass <> 0 Then
                        goProcess.ProcessMajor = String.Format("{0}: Collecting Samples...", oDP.Symbol)
                    Else
                        goProcess.ProcessMajor = String.Format("{0}: {1}: Optimizing {2} {3} ({4})%...", oDP.Symbol, msStrategyDisplayName, msUniqueID, sFreq, nPercent) 'V6.3.3
                    End If
                    nLastPercentProcess = nPercent + 5
                End If
            End If

            ' Called on every stop, enabled or not, so the host stays responsive during long
            ' optimizations.
            goProcess.DoEvents(False)

        Next

        'Save current results in NSFiles.
        If bSaveParams Then
            ' Written only when at least one stop was optimized in this call. When every stop
            ' reused saved or default values, the stored file is left as it was.
            CStrategyBlockUtils.SaveResults(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Stops", tSettings, oRS)
        End If

        Return bOptimizeAny
    End Function

    '********************************************************************************************
    'Description: OptimizeStop
    '
    'Parameters: 
    '
    'Returns: 
    '
    'Modified: 
    '********************************************************************************************
    Private Function OptimizeStop(ByRef tStopInfo As TypeStopInfo, ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer) As Boolean
        ' Tunes one stop by running the optimizer on a separate CBlockStops that holds only this
        ' stop. Its parameters are then judged on their own, without cached exits or entries from
        ' this block. Results are written into tStopInfo.afOptParam. The return value is whatever
        ' COptimizator reports.
        Dim i, nEndRec As Integer
        Dim oListArgs As New SortedList
        Dim oStrategyBlock As New CBlockStops  
        Dim oOTDP As COTDPBase
        Dim bOptimizeStops As Boolean

        Try

            bOptimizeStops = False
            ' nEndRec is one past the last backtest record. Example: start 100 and length 50 give
            ' 150, which is used both for the data copy and as the optimizer's end record.
            nEndRec = nStartRec + nNumRec
            ' The optimizer works on a copy of the data made up to nEndRec, so this block's own
            ' data object is not changed by its runs.
            oOTDP = CType(CType(oDP, CDP).Copy(nEndRec), COTDPBase)  ' V5.4.1

            oStrategyBlock.CacheExits = False
            oStrategyBlock.UseEntries = False
            oListArgs.Add("Stop", tStopInfo.oStop)
            ' The same stop object is shared with the temporary block and with oListArgs.
            ' StopOptimizator changes its parameter values in place, so the stop is left holding
            ' whatever values the optimizer set last; PrepareStops then calls SetStopParams
            ' afterwards.
            oStrategyBlock.AddStop(tStopInfo.oStop)

            ' afOptParam is seeded with the defaults so it holds valid values if the optimizer
            ' leaves entries untouched. CopyTo requires afOptParam to be at least as long as
            ' afDefParam.
            tStopInfo.afDefParam.CopyTo(tStopInfo.afOptParam, 0)

            If gtsOptimize.TraceInfo Then
                For i = 0 To tStopInfo.oStop.NumParameters - 1
                Next
            End If

            ' The stop is scored by the exit execution's criterion, not by a criterion of its own.
            ' Only parameters flagged in abOptimize are stepped from min to max by the increment.
            bOptimizeStops = COptimizator.OptimizeMultiParams(oStrategyBlock, True, oOTDP, oSymbol, anSig, anLongScore, anShortScore, nEndRec, True, nStartRec, nNumRec, mtExitExecution.mnOptimizeBy, tStopInfo.abOptimize, tStopInfo.afMinParam, tStopInfo.afMaxParam, tStopInfo.afIncParam, tStopInfo.afDefParam, tStopInfo.afOptParam, tStopInfo.oStop.NumParameters, AddressOf StopOptimizator, oListArgs)

            If gtsOptimize.TraceInfo Then  ' V5.1.9
                For i = 0 To tStopInfo.oStop.NumParameters - 1

                Next
            End If

        Catch ex As Exception
            Throw ex
        End Try

        Return bOptimizeStops

    End Function

    '********************************************************************************************
    'Description: StopOptimizator
    '
    'Parameters: 
    '
    'Returns: 
    '
    'Modified: 
    '********************************************************************************************
    Private Function StopOptimizator(ByRef anSig() As Integer, ByRef nNumSig As Integer, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oListArgs As SortedList, ByVal afParams() As Single) As Boolean
        ' Optimizer callback that applies one candidate parameter set to the stop passed in
        ' oListArgs under "Stop". It always returns True and leaves anSig and nNumSig unchanged.
        Dim nParam As Integer
        Dim oStopBase As CStopBase

        oStopBase = oListArgs.Item("Stop")
        'v5.4.1
        'For all active stops (with/without parameters),
        'set all the parameters to their optimized values.
        For nParam = 0 To oStopBase.NumParameters - 1
            ' Parameters of resolution-percent or amount type are never overwritten and keep their
            ' current values. afParams only needs valid entries at the other indices.
            If Not (oStopBase.ParameterType(nParam) = enuParamType.eParamTypeResolutionPercent) And _
               Not (oStopBase.ParameterType(nParam) = enuParamType.eParamTypeAmount) Then
                oStopBase.ParameterValue(nParam) = afParams(nParam)
            End If
        Next

        Return True

    End Function

    '********************************************************************************************
    'Description: SetStopParams
    '
    'Parameters: 
    '
    'Returns: 
    '
    'Modified: 
    '********************************************************************************************
    Private Sub SetStopParams(ByVal oStop As CStopBase, ByVal afParam() As Single) ' V5.4.1

        ' Applies a chosen parameter set to a live stop, using the same type filter as
        ' StopOptimizator so that tuning and final use agree. afParam must have an entry for each
        ' index up to NumParameters - 1 that is not skipped.
        Dim nParam As Integer

        'v5.4.1
        'For all active stops (with/without parameters),
        'set all the parameters to their optimized values.
        For nParam = 0 To oStop.NumParameters - 1
            If Not (oStop.ParameterType(nParam) = enuParamType.eParamTypeResolutionPercent) And _
               Not (oStop.ParameterType(nParam) = enuParamType.eParamTypeAmount) Then
                oStop.ParameterValue(nParam) = afParam(nParam)
            End If
        Next

    End Sub

    '********************************************************************************************
    'Description: PrepareEntryExecution
    '
    'Parameters: 
    '
    'Returns: 
    '
    'Modified: 
    '********************************************************************************************
    Private Function PrepareEntryExecution(ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal tSettings As TypeAnalyzeSettings, ByVal oProfitData As IProfitData, ByVal bOptimize As Boolean, ByVal nPass As enuNeuralNetworkPass, ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByVal nNumSig As Integer, ByVal nBegBT As Integer, ByVal nLenBT As Integer, ByVal nBegFT As Integer, ByVal nLenFT As Integer) As Boolean
        ' Picks the entry execution parameters into mtEntryExecution.afOptParam: saved values, a
        ' fresh optimization, or the defaults. Returns the incoming bOptimize OR the optimizer's
        ' result, so a backtest call with bOptimize True always returns True.
        Dim sFreq As String

        If mtEntryExecution.bOptimize Then
            sFreq = oDP.Period.DescriptionTL

            'Optimize if running a bt or no previous results found.
            If bOptimize Or Not CStrategyBlockUtils.LoadResult(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Entry", mtEntryExecution.msName, tSettings, mtEntryExecution.afOptParam) Then
                If nLenBT > 0 Then
                    If nPass <> 0 Then
                        goProcess.ProcessMajor = String.Format("{0}: Collecting Samples...", oDP.Symbol)
                    Else
                        goProcess.ProcessMajor = String.Format("{0}: {1}: Optimizing entry execution {2} {3}...", oDP.Symbol, msStrategyDisplayName, msUniqueID, sFreq)
                    End If
                    bOptimize = bOptimize Or OptimizeEntry(oDP, oSymbol, oProfitData, anSig, anLongScore, anShortScore, nBegBT, nLenBT)
                    ' The result is saved right after optimizing, with no check of the optimizer's
                    ' return value.
                    CStrategyBlockUtils.SaveResult(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Entry", mtEntryExecution.msName, tSettings, mtEntryExecution.afOptParam)
                Else
                    ' With no backtest range there is nothing to tune on, so defaults are used and
                    ' nothing is saved.
                    mtEntryExecution.afDefParam.CopyTo(mtEntryExecution.afOptParam, 0)
                End If
            End If
        Else
            mtEntryExecution.afDefParam.CopyTo(mtEntryExecution.afOptParam, 0)
        End If

        Return bOptimize

    End Function

    '********************************************************************************************
    'Description: OptimizeEntry
    '
    'Parameters: 
    '
    'Returns: 
    '
    'Modified: 
    '********************************************************************************************
    Private Function OptimizeEntry(ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer) As Boolean
        ' Tunes the entry execution parameters by running the optimizer on this whole block, with
        ' EntryOptimizator as the callback. The best set found ends up in
        ' mtEntryExecution.afOptParam.
        Dim afOptParam() As Single
        Dim bOptimizeEntry As Boolean
        Dim nEndRec As Integer
        Dim oListArgs As New SortedList
        Dim oOTDP As COTDPBase
        Dim i As Integer

        Try

            bOptimizeEntry = False
            nEndRec = nStartRec + nNumRec
            oOTDP = CType(CType(oDP, CDP).Copy(nEndRec), COTDPBase)
            ' A separate output array is used because EntryOptimizator writes each candidate into
            ' mtEntryExecution.afOptParam during the search.
            ReDim afOptParam(mtEntryExecution.mnNumParam - 1)

            If gtsOptimize.TraceInfo Then
                For i = 0 To mtEntryExecution.mnNumParam - 1
                Next
            End If

            ' Passing Me means each evaluation runs this block's own logic, which reads the
            ' candidate through mtEntryExecution.afOptParam.
            bOptimizeEntry = COptimizator.OptimizeMultiParams(Me, True, oOTDP, oSymbol, anSig, anLongScore, anShortScore, nEndRec, True, nStartRec, nNumRec, mtEntryExecution.mnOptimizeBy, mtEntryExecution.abOptimize, mtEntryExecution.afMinParam, mtEntryExecution.afMaxParam, mtEntryExecution.afIncParam, mtEntryExecution.afDefParam, afOptParam, mtEntryExecution.mnNumParam, AddressOf EntryOptimizator, oListArgs)
            ' Copies the optimizer's chosen values over the last candidate the callback left in
            ' the shared field.
            afOptParam.CopyTo(mtEntryExecution.afOptParam, 0)

            If gtsOptimize.TraceInfo Then
                For i = 0 To mtEntryExecution.mnNumParam - 1
                Next
            End If

        Catch ex As Exception
            Throw ex
        End Try

        Return bOptimizeEntry

    End Function

    '********************************************************************************************
    'Description: EntryOptimizator
    '
    'Parameters: 
    '
    'Returns: 
    '
    'Modified: 
    '********************************************************************************************
    Private Function EntryOptimizator(ByRef anSig() As Integer, ByRef nNumSig As Integer, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oListArgs As SortedList, ByVal afParams() As Single) As Boolean
        ' Makes a candidate visible to the block under evaluation by copying it into the shared
        ' entry parameters. Nothing else is changed, and it always returns True.
        Dim nParam As Integer

        For nParam = 0 To mtEntryExecution.mnNumParam - 1
            mtEntryExecution.afOptParam(nParam) = afParams(nParam)
        Next

        Return True

    End Function

    '********************************************************************************************
    'Description: GetEntryExecutionData
    '
    'Parameters: 
    '
    'Returns: 
    '
    'Modified: 
    '********************************************************************************************
    Private Function GetEntryExecutionData(ByVal oDP As CNSDPBase, ByRef afHighHigh() As Single, ByRef afLowLow() As Single, ByRef nTimeLimit As Integer) As Boolean
        ' Builds highest-high and lowest-low price series for the range entry modes. Entry
        ' parameter 2 is the look-back period and parameter 3 the time limit, so afOptParam must
        ' hold at least four values. Returns False if either indicator fails or gives no data.
        Dim afDummy() As Single
        Dim bDummy As Boolean
        Dim nPeriod As Integer
        Dim oIndicator As CIndicatorBase

        ' CInt rounds to the nearest integer, with halves going to the even value, so 2.5 gives 2
        ' and 3.5 gives 4.
        nPeriod = CInt(mtEntryExecution.afOptParam(2))
        nTimeLimit = CInt(mtEntryExecution.afOptParam(3))

        oIndicator = CVotingEngineLib.CreateIndicatorObject(CStr(gcolAllIndicators.Item("Highest High Price")))
        oIndicator.ParameterValue(0) = nPeriod
        ' Only the first output array is used; the second array and the flag are discarded.
        If Not oIndicator.GetEntryFilterData(oDP, goIndiLib, afHighHigh, afDummy, bDummy) Then
            Return False
        End If
        If afHighHigh Is Nothing Then
            Return False
        End If

        oIndicator = CVotingEngineLib.CreateIndicatorObject(CStr(gcolAllIndicators.Item("Lowest Low Price")))
        oIndicator.ParameterValue(0) = nPeriod
        If Not oIndicator.GetEntryFilterData(oDP, goIndiLib, afLowLow, afDummy, bDummy) Then
            Return False
        End If
        If afLowLow Is Nothing Then
            Return False
        End If

        Return True

    End Function

    '********************************************************************************************
    'Description: GetEntryExecutionTimeBoundaryData
    '
    'Parameters: 
    '
    'Modified: 
    '********************************************************************************************
    Private Sub GetEntryExecutionTimeBoundaryData(ByVal oDP As CNSDPBase, ByRef adDate() As Date, ByRef oTP As INSTradePeriodPC, ByRef nMinsAfterOpen As Integer, ByRef nMinsBeforeClose As Integer)

        ' Returns the dates, the trade period and the minutes-after-open / minutes-before-close
        ' window from entry parameters 0 and 1. Both minute values are 0 when the entry execution
        ' has no parameters, as after InitDefaultEntryExecution. The data must be a COTDPBase for
        ' the cast to succeed.
        adDate = oDP.ArrDate()
        oTP = CType(oDP, COTDPBase).TradePeriodPC
        If mtEntryExecution.afOptParam.Length = 0 Then
            nMinsAfterOpen = 0
            nMinsBeforeClose = 0
        Else
            nMinsAfterOpen = CInt(mtEntryExecution.afOptParam(0))
            nMinsBeforeClose = CInt(mtEntryExecution.afOptParam(1))
        End If

    End Sub

    '********************************************************************************************
    'Description: CalcEntryOrder
    '
    'Parameters: 
    '
    'Returns: 
    '
    'Modified: 
    '********************************************************************************************
    Private Function CalcEntryOrder(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal afHighHigh() As Single, ByVal afLowLow() As Single, ByVal nTimeLimit As Integer, ByVal anScore() As Short, ByVal anSig() As Integer, ByVal nRec As Integer, ByVal nEnd As Integer, ByVal nSigRec As Integer, ByVal bMechanicalExits As Boolean, ByVal nEntryExecution As enumEntryExecution, ByRef nEntryRec As Integer, ByRef bExecuted As Boolean, ByRef oOrder As COrderStrategy) As Boolean
        ' Tries to turn the signal at nSigRec into an entry at record nRec under the given
        ' execution mode. Returns True once the order is filled or has expired. In that case anSig
        ' is updated and oOrder is filled. False means no entry was recorded yet, or the records
        ' could not be mapped, and anSig is left unchanged.
        Dim afSWShortLevel() As Single
        Dim afSWLongLevel() As Single
        Dim anSWShortFlag() As Integer
        Dim anSWLongFlag() As Integer
        Dim bExpired As Boolean
        Dim dCurDate, dSigDate As Date
        Dim fPrice, fLevel As Single
        Dim i, nPriceRec, nLastRec, nExecution, nBaseRec, nBaseSigRec As Integer
        Dim oCalc As CCalculationsBase
        Dim oBaseDP As CNSDPBase
        Dim oOTDP As COTDPBase
        ' One parameter of 0 for the swing-level calculation.
        Dim afCalcParams() As Single = {0}

        ' Every path below that returns True has first set this flag or bExpired.
        bExecuted = False

        'Map the records to the base data for calculated periods.
        If oDP.Period.Calculated Then
            oOTDP = CType(oDP, COTDPBase)
            ' On a calculated period several records can share a date. Only the last record of
            ' that date is handled, so an earlier record returns False and waits for it.
            nLastRec = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oOTDP, nRec)
            If nRec < nLastRec Then
                Return False
            End If
            oBaseDP = oDP.GetDP(enuDPConfirmation.enuNone, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
            If oBaseDP Is Nothing Then
                Return False
            End If
            nLastRec = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oOTDP, nSigRec)
            If nLastRec < 0 Then
                Return False
            End If
            dSigDate = oDP.CloseDate(nLastRec)
            ' Prices are read from the base data, found by the signal's close date. Missing or
            ' out-of-range base records end the attempt with False.
            nBaseSigRec = oBaseDP.FindRecordByDate(dSigDate)
            If nBaseSigRec < 0 Then
                Return False
            End If
            If nBaseSigRec > oBaseDP.NumRec - 1 Then
                Return False
            End If
            dCurDate = oDP.CloseDate(nRec)
            nBaseRec = oBaseDP.FindRecordByDate(dCurDate)
            If nBaseRec < 0 Then
                Return False
            End If
        Else
            oBaseDP = oDP
            nBaseRec = nRec
            nBaseSigRec = nSigRec
        End If

        Select Case nEntryExecution
            Case enumEntryExecution.enuMarketOnClose
                ' Example: with nSigRec 200 and nEnd 200 there is no next record, so the order is
                ' marked expired. Otherwise entry is on nSigRec + 1.
                If nSigRec + 1 > nEnd Then
                    nEntryRec = nEnd
                    nExecution = &HF000000
                    bExpired = True
                Else
                    nEntryRec = nSigRec + 1
                    nExecution = &H3000000
                    bExecuted = True
                End If
                ' The price for market-on-close is always the base close of the signal record, in
                ' both branches.
                oOrder.fEntryValue = oBaseDP.Close(nBaseSigRec)
                oOrder.fEntryPairPrice1 = oBaseDP.PairPrice1(enuPrice.enuClose, oBaseDP.[Date](nBaseSigRec))
                oOrder.fEntryPairPrice2 = oBaseDP.PairPrice2(enuPrice.enuClose, oBaseDP.[Date](nBaseSigRec))

            Case enumEntryExecution.enuMarketOnOpen
                If nRec + 1 > nEnd Then
                    nEntryRec = nEnd
                    nExecution = &HF000000
                    bExpired = True
                Else
                    nEntryRec = nRec + 1
                    nExecution = &H4000000
                    bExecuted = True
                End If
                ' Calculated periods have no matching open to use, so the base close of the signal
                ' record is used instead of the next record's open.
                If oDP.Period.Calculated Then
                    nPriceRec = nBaseSigRec
                    If nPriceRec < 0 Then
                        Return False
                    End If
                    oOrder.fEntryValue = oBaseDP.Close(nPriceRec)
                    oOrder.fEntryPairPrice1 = oBaseDP.PairPrice1(enuPrice.enuClose, oBaseDP.[Date](nPriceRec))
                    oOrder.fEntryPairPrice2 = oBaseDP.PairPrice2(enuPrice.enuClose, oBaseDP.[Date](nPriceRec))
                Else
                    nPriceRec = nEntryRec
                    oOrder.fEntryValue = oBaseDP.Open(nPriceRec)
                    oOrder.fEntryPairPrice1 = oBaseDP.PairPrice1(enuPrice.enuOpen, oBaseDP.[Date](nPriceRec))
                    oOrder.fEntryPairPrice2 = oBaseDP.PairPrice2(enuPrice.enuOpen, oBaseDP.[Date](nPriceRec))
                End If

            Case enumEntryExecution.enuMarketRange
                ' The range order is only tried when none of the &HC0000 bits is set on the
                ' current record. Otherwise it stays unfilled on this record.
                If (anSig(nRec) And &HC0000) = 0 Then
                    If bLong Then
                        ' The breakout level is fixed at the signal record, while the fill is
                        ' checked against the current base bar's open, high and low.
                        fLevel = afHighHigh(nSigRec)
                    Else
                        fLevel = afLowLow(nSigRec)
                    End If
                    bExecuted = CheckStopMarketOrder(bLong, fLevel, oBaseDP.Open(nBaseRec), oBaseDP.High(nBaseRec), oBaseDP.Low(nBaseRec), fPrice)
                    If bExecuted Then
                        nEntryRec = nRec
                        nExecution = &H5000000
                        oOrder.fEntryValue = fPrice
                    ElseIf nRec >= nEnd Or nRec - nSigRec >= nTimeLimit Then
                        nEntryRec = nRec
                        bExpired = True
                    End If
                Else
                    bExecuted = False
                End If

            Case enumEntryExecution.enuLimitRange
                If (anSig(nRec) And &HC0000) = 0 Then
                    If bLong Then
                        fLevel = afHighHigh(nSigRec)
                    Else
                        fLevel = afLowLow(nSigRec)
                    End If
                    ' The same level is passed as both stop and limit price.
                    bExecuted = CheckStopLimitOrder(bLong, fLevel, fLevel, oBaseDP.Open(nBaseRec), oBaseDP.High(nBaseRec), oBaseDP.Low(nBaseRec), fPrice)
                    If bExecuted Then
                        nEntryRec = nRec
                        nExecution = &H6000000
                        oOrder.fEntryValue = fPrice
                    ElseIf nRec >= nEnd Or nRec - nSigRec >= nTimeLimit Then
                        nEntryRec = nRec
                        bExpired = True
                    End If
                Else
                    bExecuted = False
                End If

            Case enumEntryExecution.enuSWLevel
                ' Short-term swing levels come from the base data, with long flag/level in slots
                ' 0/1 and short flag/level in slots 2/3.
                oCalc = CType(oBaseDP, COTDPBase).GetDPCalculation(enuDPCalculationType.enuSwingLevels, enuTerm.enuShortTerm, afCalcParams)
                anSWLongFlag = oCalc.ArrayIntegerData(0)
                afSWLongLevel = oCalc.ArraySingleData(1)
                anSWShortFlag = oCalc.ArrayIntegerData(2)
                afSWShortLevel = oCalc.ArraySingleData(3)
                If bLong Then
                    ' The swing level is used only when flagged on the signal record and inside
                    ' that record's high-low range; otherwise the signal record's close is used.
                    If anSWLongFlag(nBaseSigRec) = 1 And afSWLongLevel(nBaseSigRec) <= oBaseDP.High(nBaseSigRec) And afSWLongLevel(nBaseSigRec) >= oBaseDP.Low(nBaseSigRec) Then
                        oOrder.fEntryValue = afSWLongLevel(nBaseSigRec)
                    Else
                        oOrder.fEntryValue = oBaseDP.Close(nBaseSigRec)
                    End If
                ElseIf anSWShortFlag(nBaseSigRec) = 1 And afSWShortLevel(nBaseSigRec) <= oBaseDP.High(nBaseSigRec) And afSWShortLevel(nBaseSigRec) >= oBaseDP.Low(nBaseSigRec) Then
                    oOrder.fEntryValue = afSWShortLevel(nBaseSigRec)
                Else
                    oOrder.fEntryValue = oBaseDP.Close(nBaseSigRec)
                End If
                nExecution = &H3000000
                ' Entry is on the signal record itself and is always executed. The clearing loop
                ' below then runs zero times.
                nEntryRec = nSigRec
                bExecuted = True

            Case Else
                Return False
        End Select

        'Enter at the close of the last record, or of the record a range order expired on, when not executed.
        If Not bExecuted And (nRec >= nEnd Or bExpired) Then
            nEntryRec = nRec
            nExecution = &HF000000
            oOrder.fEntryValue = oBaseDP.Close(nBaseRec)
            oOrder.fEntryPairPrice1 = oBaseDP.PairPrice1(enuPrice.enuClose, oBaseDP.[Date](nBaseRec))
            oOrder.fEntryPairPrice2 = oBaseDP.PairPrice2(enuPrice.enuClose, oBaseDP.[Date](nBaseRec))
        End If

        If bExecuted Or bExpired Then
            ' Signals between the signal record and the entry record are cleared, so no other
            ' signal fires while the entry is pending.
            For i = nSigRec + 1 To nEntryRec
                anSig(i) = 0
            Next

            ' Direction and execution bits are added only if the entry record has no &HF0000 bits.
            ' After clearing, that holds whenever nEntryRec > nSigRec.
            If (anSig(nEntryRec) And &HF0000) = 0 Then
                If bLong Then
                    anSig(nEntryRec) = anSig(nEntryRec) Or &H10000 Or nExecution
                Else
                    anSig(nEntryRec) = anSig(nEntryRec) Or &H20000 Or nExecution
                End If
            End If

            ' The score is optional; it is read only when the array reaches the signal record.
            If anScore IsNot Nothing AndAlso anScore.Length > nSigRec Then
                oOrder.nADV = anScore(nSigRec)
            End If
            oOrder.sSource = msUniqueID
            oOrder.bLong = bLong
            oOrder.nSigEntryRec = nSigRec
            oOrder.nSigEntryMask = anSig(nSigRec)
            oOrder.nEntryRec = nEntryRec
            If nEntryExecution = enumEntryExecution.enuMarketOnClose Then
                ' Market-on-close orders are always recorded with the &H3000000 code, even when
                ' they expired.
                oOrder.nEntryExecution = &H3000000
            Else
                oOrder.nEntryExecution = nExecution
            End If

            ' An expired entry whose record has a direction bit also gets a side-specific flag
            ' (&H1000 long, &H2000 short) and &H100000. Both are included in nEntryMask.
            If bExpired AndAlso (anSig(nEntryRec) And &H30000) <> 0 Then
                If bLong Then
                    anSig(nEntryRec) = anSig(nEntryRec) Or &H1000
                Else
                    anSig(nEntryRec) = anSig(nEntryRec) Or &H2000
                End If
                anSig(nEntryRec) = anSig(nEntryRec) Or &H100000
            End If
            oOrder.nEntryMask = anSig(nEntryRec)

            ' Pair-trader data skips this step. Otherwise margin and exchange rate are computed at
            ' the price record: the base signal record for calculated periods, the entry record
            ' otherwise.
            If Not oBaseDP.IsPairTrader Then
                If oDP.Period.Calculated Then
                    nPriceRec = nBaseSigRec
                    If nPriceRec < 0 Then
                        Return False
                    End If
                Else
                    nPriceRec = nEntryRec
                End If
                oBaseDP.ProfitData.Calculate(nPriceRec, oOrder.fEntryValue, nPriceRec, oOrder.fEntryValue)
                oOrder.fMargin = CSng(oBaseDP.ProfitData.Margin)
                oOrder.fEntryExchangeRate = CSng(oBaseDP.ProfitData.ExchangeRate)
            End If
        End If

        ' Set on every path that reaches the end, including when False is returned.
        oOrder.bMechanical = MechanicalExits()

        Return bExecuted Or bExpired

    End Function


End Class
