Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTUtility80
Imports GalteRix
Imports VTPatternEngine80
Imports VTVotingEngine80
Imports System.Runtime.InteropServices


Partial Public Class CAnalyze
    Implements IOTDataNotify, IAnalyze, IDisposable

    '11-05-10
#Region " Public Vote - Parameters Changed "
    ''' <summary>
    ''' Full pass: runs analysis as needed, then updates the display. Exceptions accepted by
    ''' FilterNativeException are logged and not rethrown.
    ''' </summary>
    Public Sub Vote(ByVal oVote As CStrategyManager, ByVal oGeometry As CGeometry, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nPatternPower As enuPatternPower, ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean, ByVal bUseOffset As Boolean, ByVal dOffset As Date, ByVal tSettings As VTBase80.TypeAnalyzeSettings, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Short, ByVal sProfileName As String) '  IAnalyze.Vote
        Dim nativeExceptionInfo As String = String.Empty
        Try
            DoVote(oVote, oGeometry, nPeriodicity, nCompression, nPatternPower, bRunStrategies, bRunPatterns, bUseOffset, dOffset, False, tSettings, nMinPeriodicity, nMinCompression, sProfileName)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, nativeExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nativeExceptionInfo, False)
        End Try
    End Sub
    Public Sub UpdateVoteInOtherGroups(ByVal oVote As CStrategyManager, ByVal oGeometry As CGeometry, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nPatternPower As enuPatternPower, ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean, ByVal bUseOffset As Boolean, ByVal dOffset As Date) '  IAnalyze.Vote
        Dim nativeExceptionInfo As String = String.Empty
        Dim tSettings As TypeAnalyzeSettings
        Try
            ' tSettings is left at its default here; with bUpdateOnly True, DoVote never passes it
            ' on to the analysis.
            DoVote(oVote, oGeometry, nPeriodicity, nCompression, nPatternPower, bRunStrategies, bRunPatterns, bUseOffset, dOffset, True, tSettings)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, nativeExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nativeExceptionInfo, False)
        End Try
    End Sub

    Private Sub DoVote(ByVal oVote As CStrategyManager, ByVal oGeometry As CGeometry, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nPatternPower As enuPatternPower, ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean, ByVal bUseOffset As Boolean, ByVal dOffset As Date, ByVal bUpdateOnly As Boolean, ByVal tSettings As VTBase80.TypeAnalyzeSettings, Optional ByVal nMinPeriodicity As enuPeriodicity = 0, Optional ByVal nMinCompression As Short = 0, Optional ByVal sProfileName As String = Nothing)
        Dim bRunAnalysis As Boolean
        If moData Is Nothing Then Return
        ' These early returns happen before Busy is set, so Busy is left as it was.
        If Not goAnalyzeServer.Analyze Or goAnalyzeServer.AnalyzeDisabled Then Return

        Dim oPC As CDP = Nothing
        Try
            '7/10/06 sync analyze, keep it from stupid multithreading messing up the operation.
            goAnalyzeServer.Busy = True

            Dim oDP As CDP
            oDP = moData.DPObject(nPeriodicity, nCompression)
            ' Every later step reads this copy; it is disposed at DisposeCopy, or in Finally on an early exit.
            oPC = oDP.Copy

            If bUseOffset = False Then
                ' Without an offset, data whose last bar is not recent skips both analysis and the
                ' display update.
                If RecentBar(oPC) = False Then Return
            End If

            If bUpdateOnly = False Then
                bRunAnalysis = RunAnalysisAsNeeded(oVote, oPC, nPeriodicity, nCompression, oPC.Period.BasePeriodicity, oPC.Period.BaseCompression, _
                                                   bRunStrategies, bRunPatterns, tSettings, nMinPeriodicity, nMinCompression, sProfileName)
            End If

            '1/24/07 - Update Signal data if we ran analysis or if we are only updating.
            If bRunAnalysis Then
                If bRunPatterns = True Then GoTo UpdateGeometry
                If bRunStrategies = True Then GoTo UpdateGeometry
            End If

            If bUpdateOnly Then GoTo UpdateGeometry
            GoTo DisposeCopy

UpdateGeometry:
            UpdateGeometrySignal(oVote, oPC, oGeometry, nPeriodicity, nCompression, nPatternPower, bUseOffset, dOffset, False, bRunStrategies, bRunPatterns)
            ' 2/8/10 leave the analyze icon.. they are using it as an icon to show that the pc database is done being created.
            NotifyClientsPC(nPeriodicity, nCompression)

DisposeCopy:
            ' 7/10/06 sync analyze, keep it from stupid multithreading messing up the operation.  v6.7.40
            oPC.Dispose()
            oPC = Nothing

        Finally
            If Not oPC Is Nothing Then oPC.Dispose()
            '7/10/06 sync analyze, keep it from stupid multithreading messing up the operation.
            If Not goAnalyzeServer Is Nothing Then goAnalyzeServer.Busy = False
        End Try

    End Sub
#End Region

#Region " UpdateGeometrySignal - Thread Safe "
    ' Created update Geometry signals so we can control when "Select Symbol By Signal" changes.
    ' Thread Safe - Not modifying classvariables
    Private Sub UpdateGeometrySignal(ByVal oVote As CStrategyManager, ByVal oDP As CNSDPBase, ByVal oGeometry As CGeometry, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nPatternPower As enuPatternPower, ByVal bUseOffset As Boolean, ByVal dOffset As Date, ByVal bRefreshPatterns As Boolean, ByVal bRunStrategy As Boolean, ByVal bRunPattern As Boolean)
        Dim nPCIndex As Integer
        'hold off setting until the end.. it causes all the display to reset and we don't want that constantly throughout the process.
        Dim nMainSig As Integer
        Dim bLastBar As Boolean
        Dim bSetGeometry As Boolean
        Dim bSetPattern As Boolean
        Dim nTrueIndex As Integer

        If oGeometry Is Nothing Then Exit Sub

        'Set the mt signal even if the analysis did not run.
        SetMTSignals(oVote, oDP, oGeometry, bUseOffset, dOffset, bRunStrategy)

        ' Only the chart's current timeframe continues to its main signal and pattern.
        If nPeriodicity <> goTransform.Periodicity Or nCompression <> goTransform.Compression Then Exit Sub

        nPCIndex = FindPCIndex(nPeriodicity, nCompression)
        bSetGeometry = True
        bSetPattern = True

        '1/14/08 - added bRunStrategy (for signals).  Only set data if we run the strategy signal.
        If bRunStrategy = True AndAlso (nPCIndex <> -1 And oDP.NumRec > 0) Then
            ' The last record is used, so the signal does not change with whether the current bar is complete or not.
            Dim nRecLast As Integer = oDP.NumRec - 1

            If Not matPCS(nPCIndex).oSignals Is Nothing Then
                Dim ptStrategy As VTBase80.TSTATS
                Dim oSignals As CVotingSignalsBase
                oSignals = matPCS(nPCIndex).oSignals.GetSignals(oVote.BestStrategy)
                If oSignals Is Nothing Then
                    oGeometry.SetSignalData(enuSignal.sigNoSignal, 0)
                    'set the current signal data
                    'added signal data per periodicity and compression - 12/18/08
                    oGeometry.SetSignalDataPC(nPeriodicity, nCompression, nMainSig, 0)
                Else
                    ' 4/28/08
                    Dim nFinalSignals As Integer
                    Dim taSigData() As Integer
                    Dim taRecData() As Integer
                    Dim taPastData() As Short
                    Dim asSources() As String
                    oSignals.VotedStatistics(nPeriodicity, nCompression, ptStrategy)

                    ' The same array receives both past-data outputs; neither is read in this
                    ' method.
                    nFinalSignals = oSignals.VotedSignals(nPeriodicity, nCompression, taSigData, taRecData, taPastData, taPastData)

                    'added orderstrategy array to vote for multiple strategies..
                    Dim orders() As VTBase80.COrderStrategy
                    oSignals.GetOrders(nPeriodicity, nCompression, orders)
                    CType(oSignals, CVotingSignalsBase).GetSignalSources(nPeriodicity, nCompression, asSources)

                    '4/17/07 Added check for order details with the geometry object..
                    'if orders are present, set the number of bars.
                    If Not orders Is Nothing AndAlso orders.Length > 0 Then
                        ' Number of bars since the last order's entry record. For example, 250
                        ' records with the last entry at record 240 gives 9; -1 means no orders.
                        oGeometry.Bars = oDP.NumRec - 1 - orders(orders.Length - 1).nSigEntryRec
                    Else
                        oGeometry.Bars = -1
                    End If

                    oGeometry.Stats = ptStrategy

                    If bUseOffset <> False Then
                        nRecLast = GetDPRecord(oDP, bUseOffset, dOffset)
                        nTrueIndex = FindRecordInSignalArray(nRecLast, taRecData)
                    Else
                        nTrueIndex = (nFinalSignals - 1)
                    End If

                    Dim sSrc As String
                    ' The name is cleared first and only set again when a signal is shown.
                    oGeometry.StrategyName = ""
                    If nTrueIndex >= 0 Then
                        ' The newest signal record must reach the viewed record. Without an offset
                        ' that is the last bar, so an older final signal shows nothing.
                        If taRecData(nFinalSignals - 1) >= nRecLast Then
                            bLastBar = (taRecData(nTrueIndex) = oDP.NumRec - 1)

                            If bUseOffset <> False Then
                                ' During replay, "last bar" means the signal sits on the replay
                                ' record rather than on the end of the data.
                                bLastBar = TIIf(taRecData(nTrueIndex) = nRecLast, True, False)
                                'use offset to return whether or not all that we should see, if we are on the last bar, a re-enforced bar..
                                ' etc..
                                nMainSig = ConvertSignalToSignalEnum(taSigData(nTrueIndex), True)
                                If Not asSources Is Nothing AndAlso asSources.Length > 0 Then
                                    ' asSources is indexed by signal index, in parallel with
                                    ' taSigData.
                                    sSrc = asSources(nTrueIndex)
                                Else
                                    sSrc = ptStrategy.sStrategy
                                End If
                            Else
                                nMainSig = ConvertSignalToSignalEnum(taSigData(nTrueIndex), bLastBar)
                                sSrc = ptStrategy.sStrategy
                            End If

                            '4/5/07 have to process the signals in the real time signals array... it may not have all the reinforced and partial signals.
                            nMainSig = ProcessSignal(nMainSig, taSigData, nTrueIndex, nRecLast, taRecData, bLastBar)

                            oGeometry.SetSignalData(nMainSig, 0)
                            'added signal data per periodicity and compression - 12/18/08
                            oGeometry.SetSignalDataPC(nPeriodicity, nCompression, nMainSig, 0)
                            oGeometry.StrategyName = sSrc
                            bSetGeometry = False
                        End If
                    End If
                End If
            End If

            ' This block sits inside the strategy check, so patterns are only picked up when
            ' bRunStrategy is True and data exists. Otherwise bSetPattern stays True and the
            ' pattern is cleared at the end.
            If bRunPattern AndAlso goPatternMgr.PatternsEnabled And matPCS(nPCIndex).bPatternsInfoValid Then
                'Do not change pattern if record is outside dataset..
                If nRecLast > -1 And nRecLast <= UBound(matPCS(nPCIndex).aoPatternsInfo) Then
                    oGeometry.PatternData = matPCS(nPCIndex).aoPatternsInfo(nRecLast)
                    'If the pattern is different, change the geometry pattern.
                    If Not oGeometry.PatternData Is Nothing Then
                        bSetPattern = False

                        ' Final patterns are recomputed only during replay or an explicit refresh.
                        If bUseOffset Or bRefreshPatterns Then
                            goPatternMgr.GetFinalPatterns(oDP, oGeometry.PatternData, nRecLast)
                        End If

                        'Check even while playing back and sliding along.. don't want the left most pattern to disappear... we have to check if the current pattern has 'disappeared' off the left of the graph. or been outside the right edge of the graph several bars ago (by the visibility).
                        If goPatternMgr.PatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge And goPatternMgr.RightEdge <= oDP.NumRec Then
                            Dim nPatternIndex As Integer
                            ' This is the first bar of the visible window. For example, nRecLast
                            ' 300 with RightEdge 100 gives 201, and a pattern whose final date is
                            ' before that bar's date is dropped.
                            nPatternIndex = nRecLast - goPatternMgr.RightEdge + 1
                            If nPatternIndex >= 0 AndAlso nPatternIndex < oDP.NumRec Then

                                'if the final date of the pattern is before the date of the visibility left edge, then set the pattern to nothing (patterns aren't set visible)
                                If oGeometry.PatternData.FinalDate(nPatternPower) < oDP.Date(nPatternIndex) Then
                                    bSetPattern = True
                                End If
                            Else
                                ' Otherwise just set the Pattern in the GEometry to nothing.
                                bSetPattern = True
                            End If
                        End If
                    End If
                End If
            End If
        End If

        'v4.4.29 - In real time mode we want the setup as of the current time, not as of the replay time.
        If goGlobals.SetupColumnPresent Then
            If bUseOffset Then
                '1/22/2014
                CalculateSetupColumn(moData, goTransform.Periodicity, goTransform.Compression, False)
            Else
                For nSetupIndex As Integer = 0 To mnPCCount - 1
                    '1/22/2014
                    CalculateSetupColumn(moData, matPCS(nSetupIndex).nPeriodicity, matPCS(nSetupIndex).nCompression, True)
                Next
            End If
        End If
        ' Fallback when no signal qualified: no signal and an empty strategy name.
        If bSetGeometry = True Then
            oGeometry.SetSignalData(enuSignal.sigNoSignal, 0)
            'added signal data per periodicity and compression - 12/18/08
            oGeometry.SetSignalDataPC(nPeriodicity, nCompression, nMainSig, 0)
            oGeometry.StrategyName = ""
        End If

        If bSetPattern Then
            oGeometry.PatternData = Nothing
        End If

    End Sub
#End Region

#Region " Set Multi-Timeframe Signal - Thread Safe "
    '!!!!!!!!!!!!!!!THREAD SAFE.. no modifying class variables.
    Private Sub SetMTSignals(ByVal oVote As CStrategyManager, ByVal oDP As CNSDPBase, ByVal oGeometry As CGeometry, ByVal bUseOffset As Boolean, ByVal dOffset As Date, ByVal bRunStrategy As Boolean)
        Dim nPCIndex As Integer
        Dim nTrueIndex As Integer
        Dim nRecLast As Integer
        Dim bSetSignal As Boolean
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim oDP2 As CNSDPBase
        If oGeometry Is Nothing Then Exit Sub

        '9/14/06
        '!!!!!!!!!!!setting mt signal loses the signal # at the cateogry... due to setsignaldata
        ' can't go below 1  !!!!!!!!!!!!

        For nPCIndex = 0 To matPCS.Length - 1
            nPeriodicity = matPCS(nPCIndex).nPeriodicity
            If nPeriodicity = enuPeriodicity.PeriodNone OrElse nPeriodicity = enuPeriodicity.Transform Then Continue For
            nCompression = matPCS(nPCIndex).nCompression

            ' The chart's own timeframe is skipped; UpdateGeometrySignal sets it.
            If goTransform.Periodicity <> nPeriodicity OrElse goTransform.Compression <> nCompression Then
                oDP2 = moData.DPObject(nPeriodicity, nCompression)
                bSetSignal = True
                If oDP2.NumRec > 0 Then

                    '7/29/09 - if we are doing MT calcs we will use the newest signal. (nRecLast is not always the last rec depending upon if the bar is complete)
                    nRecLast = oDP2.NumRec - 1

                    ' ok let's see if we have orders at this period..
                    Dim ptStrategy As VTBase80.TSTATS
                    Dim nFinalSignals As Integer
                    Dim bLastBar As Boolean
                    Dim nMTSig As Integer
                    Dim oSignals As CVotingSignalsBase
                    Dim taSigData() As Integer
                    Dim taRecData() As Integer
                    Dim taPastData() As Short
                    If Not matPCS(nPCIndex).oSignals Is Nothing Then
                        oSignals = matPCS(nPCIndex).oSignals.GetSignals(oVote.BestStrategy)
                        If oSignals Is Nothing Then
                            ' bSetSignal is still True here, so the write at the end of the loop
                            ' follows with 0.
                            oGeometry.SetSignalDataPC(nPeriodicity, nCompression, enuSignal.sigNoSignal, 0)
                        Else

                            oSignals.VotedStatistics(nPeriodicity, nCompression, ptStrategy)

                            nFinalSignals = oSignals.VotedSignals(nPeriodicity, nCompression, taSigData, taRecData, taPastData, taPastData)

                            If bUseOffset <> False Then
                                nRecLast = GetDPRecord(oDP2, bUseOffset, dOffset)
                                nTrueIndex = FindRecordInSignalArray(nRecLast, taRecData)
                            Else
                                nTrueIndex = (nFinalSignals - 1)
                            End If

                            If nTrueIndex >= 0 Then
                                'the signal # must last at least to the current time period
                                If taRecData(nFinalSignals - 1) >= nRecLast Then

                                    bLastBar = (taRecData(nTrueIndex) = oDP2.NumRec - 1)

                                    If bUseOffset <> False Then
                                        bLastBar = TIIf(taRecData(nTrueIndex) = nRecLast, True, False)
                                        'use offset to return whether or not all that we should see, if we are on the last bar, a re-enforced bar..
                                        ' etc..
                                        nMTSig = ConvertSignalToSignalEnum(taSigData(nTrueIndex), True)
                                    Else
                                        nMTSig = ConvertSignalToSignalEnum(taSigData(nTrueIndex), bLastBar)
                                    End If

                                    nMTSig = ProcessSignal(nMTSig, taSigData, nTrueIndex, nRecLast, taRecData, bLastBar)

                                    oGeometry.SetSignalDataPC(nPeriodicity, nCompression, nMTSig, 0)
                                    bSetSignal = False
                                End If
                            End If
                        End If
                    End If
                End If
                If bSetSignal = True Then
                    oGeometry.SetSignalDataPC(nPeriodicity, nCompression, 0, 0)
                End If
            End If
        Next

    End Sub
#End Region

#Region " Process Signal - Thread Safe "
    'Thread Safe - no classvariable modification
    Private Function ProcessSignal(ByVal nSig As Integer, ByVal anSig() As Integer, ByVal nSigRecIndex As Integer, ByVal nSigRec As Integer, ByVal anRec() As Integer, ByVal bLastBar As Boolean) As Integer
        Dim bPastBar As Boolean
        If bLastBar Then
            'if you are on the last bar you can reinforce if the previous signal did not already reverse and turn on this signal...
            ' e.g. CurrentSignal = .4 .3.. previous signal may have been a .4 .3.. 
            If nSig = enuSignal.sigNoSignal Then
                ' At least two earlier signals are needed; with fewer, a sigNoSignal on the last
                ' bar stays sigNoSignal.
                If nSigRecIndex >= 2 Then
                    nSig = ConvertSignalToSignalEnum(anSig(nSigRecIndex - 1), False)
                    ' Any of the three bit fields in the signal two back decides the direction: a
                    ' field value of 1 (&H10000, &H200 or 1) makes it sigLongRe and a value of 2
                    ' makes it sigShortRe. If none matches, the previous signal's partial
                    ' conversion from the line above stays.
                    If (anSig(nSigRecIndex - 2) And &H30000) = &H10000 Or (anSig(nSigRecIndex - 2) And &H600) = &H200 Or (anSig(nSigRecIndex - 2) And 7) = 1 Then
                        nSig = enuSignal.sigLongRe
                    ElseIf (anSig(nSigRecIndex - 2) And &H30000) = &H20000 Or (anSig(nSigRecIndex - 2) And &H600) = &H400 Or (anSig(nSigRecIndex - 2) And 7) = 2 Then
                        nSig = enuSignal.sigShortRe
                    End If
                End If
            End If
        Else
            ' A reversal shows only on its own bar; once the viewed record is past the signal's
            ' record it becomes no signal.
            If nSig = enuSignal.sigReversal And nSigRec > anRec(nSigRecIndex) Then
                nSig = enuSignal.sigNoSignal
            Else
                ' v4.4.82
                bPastBar = nSigRec > anRec(nSigRecIndex)

                ' check for prev sig.. and set partial or reinforcement.. also, only do this if it is a "real" signal..not an empty one due to no strategies etc..
                If bPastBar And ((anSig(nSigRecIndex) And 7) <> 0 OrElse (anSig(nSigRecIndex) And &H30000) <> 0) Then
                    ' only apply partial or re versions to actual signals not PENDINGS
                    If nSig = enuSignal.sigBuy Then
                        nSig = enuSignal.sigLongRe
                    ElseIf nSig = enuSignal.sigShort Then
                        nSig = enuSignal.sigShortRe
                    End If
                End If
                'v4.4.73 don't allow longs and shorts to reinforce each other
                If (Not mbShowReinforcedSignals) Or nSigRec > anRec(nSigRecIndex) Then
                    If (nSig And &H600) = &H200 Then
                        nSig = enuSignal.sigLongRe
                    ElseIf (nSig And &H600) = &H400 Then
                        nSig = enuSignal.sigShortRe
                    End If
                End If
            End If
        End If

        Return nSig

    End Function
#End Region

#Region " Find Record In Signal Array - Thread Safe "
    ''' <summary>
    ''' Returns the index of the last entry equal to or below nSigRec, assuming anRec ascends, and
    ''' -1 when nSigRec lies before the first entry or past the last. For example, with anRec {3, 7,
    ''' 12}, record 9 gives 1, record 7 gives 1, and records 2 and 20 both give -1. An empty array
    ''' gives -1, but an array of Nothing makes UBound throw.
    ''' </summary>
    Private Function FindRecordInSignalArray(ByVal nSigRec As Long, ByRef anRec() As Integer) As Integer
        Dim nIndex As Integer
        For nIndex = 0 To UBound(anRec)
            If anRec(nIndex) > nSigRec Then Return nIndex - 1
            If anRec(nIndex) = nSigRec Then Return nIndex
        Next
        Return -1
    End Function
#End Region

#Region " Run Analysis As Needed - Thread Safe - no Classvariables modified "
    Private Function RunAnalysisAsNeeded(ByVal oVote As CStrategyManager, ByVal oDP As COTDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short, _
                                         ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean, _
                                         ByVal tSettings As VTBase80.TypeAnalyzeSettings, Optional ByVal nMinPeriodicity As enuPeriodicity = 0, Optional ByVal nMinCompression As Short = 0, Optional ByVal sProfileName As String = Nothing) As Boolean
        Dim lMinorStart1 As Double
        Dim lMinorTime As Double
        Dim lMajorStart As Double
        Dim nFirstRec As Integer
        Dim nLastRec As Integer
        Dim nPCIndex As Integer
        Dim oPatternsInfo As New CPatternInfo
        Dim oSignals As VTBase80.CVotingSignalsBase
        Dim oTPBase As VTBase80.INSTradePeriodPC
        Dim nSetupIndex As Integer

        If oDP.NumRec <= 0 Then Return False
        lMajorStart = Timer
        tSettings.dBTRunDate = Now
        tSettings.dLastOptimized = mdUpdatedBackTest

        ' being on a weekend is often not enough reason to Not run strategies and patterns.
        nLastRec = oDP.NumRec - 1

        nPCIndex = PCRecord(nPeriodicity, nCompression)

        ' Analysis runs only when the last bar is newer than the last vote or a force is pending.
        ' Revote resets dLastVote to the Date default, so every timeframe reruns on the next call.
        If matPCS(nPCIndex).dLastVote < oDP.Date(oDP.NumRec - 1) Or _
           matPCS(nPCIndex).bForceAnalyze = True Then

            ' Create signals.
            nFirstRec = 0

            If nFirstRec > nLastRec Then nFirstRec = nLastRec

            ' The vote date is stamped before the strategies run, so a failure below is not
            ' retried for the same bar. The exception is bForceAnalyze, which is only cleared at
            ' the end.
            matPCS(nPCIndex).dLastVote = oDP.Date(oDP.NumRec - 1)
            matPCS(nPCIndex).dLastUpdate = Now
            matPCS(nPCIndex).lLastRec = nLastRec

            If goAnalyzeServer.AnalyzeSignals And bRunStrategies Then
                lMinorStart1 = Timer
                If oVote.NumStrategies > 0 Then

                    goProcess.ProcessMajor = TL("%1: Analyzing Strategies...", oDP.Symbol)
                    'Add the margin to the symbol.
                    If mnSymbolType = enuSymbolType.binary_option And oDP.Periodicity = nMinPeriodicity And oDP.Compression = nMinCompression Then
                        ' When the margin is not valid, profit data is calculated at the last bar
                        ' using its close.
                        If oDP.ProfitData.IsMarginValid = False Then oDP.ProfitData.Calculate(oDP.NumRec - 1, oDP.Close(oDP.NumRec - 1), oDP.NumRec - 1, oDP.Close(oDP.NumRec - 1))
                        moSymbol.SetDouble("Margin", oDP.ProfitData.Margin) ' Why is this being set here.?
                    End If

                    ' Covers every record from nFirstRec. For example, 500 records gives start 0
                    ' and count 500.
                    CType(oVote, CStrategyBlockBase).Analyze(CType(oDP, CNSDPBase), nPeriodicity, nCompression, nFirstRec, nLastRec - nFirstRec + 1, False, tSettings, moSymbol, Nothing, oSignals)

                    ' why should we save the orders just because we are running this half of patterns.. (this could be nested more appropriately)
                    If goAnalyzeServer.AnalyzeUpdateOrders = True Then
                        goProcess.ProcessMajor = TL("%1: Saving Results", oDP.Symbol)
                        ' Each child's orders are saved first, then the parent's.
                        UpdateOrders(sProfileName, oVote, oSignals, oDP, nPeriodicity, nCompression, tSettings)
                    End If
                End If
                ' Timer counts seconds since midnight, so a run that spans midnight adds a
                ' negative duration.
                goAnalyzeServer.TotalTimeSignals = goAnalyzeServer.TotalTimeSignals + (Timer - lMinorStart1)
                goAnalyzeServer.NumRunsSignals = goAnalyzeServer.NumRunsSignals + 1
                ' time isn't really cevraging correctly.. time is off with other processes maybe.
                goProcess.AnalyzeTime(goAnalyzeServer.TotalTimeSignals * 1000 / goAnalyzeServer.NumRunsSignals)
                ' This is stored even when no strategies exist and oSignals is Nothing, so the
                ' display then falls back to no signal.
                matPCS(nPCIndex).oSignals = oSignals
            End If

            ' if symbol changed ct fired. to set this cat57 value, we need to evaluate this for all pc's active...
            If goGlobals.SetupColumnPresent Then
                ' The setup column is recalculated for every active timeframe after strategies and
                ' before patterns.
                For nSetupIndex = 0 To mnPCCount - 1
                    CalculateSetupColumn(moData, matPCS(nSetupIndex).nPeriodicity, matPCS(nSetupIndex).nCompression, True)
                Next
            End If

            If goAnalyzeServer.AnalyzePatterns = True And bRunPatterns Then
                lMinorStart1 = Timer
                If goPatternMgr.PatternsEnabled Then
                    goPatternMgr.AnalyzePatterns(sProfileName, CType(oDP, CNSDPBase), goIndiLib, oPatternsInfo)
                    ' The per-record array comes from GetAllPatterns, then the last bar's slot is
                    ' replaced by the fuller result of AnalyzePatterns.
                    goPatternMgr.GetAllPatterns(CType(oDP, CNSDPBase), matPCS(nPCIndex).aoPatternsInfo)
                    matPCS(nPCIndex).aoPatternsInfo(oDP.NumRec - 1) = oPatternsInfo
                    matPCS(nPCIndex).bPatternsInfoValid = True
                End If
                lMinorTime = Timer - lMinorStart1
                goAnalyzeServer.TotalTimePatterns = goAnalyzeServer.TotalTimePatterns + lMinorTime
                goAnalyzeServer.NumRunsPatterns = goAnalyzeServer.NumRunsPatterns + 1
                ' here i will take the minor time that has been used for the pattern engine and divide by the number of times run to factor in the ongoing improvement and impact of the group engine.
                ' the time is not cumulative for overall. just so you can see what effect the increasing size of patterns has on analyze.
                goProcess.PatternsTime(goAnalyzeServer.TotalTimePatterns * 1000 / goAnalyzeServer.NumRunsPatterns)
            End If

            If tSettings.bFloatingBacktest Then
                ' 12/7/07 - don't over set the back test start and end, therefor we don't run multiple back tests 
                matPCS(nPCIndex).dDateBTEnd = tSettings.dBTEndDate

                '5/18/2010 added an assignment of the period to the Backtest example.
                If nBasePeriodicity = enuPeriodicity.Transform Then nBasePeriodicity = enuPeriodicity.PeriodDaily : nBaseCompression = 1
                oTPBase = goTradePeriodMgr.DefaultTP(nBasePeriodicity, nBaseCompression)
                ' The start moves back nLenBT bars from the end. For example, nLenBT 250 starts
                ' 250 bars before the end date.
                matPCS(nPCIndex).dDataBTStart = oTPBase.DateBarsAfter(matPCS(nPCIndex).dDateBTEnd, 0 - tSettings.nLenBT)
            Else
                '5/18/2010 added this else condition... problem.. in the last analyze the BTStartDate changed to the middle of the day.. changed the start date leading analyze_time to change and therefore triggered reanalyzes all day... propose to only fill in the BTStartDate if it is fixed and if we change the values, re vote.
                matPCS(nPCIndex).dDateBTEnd = tSettings.dBTFixedEndDate
                matPCS(nPCIndex).dDataBTStart = tSettings.dBTFixedStartDate
            End If
            matPCS(nPCIndex).dForwardTestStart = tSettings.dFTStartDate
            matPCS(nPCIndex).dForwardTestEnd = tSettings.dFTEndDate
            ' Cleared only after a full pass.
            matPCS(nPCIndex).bForceAnalyze = False
            goProcess.ProcessMajor = ""
            RunAnalysisAsNeeded = True
        End If

    End Function
#End Region

#Region " GetDPRecord - Thread Safe "

    Private Function GetDPRecord(ByVal oDP As CNSDPBase, ByVal bUseOffset As Boolean, ByVal dOffset As Date) As Integer
        If bUseOffset Then
            ' Get the record that is visible and vote on it.
            If oDP.Period.TimeBased Then
                GetDPRecord = oDP.FindRecordByDate(dOffset)
            Else
                GetDPRecord = oDP.FindRecordByCloseDate(dOffset)
            End If
        Else
            GetDPRecord = oDP.NumRec - 1
        End If

    End Function
#End Region

#Region " Recent Bar - Thread Safe "
    'Thread Safe - no class variable modification
    Private Function RecentBar(ByVal oDP As COTDPBase) As Boolean
        Dim bTime1 As Date
        Dim bTime2 As Date

        If oDP.NumRec <= 0 Then Return False
        '======================================================
        '
        '           Get the last record time filter time.
        '
        '------------------------------------------------------
        bTime2 = oDP.Date(oDP.NumRec - 1)

        '=================================================
        '
        '           Get first analyze record time.
        '
        '-------------------------------------------------
        Select Case oDP.Periodicity
            Case enuPeriodicity.PeriodDaily
                ' A daily bar is recent if it is later than 100 bars before now; weekly and
                ' monthly allow 5 bars.
                bTime1 = oDP.TradePeriodPC.DateBarsAfter(Now, -100)

            Case enuPeriodicity.PeriodWeekly
                bTime1 = oDP.TradePeriodPC.DateBarsAfter(Now, -5)

            Case enuPeriodicity.PeriodMonthly
                bTime1 = oDP.TradePeriodPC.DateBarsAfter(Now, -5)

            Case Else
                ' Other periodicities are always treated as recent; bTime1 keeps its default
                ' value, so the test below is also True.
                RecentBar = True

        End Select

        '=================================================
        '
        '           Get first analyze record
        '
        '-------------------------------------------------
        If bTime2 > bTime1 Then RecentBar = True

    End Function
#End Region

    Public Sub Revote()
        Dim nativeExceptionInfo As String = String.Empty
        Try

            ' Clearing these makes the next vote treat each timeframe as never analyzed.
            For nIndex As Integer = 0 To mnPCCount - 1
                matPCS(nIndex).dLastUpdate = Nothing
                matPCS(nIndex).dLastVote = Nothing
                matPCS(nIndex).nLastDPCount = -1
                '06/23/10 Added to plot signal at last bar even when no other signal is present.
                matPCS(nIndex).lLastRec = 0
            Next

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, nativeExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nativeExceptionInfo, False)
        End Try
    End Sub

    '11-05-10 v8.3
#Region " Update Orders from VoteEngline "
    Private Sub UpdateOrders(ByVal sProfileName As String, ByVal oStrategyMgr As CStrategyManager, ByVal oSignals As VTBase80.CVotingSignalsBase, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As VTBase80.TypeAnalyzeSettings)
        Dim nIndex As Integer
        Dim oSignal As CVotingSignalsBase
        Dim ptStrategy As VTBase80.TSTATS

        For nIndex = 0 To oSignals.NumChildSignals - 1
            oSignal = oSignals.ChildSignals(nIndex)

            oSignal.VotedStatistics(nPeriodicity, nCompression, ptStrategy)
            oSignal.SaveOrders(oDP, sProfileName, nPeriodicity, nCompression, tSettings)
        Next

        oSignals.VotedStatistics(nPeriodicity, nCompression, ptStrategy)
        oSignals.SaveOrders(oDP, sProfileName, nPeriodicity, nCompression, tSettings)

    End Sub
#End Region

    '4/12/07
#Region " GetDataObject "
    Public Sub GetDataObject(ByVal sGroup As String)
        Dim nativeExceptionInfo As String = String.Empty
        Try
            ' The previous data reference is freed before a new one is taken.
            If Not (moData Is Nothing) Then goDataServer.FreeReference(moData, Nothing)
            moData = Nothing
            moData = goDataServer.GetReferenceVT(msSymbol, "", msCountry, msExchange, sGroup, mnSymbolType, False, False, Nothing)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, nativeExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & nativeExceptionInfo, False)
        End Try
    End Sub
#End Region

    Private Class CSetupData

        Public Strategy As String
        Public Data As String
        Public Dirty As Boolean

        Public Sub New(ByVal sStrategy As String)
            Strategy = sStrategy
            Data = "(Not Set)"
            Dirty = False
        End Sub
    End Class

    Private Function ForceAnalysis(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dLastAnalyzed As Date) As Boolean

        ' Intraday periods are never forced.
        If CPeriod.IsIntradayPeriodicity(nPeriodicity) Then Return False

        If goAnalyzeServer.ForceAnalyzeDaily Then
            ' Forced when minutes since the last analysis exceed the interval. For example, 10:00
            ' to 10:45 with an interval of 30 gives True; exactly 30 minutes gives False.
            Return (DateDiff("n", dLastAnalyzed, Now) > goAnalyzeServer.AnalyzeDailyInterval)
        End If

        Return False

    End Function


End Class
