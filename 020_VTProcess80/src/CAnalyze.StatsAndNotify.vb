' Writes one symbol's analysis results to storage and tells listeners about them: voting
' statistics, FocusList rows, pattern-strength tables and backtest date fields. UpdateFL compares
' each strategy's fresh voted statistics with a cache of the last written values, then fills and
' runs one parameterised master-strategy query. The pattern routines first make sure every
' PatternStats table has a row for the symbol, then copy pattern columns into each FocusList table
' by joining on symbol, country, type and exchange. The Notify methods move themselves onto the
' thread owned by gfrmThreadSynch before calling subscribers. The per-timeframe matPCS array,
' counted by mnPCCount, is shared with PCRecord and is reset, emptied or compacted here.
Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTVotingEngine80.modDeclares
Imports VTUtility80.modMain
Imports VTUtility80.modUtilityMain
Imports VTUtility80.modSymbol
Imports VTUtility80.modDBUtils
Imports VTUtility80.modSignals
Imports System.Runtime.InteropServices
Imports System.Xml
Imports VTWeb80
Imports VTExchangeMgr80.CEData.ServerStats
Imports VTPatternEngine80
Imports VTPatternEngine80.modPatterns
Imports vtVotingEngine80.ATSTATS
Imports VTBase80.modTrailingStops
Imports System.Threading

Partial Public Class CAnalyze
    Implements IOTDataNotify
    Implements IAnalyze
    Implements IDisposable

    ''' <summary>
    ''' Writes the group (vote line) signal or its statistics into the chosen strategy's signal set.
    ''' An empty name or "All Strategies" (compared case-insensitively) selects the root set, and
    ''' otherwise the named child is used. The method does nothing if that set cannot be found.
    ''' </summary>
    Private Sub SetGroupSignalStats(ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As VTUtility80.CPeriod, ByVal sStrategy As String, ByVal nNumRecs As Integer, ByVal bSetVoteLineSignals As Boolean, ByRef groupStats As TSTATS)
        Dim nSignals() As Short
        Dim lDates() As Integer
        Dim nLegalGSigs() As Short
        Dim nLegalSigs() As Short
        Dim lDatesGSig() As Integer
        Dim stats As TSTATS
        Dim oStrategySignals As VTBase80.CVotingSignalsBase
        Dim lVoteSignals As Integer
        Dim lIndex As Integer
        Dim bIsAllStrategies As Boolean
        Const DIMS As Integer = 1

        If sStrategy = "" Or StrComp(sStrategy, "All Strategies", CompareMethod.Text) = 0 Then
            oStrategySignals = oSignals
            bIsAllStrategies = True
        Else
            oStrategySignals = oSignals.GetSignals(sStrategy)
        End If
        If oStrategySignals Is Nothing Then Exit Sub

        ' In vote-line mode, child signals are dropped before the new line is set. For All
        ' Strategies this happens one level down, on each strategy's children, and the strategy
        ' nodes themselves are kept.
        If bSetVoteLineSignals Then
            'wipe all the child signals if not all strategies.
            'If All Strategies is selected, we also need to wipe the child signal collections
            If bIsAllStrategies Then
                For lIndex = 0 To oStrategySignals.NumChildSignals - 1
                    oStrategySignals.ChildSignals(lIndex).NumChildSignals = 0
                Next
            Else
                oStrategySignals.NumChildSignals = 0
            End If

            'set the vote line
            If groupStats.lGSig <> 0 And nNumRecs > 0 Then
                ' Builds a vote line that holds exactly one signal, dated groupStats.lGSig and
                ' placed on the last bar. For example, with nNumRecs = 250 the signal index is
                ' 249, and the signal arrays are sized 250 with a zero at slot 249.
                ReDim lDatesGSig(0)
                ReDim lDates(0)
                ReDim nSignals(nNumRecs - 1)
                ReDim nLegalGSigs(nNumRecs - 1)
                lDatesGSig(0) = groupStats.lGSig
                lDates(0) = CShort(nNumRecs - 1)
                nLegalGSigs(nNumRecs - 1) = 0
                lVoteSignals = 1
            Else
                ' When there is no group signal or there are no records, the arrays stay
                ' unallocated and a count of zero tells SetVoteLine there is nothing to read from
                ' them.
                lVoteSignals = 0
            End If
            oStrategySignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, nNumRecs, lVoteSignals, lDatesGSig, lDates, nSignals, nLegalGSigs)
            oStrategySignals.SetVotedStatistics(oPeriod.Periodicity, oPeriod.Compression, groupStats)
        Else
            ' Outside vote-line mode, the existing voted statistics are kept and only the
            ' group-signal date and count are taken from groupStats. This leaves every other
            ' statistic untouched.
            oStrategySignals.VotedStatistics(oPeriod.Periodicity, oPeriod.Compression, stats)
            stats.lGSig = groupStats.lGSig
            stats.fGSigCount = groupStats.fGSigCount
            oStrategySignals.SetVotedStatistics(oPeriod.Periodicity, oPeriod.Compression, stats)
        End If

    End Sub

    '''<summary>
    '''  Update FL for the signals and statistics.
    '''  Updated and removed signals are tracked in the strategy and statistics dictionaries passed in.
    '''</summary>
    Private Sub UpdateFL(ByVal oSignals As CVotingSignalsBase, _
                         ByVal oPeriod As VTUtility80.CPeriod, _
                         ByVal oDP As COTDPBase, _
                         ByVal oTP As VTBase80.INSTradePeriodPC, _
                         ByRef tSettings As TypeAnalyzeSettings, _
                         ByVal oPatternInfo As CPatternInfo, _
                         ByRef tStrategyStats As TSTATS, _
                         ByVal colStats As SortedList(Of String, TSTATS), _
                         ByVal bGroupStats As Boolean _
                         )
        ' colStats is the caller's cache of the last statistics written per key, and this method
        ' keeps it in step. colUpdatedStats collects only the children whose statistics differ
        ' from that cache in this pass.
        Dim oStrategySignals As VTBase80.CVotingSignalsBase
        Dim lTmpStats As TSTATS
        Dim lCt As Integer
        Dim lTmpStrategyStats As TSTATS
        Dim oParamQuery As dao.QueryDef
        Dim tStats As TSTATS
        Dim bExists As Boolean
        Dim bNotEqual As Boolean
        Dim sStrategy As String

        'Create a sorted list of strategy stats that have changed.
        Dim colUpdatedStats As New SortedList(Of String, TSTATS)

        'update FL for the best strategy stats
        oStrategySignals = oSignals.GetSignals(goVote.BestStrategy)
        ' The best strategy feeds the plain FocusList row only for the main timeframe.
        ' tStrategyStats is ByRef, so the caller keeps the last written best-strategy stats and
        ' unchanged stats are not rewritten.
        If oDP.Periodicity = goGlobals.MainPeriodicity AndAlso oDP.Compression = goGlobals.MainCompression Then
            If Not (oStrategySignals Is Nothing) Then
                oStrategySignals.VotedStatistics(oPeriod.Periodicity, oPeriod.Compression, lTmpStats)

                If Not EqualStatsFL(lTmpStats, tStrategyStats) Then
                    SetFieldsForSignals("", oPeriod.Periodicity, oPeriod.Compression, False, bGroupStats, lTmpStats, Nothing)
                    tStrategyStats = lTmpStats
                End If
            Else
                ' lTmpStrategyStats is never assigned, so its default-valued structure acts as the
                ' empty statistics record.
                SetFieldsForSignals("", oPeriod.Periodicity, oPeriod.Compression, False, bGroupStats, lTmpStrategyStats, Nothing)
            End If
        End If

        ' The master query collects parameters from the strategy loop below and runs once at the
        ' end. When it is Nothing, parameter writes are skipped and SetFieldsForSignals receives
        ' Nothing.
        oParamQuery = goProfile.Get_MasterStrategyQuery(oPeriod.Periodicity, oPeriod.Compression, oSignals)
        For lCt = 0 To oSignals.NumChildSignals - 1
            oStrategySignals = oSignals.ChildSignals(lCt)
            oStrategySignals.VotedStatistics(oPeriod.Periodicity, oPeriod.Compression, lTmpStats)

            'Determine if the FL record needs to be updated.  Flag the record for updating if the TMP stats did not exist 
            'or if any of the key fields from the Vote Strategies table do not match the corresponding TMP stats field.
            bExists = colStats.ContainsKey(oStrategySignals.UniqueId)
            ' SortedList.Add throws on a duplicate key, so a changed entry is removed before it is
            ' added again. This replaces the cached value for that UniqueId.
            If bExists Then
                tStats = colStats(oStrategySignals.UniqueId)
                bNotEqual = Not EqualStatsFL(lTmpStats, tStats)
            Else
                bNotEqual = True
            End If

            If bNotEqual Then
                colUpdatedStats.Add(oStrategySignals.UniqueId, lTmpStats)
                If bExists Then
                    colStats.Remove(oStrategySignals.UniqueId)
                End If
                colStats.Add(oStrategySignals.UniqueId, lTmpStats)
            End If
            ' Orders are saved for every child on each call when report data is enabled, whether
            ' or not its statistics changed.
            If goProfile.EnableDataForReports Then
                oStrategySignals.SaveOrders(oDP, goProfile.Name, oPeriod.Periodicity, oPeriod.Compression, tSettings)
            End If
        Next lCt

        'update FL with child signal stats
        For lCt = 0 To goVote.NumStrategies - 1
            ' This pass runs over the strategies configured in the vote, not over the signal
            ' children, so every strategy gets a field value. Disabled timeframes and strategies
            ' with no statistics receive the empty record.
            sStrategy = goVote.Strategy(lCt)
            If goVote.IsTimeFrameEnabledForStrategy(sStrategy, oPeriod.Periodicity, oPeriod.Compression) Then
                If colUpdatedStats.ContainsKey(sStrategy) Then
                    'stats got updated.  Set the corresponding FL fields in the SQL insert statement 
                    lTmpStats = colUpdatedStats.Item(sStrategy)
                    SetFieldsForSignals(sStrategy, oPeriod.Periodicity, oPeriod.Compression, False, bGroupStats, lTmpStats, oParamQuery)
                ElseIf colStats.ContainsKey(sStrategy) Then
                    'stats did not get updated but they already exist in the TMP table. 
                    'Only set the SigMaskDaysInSig param in the SQL insert statement 
                    'because that is the only param value that might change on a FL stats update call.                            
                    If Not (oParamQuery Is Nothing) Then
                        lTmpStats = colStats.Item(sStrategy)
                        ' Parameters are named "par" plus the strategy name. For example, the
                        ' strategy "Trend" fills parameter "parTrend".
                        oParamQuery.Parameters("par" & sStrategy).Value = MaskSignal(lTmpStats.sig, lTmpStats.DaysInSig)
                    End If
                Else
                    'don't have any stats for the strategy, so insert an "empty" record
                    SetFieldsForSignals(sStrategy, oPeriod.Periodicity, oPeriod.Compression, False, bGroupStats, lTmpStrategyStats, oParamQuery)
                End If
            Else
                'don't have any stats for the strategy, so insert an "empty" record
                SetFieldsForSignals(sStrategy, oPeriod.Periodicity, oPeriod.Compression, False, bGroupStats, lTmpStrategyStats, Nothing)
            End If
        Next lCt

        'update FL for all strategies
        oSignals.VotedStatistics(oPeriod.Periodicity, oPeriod.Compression, lTmpStats)

        'Determine if the FL record needs to be updated.  Flag the record for updating if the TMP stats did not exist 
        'or if any of the key fields from the Vote Strategies table do not match the corresponding TMP stats field.
        bExists = colStats.ContainsKey("All Strategies")
        ' The aggregate across all strategies is cached under the fixed key "All Strategies" and
        ' follows the same compare, remove and add rule as the children.
        If bExists Then
            tStats = colStats("All Strategies")
            bNotEqual = Not EqualStatsFL(lTmpStats, tStats)
        Else
            bNotEqual = True
        End If

        If bNotEqual Then
            SetFieldsForSignals("All Strategies", oPeriod.Periodicity, oPeriod.Compression, False, bGroupStats, lTmpStats, Nothing)
            If bExists Then
                colStats.Remove("All Strategies")
            End If
            colStats.Add("All Strategies", lTmpStats)
        End If

        If goProfile.EnableDataForReports Then
            oSignals.SaveOrders(oDP, goProfile.Name, oPeriod.Periodicity, oPeriod.Compression, tSettings)
        End If

        ' The symbol key parameters are filled last, just before the query runs, because they are
        ' the same for every strategy field.
        If Not oParamQuery Is Nothing Then
            oParamQuery.Parameters("parSYMBOL").Value = msSymbol
            oParamQuery.Parameters("parCOUNTRY").Value = msCountry
            oParamQuery.Parameters("parEXCHANGE").Value = msExchange
            oParamQuery.Parameters("parSYMBOLTYPE").Value = mnSymbolType
            oParamQuery.Execute()    'okay if a recordcount is not returned
        End If

        ' Records when signals were last written to FocusList, using the application clock rather
        ' than the system clock.
        mdUpdatedSignals = goGlobals.OT_Now

    End Sub

    ''' <summary>
    ''' This routine will update the statistics to the PS tables for verification
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdatePSLab(ByVal oDP As COTDPBase, ByVal dStartDate As Date, ByVal oTP As VTBase80.INSTradePeriodPC)
        ' Does nothing unless the lab dump mode is on. Pattern FocusList columns are refreshed
        ' only when patterns are also shown.
        If Not goGlobals.LabmodeDump Then Exit Sub


        'need to update the PSTable for that date.
        'I will have to adopt to only working on even dates in this mode and that this must be the START of a vote or all votes.
        'Each vote must then update dDate through ddate - 1.
        '    This applies to PS, SS, Patterns not statistics
        modPatterns.UpdatePSStats(oDP, dStartDate, oTP)

        If goGlobals.LabShowPatterns Then
            UpdateSymbolPatternStats(oDP, 0)
        End If
    End Sub

    ''' <summary>
    ''' Copies pattern columns from the PatternStats table for one strength into every FocusList
    ''' table for this symbol. For example, strength 3 reads "PatternStats3".
    ''' </summary>
    Private Sub UpdateSymbolPatternStats(ByVal oDP As CNSDPBase, ByVal nStrength As VTBase80.enuPatternPower)
        Dim dDate As Date
        Dim sTable As String

        sTable = "PatternStats" & nStrength

        goProcess.ProcessMajor = TL("Updating FocusList Table with Patterns")

        ' dDate is set only in lab-begin mode, with patterns shown and a strength from 1 to 5. In
        ' every other case it keeps the default Date value and is used only by the same kind of
        ' lab check in UpdateSymbolPatternStatsFL.
        If goGlobals.LabModeBegin And goGlobals.LabShowPatterns And nStrength < 6 And nStrength > 0 Then
            dDate = goTradePeriodMgr.MakeTradeDate(oDP.Country, oDP.Exchange, goGlobals.OT_Now, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
        End If

        ' The plain FocusList table is touched only for the main timeframe, while each strategy
        ' and the All Strategies table are always updated.
        If oDP.Periodicity = goGlobals.MainPeriodicity AndAlso oDP.Compression = goGlobals.MainCompression Then
            UpdateSymbolPatternStatsFL(oDP, "FocusList", sTable, dDate, nStrength)
        End If

        For i As Integer = 0 To goVote.NumStrategies - 1
            ' Per-strategy table names follow the pattern
            ' FocusList_<strategy>_<periodicity>_<compression>, with the enum values written as
            ' numbers.
            UpdateSymbolPatternStatsFL(oDP, "FocusList_" & goVote.Strategy(i) & "_" & oDP.Periodicity & "_" & oDP.Compression, sTable, dDate, nStrength)
        Next i

        UpdateSymbolPatternStatsFL(oDP, "FocusList_All Strategies_" & oDP.Periodicity & "_" & oDP.Compression, sTable, dDate, nStrength)

        goProcess.ProcessMajor = TL("Done Updating FocusList Table with Patterns")
    End Sub

    ''' <summary>
    ''' Builds and runs a Jet UPDATE with an inner join that copies PName, PAT, STR and PD from the
    ''' stats row matching this symbol and timeframe. Table names and text values go through
    ''' SQLFixup, and table names are also wrapped in brackets.
    ''' </summary>
    Private Sub UpdateSymbolPatternStatsFL(ByVal oDP As CNSDPBase, ByVal sFLTable As String, ByVal sStatsTable As String, ByVal dDate As Date, ByVal nStr As VTBase80.enuPatternPower)
        Dim sSQL As String

        sFLTable = "[" & SQLFixup(sFLTable) & "]"
        sStatsTable = "[" & SQLFixup(sStatsTable) & "]"

        ' The join maps FocusList [Type] to stats [SymbolType] and [ExchangeName] to [Exchange],
        ' because the two tables use different column names for the same keys.
        sSQL = "UPDATE " & sFLTable & " Inner Join " & sStatsTable & " ON " & sFLTable & ".[Symbol] = " & sStatsTable & ".[Symbol] AND " & sFLTable & ".[Country] = " & sStatsTable & ".[Country] AND " & sFLTable & ".[Type] = " & sStatsTable & ".[SymbolType] AND " _
        & sFLTable & ".[ExchangeName] = " & sStatsTable & ".[Exchange] " _
        & "SET " & sFLTable & ".[PName] = " & sStatsTable & ".[PName], " & sFLTable & ".[PAT] = " & sStatsTable & ".[PAT], " & sFLTable & ".[STR] = " & sStatsTable & ".[STR], " & sFLTable & ".[PD] = " & sStatsTable & ".[PD]"
        sSQL = sSQL & "Where " & sStatsTable & ".[Symbol] = '" & SQLFixup(oDP.Symbol) & "' AND " & sStatsTable & ".[Country] = '" & SQLFixup(oDP.Country) & "' AND " & sStatsTable & ".[Exchange] = '" & SQLFixup(oDP.Exchange) & "' AND " & sStatsTable & ".[SymbolType] = " & oDP.SymbolType & " AND " _
        & sStatsTable & ".[Periodicity] = " & oDP.Periodicity & " AND " & sStatsTable & ".[Compression] = " & oDP.Compression
        ' In lab pattern-stats mode with strength 1 to 5, the update is limited to one date. The
        ' date is written as a US-format #date# literal as Jet expects.
        If goGlobals.LabModeBegin And goGlobals.LabModePatternStats And nStr < 6 And nStr > 0 Then
            sSQL = sSQL & " AND " & sStatsTable & ".[Date] = #" & DateFormatToUS(dDate) & "#"
        End If
        ' dbFailOnError makes DAO raise an error instead of silently skipping rows that fail.
        goGlobals.gdbProfile.Execute(sSQL, dao.RecordsetOptionEnum.dbFailOnError)
    End Sub

    ''' <summary>
    ''' The first pass makes sure pattern-stats rows exist for the symbol. The method then updates
    ''' pattern statistics for strengths 1 through 5 in order, and the result is True once the loop
    ''' has run.
    ''' </summary>
    Private Function UpdatePatternStrengh(ByVal oDP As COTDPBase, ByVal oCurPatternInfo As VTPatternEngine80.CPatternInfo, ByVal oPrevPatternInfo As VTPatternEngine80.CPatternInfo) As Boolean
        Dim bHasPattern As Boolean
        Dim nPowerFound As VTBase80.enuPatternPower
        Dim bExists As Boolean
        Dim lCurPower As VTBase80.enuPatternPower

        lCurPower = 1

        Do

            If Not bExists Then
                CheckPatternStatsSymbol(oDP)
                bExists = True
            End If

            modPatterns.UpdatePatternStats(oDP, oCurPatternInfo, lCurPower)
            If lCurPower = nPowerFound Then
                UpdateSymbolPatternStats(oDP, nPowerFound)
                bHasPattern = True
            End If

            UpdatePatternStrengh = True
            lCurPower = lCurPower + 1
        Loop Until lCurPower > 5

        If Not bHasPattern And nPowerFound <> 0 Then
            If Not bExists Then
                CheckPatternStatsSymbol(oDP)
            End If
            UpdateSymbolPatternStats(oDP, nPowerFound)
            UpdatePatternStrengh = True
        End If
    End Function

    ''' <summary>
    ''' Goes through strengths 0 to 5, six tables in all, and makes sure each table exists and holds
    ''' a row for this symbol and timeframe. This lets later UPDATE joins find a row to change.
    ''' </summary>
    Private Sub CheckPatternStatsSymbol(ByVal oDP As CNSDPBase)
        Dim lCurPower As VTBase80.enuPatternPower
        Dim rs As dao.Recordset
        Dim sSQL As String

        'verify that the records exist
        lCurPower = 0

        Do
            modPatterns.CheckPatternStatsTable(lCurPower)
            sSQL = "SELECT * From [" & SQLFixup("PatternStats" & lCurPower) _
            & "] Where [Symbol] = '" & SQLFixup(oDP.Symbol) & "' AND " _
            & "      [Country] = '" & SQLFixup(oDP.Country) & "' AND " _
            & "      [Exchange] = '" & SQLFixup(oDP.Exchange) & "' AND " _
            & "      [SymbolType] = " & oDP.SymbolType & " AND " _
            & "      [Periodicity] = " & oDP.Periodicity & " AND " _
            & "      [Compression] = " & oDP.Compression
            rs = goGlobals.gdbProfile.OpenRecordset(sSQL)
            ' A missing row is added with strength 0 and an unknown direction, so the later joins
            ' copy neutral values until real pattern statistics are written.
            If rs.EOF Then
                rs.AddNew()
                rs.Fields("Symbol").Value = oDP.Symbol
                rs.Fields("Country").Value = oDP.Country
                rs.Fields("Exchange").Value = oDP.Exchange
                rs.Fields("SymbolType").Value = oDP.SymbolType
                rs.Fields("Periodicity").Value = oDP.Periodicity
                rs.Fields("Compression").Value = oDP.Compression
                rs.Fields("STR").Value = 0
                rs.Fields("PD").Value = enuPatternDirection.Unknown
                rs.Update(1, False)
            End If
            rs.Close()
            lCurPower = lCurPower + 1
        Loop Until lCurPower > 5
    End Sub

    ''' <summary>
    ''' When called from a thread other than the one owning gfrmThreadSynch, the method re-enters
    ''' itself through Invoke, which blocks until it has run on that thread. Subscribers are
    ''' therefore always called on that one thread.
    ''' </summary>
    Private Sub NotifyChange()

        Dim oServer As IOTAnalyzeNotify

        If gfrmThreadSynch.InvokeRequired Then
            gfrmThreadSynch.Invoke(New DelegateThreadSynchSub(AddressOf NotifyChange))
        Else
            For Each oServer In mcolNotify
                If Not (oServer Is Nothing) Then
                    ' Asks each non-null subscriber to reload every vote, across all
                    ' periodicities.
                    oServer.NotifyChange(Me, IOTAnalyzeNotify.enuAnalysisChangedType.allReloadVote, enuPeriodicity.all, 0)
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' Tells each subscriber, and then goAnalyzeServer, about every timeframe flagged for analysis.
    ''' Timeframes with Analyze off are skipped.
    ''' </summary>
    Public Sub NotifyClients() 'selectivly notify the clients based on periods.

        Dim sStr As String = String.Empty

        Try
            Dim oServer As IOTAnalyzeNotify
            Dim oPeriod As VTUtility80.CPeriod
            Dim lCt As Integer

            'note that let the alternate thread handle updates for vote line updates that happen from engine
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.Invoke(New DelegateThreadSynchSub(AddressOf NotifyClients))
            Else
                For Each oServer In mcolNotify
                    If Not (oServer Is Nothing) Then
                        For lCt = 0 To goVote.NumPeriods - 1
                            oPeriod = goVote.Period(lCt)
                            If oPeriod.Analyze Then
                                oServer.NotifyVote(Me, oPeriod.Periodicity, oPeriod.Compression)
                            End If
                        Next
                    End If
                Next

                ' The global analyze server is notified apart from the subscriber list and is not
                ' checked for Nothing.
                oServer = goAnalyzeServer
                For lCt = 0 To goVote.NumPeriods - 1
                    oPeriod = goVote.Period(lCt)
                    If oPeriod.Analyze Then
                        oServer.NotifyVote(Me, oPeriod.Periodicity, oPeriod.Compression)
                    End If
                Next lCt
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStr, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same as NotifyClients but for one timeframe only. When marshalled, the arguments travel as
    ''' an object array in parameter order.
    ''' </summary>
    Public Sub NotifyClientsPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim sStr As String = String.Empty

        Try
            Dim oServer As IOTAnalyzeNotify
            'notify alernate threads
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.Invoke(New DelegateThreadSynchSubPC(AddressOf NotifyClientsPC), New Object() {nPeriodicity, nCompression})
            Else
                For Each oServer In mcolNotify
                    If Not (oServer Is Nothing) Then
                        oServer.NotifyVote(Me, nPeriodicity, nCompression)
                    End If
                Next

                oServer = goAnalyzeServer
                oServer.NotifyVote(Me, nPeriodicity, nCompression)
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStr, False)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps every timeframe record but zeroes its offset and releases its signals reference, so
    ''' later work starts those timeframes from scratch.
    ''' </summary>
    Public Sub ResetOffset()
        Dim sStr As String = String.Empty

        Try
            Dim lCt As Integer

            For lCt = 0 To mnPCCount - 1
                matPCS(lCt).lOffset = 0
                matPCS(lCt).oSignals = Nothing
            Next lCt

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStr, False)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves a one-element array behind; mnPCCount = 0 is what marks it empty, so code must read
    ''' the count and not the array bound.
    ''' </summary>
    Public Sub ClearAllSignals()
        Dim sStr As String = String.Empty

        Try
            ReDim matPCS(0)
            mnPCCount = 0
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStr, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes at most one entry for this timeframe and keeps the order of the rest. From the first
    ''' match onward, each slot takes the next one. For example, with entries A, B, C, removing B
    ''' gives A, C, C, and the array is then trimmed to A, C.
    ''' </summary>
    Public Sub ClearTimeFrameSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim sStr As String = String.Empty

        Try
            Dim lCt As Integer
            Dim bfound As Boolean

            bfound = False

            ' An empty list returns at once, so the last-slot check below never reads a record
            ' that is not in use.
            If mnPCCount = 0 Then Exit Sub

            For lCt = 0 To mnPCCount - 2
                If matPCS(lCt).nPeriodicity = nPeriodicity And matPCS(lCt).nCompression = nCompression Then
                    bfound = True
                End If
                If bfound Then
                    matPCS(lCt) = matPCS(lCt + 1)
                End If
            Next lCt
            ' After the loop, lCt indexes the last used slot, which the loop never compares. For a
            ' single entry the loop does not run and lCt is 0.
            If Not bfound And matPCS(lCt).nPeriodicity = nPeriodicity And matPCS(lCt).nCompression = nCompression Then
                bfound = True
            End If

            If bfound Then
                mnPCCount = mnPCCount - 1
                ' When the last entry is removed, one slot is kept, matching ClearAllSignals.
                If mnPCCount = 0 Then
                    ReDim Preserve matPCS(0)
                Else
                    ReDim Preserve matPCS(mnPCCount - 1)
                End If
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStr, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the backtest dates for the symbol in one batch between BeginUpdate and EndUpdate. The
    ''' helpers are therefore called with bInitializeSymbol False so they do not open a second
    ''' batch.
    ''' </summary>
    Private Sub SaveAnalysisFields(ByRef tSettings As TypeAnalyzeSettings)
        Dim lPtr As Integer
        Dim lCt As Integer
        Dim oPeriod As VTUtility80.CPeriod

        ' Begin a List.  All further updates will improve performance.
        ' Make sure to call End List after exiting the loop.
        moSymbol.Initialize(msSymbol, msCountry, msExchange, mnSymbolType)
        moSymbol.BeginUpdate()

        For lCt = 0 To goVote.NumPeriods - 1
            oPeriod = goVote.Period(lCt)
            If oPeriod.Analyze Then
                ' PCRecord returns a negative index when the timeframe has no record; with False
                ' as its last argument it is used only to look one up here.
                lPtr = PCRecord(oPeriod.Periodicity, oPeriod.Compression, False)
                If lPtr >= 0 Then
                    Call SetBTFieldsPC(matPCS(lPtr).stats.dBTBeginDate, False)
                End If
            End If
        Next lCt

        ' The backtest end is the floating end date when floating backtests are on, and otherwise
        ' the fixed end date.
        Call SetBTFields(True, tSettings.dBTRunDate, IIf(tSettings.bFloatingBacktest, tSettings.dBTEndDate, tSettings.dBTFixedEndDate), False)

        moSymbol.EndUpdate()

        mdBackTestDate = mdMarketDate
        mdUpdatedBackTest = tSettings.dBTRunDate

        Call NeedToTest()

        ' The same key is written twice. The second write stores the daily trade date for the
        ' current application time and replaces the Now value stored just before.
        goProfileIni.SaveData("To Do List", "LastTestSystems Date", Now)

        Dim TestSystemsDate As Date = goTradePeriodMgr.DefaultTP(enuPeriodicity.Day, 1).MakeTradeDate(goGlobals.OT_Now)

        goProfileIni.SaveData("To Do List", "LastTestSystems Date", TestSystemsDate)

    End Sub

#Region "Helper functions"

    ''' <summary>
    ''' With bInitializeSymbol True this method opens and closes its own symbol batch, and with
    ''' False it expects the caller to have one open.
    ''' </summary>
    Private Sub SetBTFieldsPC(ByVal dBTBegin As Date, ByVal bInitializeSymbol As Boolean)
        If bInitializeSymbol Then
            moSymbol.Initialize(msSymbol, msCountry, msExchange, mnSymbolType)
            moSymbol.BeginUpdate()
        End If
        moSymbol.SetDate("BTStart", False, dBTBegin)

        If bInitializeSymbol Then
            moSymbol.EndUpdate()
        End If
    End Sub

    Private Sub SetBTFields(ByVal bSuccess As Boolean, ByVal dBTRunDate As Date, ByVal dBTEnd As Date, ByVal bInitializeSymbol As Boolean)

        If bInitializeSymbol Then
            moSymbol.Initialize(msSymbol, msCountry, msExchange, mnSymbolType)
            moSymbol.BeginUpdate()
        End If

        ' On failure, only BTRunDate is written, with a fixed date and a False flag, and BTEnd is
        ' left as it was.
        If bSuccess = True Then
            moSymbol.SetDate("BTRunDate", True, dBTRunDate)
            moSymbol.SetDate("BTEnd", True, dBTEnd)
        Else
            moSymbol.SetDate("BTRunDate", False, #1/1/1998#)
        End If

        If bInitializeSymbol Then
            moSymbol.EndUpdate()
        End If
    End Sub

#End Region

End Class
