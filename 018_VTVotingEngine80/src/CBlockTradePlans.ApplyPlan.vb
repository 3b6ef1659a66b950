' Runs a trade-plan template over a range of bars: each accepted long or short entry signal
' becomes an order, and the signal array is rewritten with entry and exit marks. GetStops and the
' short ApplyPlan overload fill in arguments from instance state and call the full ApplyPlan. That
' method scans the bars with a small state machine and hands each pending trade to the private
' per-trade ApplyPlan. The per-trade method builds a CTradePlanData, lets ProcessPlan run the
' plan, derives the APR and marks, then calls ResetPlan so the same plan object can serve the next
' signal. The click handlers route mouse clicks to an assistant dialog or a vote probe.
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Threading.Tasks.Parallel
Imports VTBase80
Imports VTDataStoreAPI80
Imports VTReportingEngine80
Imports VTStops80
Imports VTUtility80

Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase
    Implements ISerializable

#Region "Constants"
    Private Const BLOCK_NAME As String = "TradePlans"
#End Region

#Region "Private Members"
#End Region

#Region "Public Interface"
    Public Overrides Sub GetCurrentStops(sUniqueId As String, oDP As CNSDPBase, oSignals As CVotingSignalsBase, oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, oStopInfo As CStopInfoBase)
        Dim sErr As String = String.Empty

        Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sErr)
            ' LogError gets the stack trace plus the native details that FilterNativeException
            ' wrote into sErr inside the When filter; exceptions the filter rejects are not caught
            ' here and propagate to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sErr, False)
        End Try
    End Sub

    Friend Shared Function BlockName() As String
        Return BLOCK_NAME
    End Function

    Public Overrides Sub ClickTrack(nButton As Short, nShift As Short, sUniqueID As String, _
                                    oDP As CNSDPBase, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, _
                                     nPeriodicity As VTBase80.enuPeriodicity, nCompression As Short, _
                                     ByRef tSettings As TypeAnalyzeSettings, sName As String, nType As enuTrackType)
        Dim sErr As String = String.Empty

        Try
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sErr, False)
        End Try
    End Sub

    Public Overrides Sub ClickVote(nButton As Short, nShift As Short, sStrategyID As String, sBlockID As String, oDP As CNSDPBase, _
                                   oResult As CVotingResultBase, oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, _
                                   oSymbol As INSSymbol, nPeriodicity As VTBase80.enuPeriodicity, nCompression As Short, _
                                   lRec As Integer, sStrategyPath As String)
        Dim sErr As String = String.Empty

        Try
            ' A plain left click opens the assistant, and a left click with nShift = 1 runs the
            ' vote probe; any other button or shift value does nothing.
            If nButton = 1 And nShift = 0 Then
                DoAssistant(oDP, oResult)
            ElseIf nButton = 1 And nShift = 1 Then
                DoVoteProbe(oDP, oSignals, lRec)
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sErr, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False as soon as any condition in either the long or the short base plan has a
    ''' CStops_NextPivotPoint stop, and True when none does or when no base template is set;
    ''' GetStops passes the result down until it lands in each order's bMechanical flag.
    ''' </summary>
    Public Overrides Function MechanicalExits() As Boolean
        Dim sErr As String = String.Empty

        Try
            If moBaseTemplate IsNot Nothing Then
                For Each oStep As ITradeStep In moBaseTemplate.LongPlan.Steps
                    For Each oCondition As ITradeCondition In oStep.Conditions
                        If oCondition.Stop IsNot Nothing AndAlso TypeOf oCondition.Stop Is CStops_NextPivotPoint Then
                            Return False
                        End If
                    Next
                Next

                For Each oStep As ITradeStep In moBaseTemplate.ShortPlan.Steps
                    For Each oCondition As ITradeCondition In oStep.Conditions
                        If oCondition.Stop IsNot Nothing AndAlso TypeOf oCondition.Stop Is CStops_NextPivotPoint Then
                            Return False
                        End If
                    Next
                Next
            End If

            Return True
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sErr)
            ' A logged exception leaves the Try without a Return, so the function yields False,
            ' the Boolean default.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sErr, False)
        End Try
    End Function

    ''' <summary>
    ''' The ApplyPlan paths in this file take bOneOrderOnly as an argument instead of reading this
    ''' property.
    ''' </summary>
    Public Property OneOrderOnly As Boolean
        Get
            Dim sErr As String = String.Empty

            Try

                Return mbOneOrderOnly
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sErr)
                ' After a logged exception the getter yields False, the Boolean default.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sErr, False)
            End Try

        End Get
        Set(value As Boolean)
            mbOneOrderOnly = value
        End Set
    End Property
#End Region


#Region "Friend interface"
    ''' <summary>
    ''' Stores the entry type as its integer value under TradePlanExecution/EnterTrades and the
    ''' settings date under General/SettingsDate; any reader must use the same section and key
    ''' names.
    ''' </summary>
    Friend Sub SaveINISettings(oIni As CIni)
        oIni.SaveData("TradePlanExecution", "EnterTrades", CInt(mnEntryType))
        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub


    ''' <summary>
    ''' MechanicalExits inspects the long and short plans of this template, and the per-trade
    ''' ApplyPlan uses them as the reference plans for option search and ResetPlan, so replacing it
    ''' affects both.
    ''' </summary>
    Friend Property BaseTemplate As ITradePlanTemplate

        Get
            Return moBaseTemplate
        End Get
        Set(value As ITradePlanTemplate)
            moBaseTemplate = value
        End Set
    End Property
#End Region

#Region "Click Events"


    Public Sub DoAssistant(oDP As CNSDPBase, oResult As CVotingResultBase)
        Dim sErr As String = String.Empty

        Try
            Dim sTitle = $"Assistant for {msUniqueID}"

            ' The dialog is shown modally for this block's unique ID, and Using disposes it once
            ' ShowDialog returns.
            Using frmAssistant As New FrmSystemAssistant(sTitle, Nothing, msUniqueID, String.Empty, String.Empty, String.Empty, String.Empty, False, enuSystemClass.TradePlan)
                frmAssistant.ShowDialog()
            End Using

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sErr, False)
        End Try
    End Sub

    Public Sub DoVoteProbe(oDP As CNSDPBase, oSignals As CVotingSignalsBase, nRec As Integer)
        Dim sErr As String = String.Empty

        Try
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sErr, False)
        End Try
    End Sub


#End Region

#Region "Trade Plan Processing"

    ''' <summary>
    ''' Evaluates one trade starting at nRec and running to the last bar: nNumSig is 1, so aoOrders
    ''' gets a single slot, and the one-order flag ends the scan after the first trade.
    ''' </summary>
    Friend Sub GetStops(oDP As CNSDPBase, anSig() As Integer, nRec As Integer, oSymbol As INSSymbol, tSettings As TypeAnalyzeSettings, _
                        sUniqueID As String, sStrategyName As String, nEntryType As ITradePlan.enuEntryType, ByRef aoOrders() As COrderStrategy)
        ' With no bars there is no valid range, so the method returns before casting oDP or
        ' touching aoOrders.
        If oDP.NumRec = 0 Then
            Exit Sub
        End If

        ' CType throws if oDP is not a COTDPBase; the cast object supplies the TBO array, the
        ' closes and the bars-per-year count.
        Dim oOTDP As COTDPBase = CType(oDP, COTDPBase)
        ApplyPlan(oDP, oOTDP, oOTDP.ArrTBO, oOTDP.ArrClose(), oOTDP.TradePeriodPC.NumBarsPerYear, tSettings.tCommissions, Nothing, Nothing, anSig, Nothing, 1, aoOrders, nRec, oDP.NumRec - 1, MechanicalExits(), True, moTemplate, sUniqueID, sStrategyName, nEntryType)
    End Sub

    Friend Function ApplyPlan(oDP As CNSDPBase, oOTDP As COTDPBase, anTBO() As Integer, afClose() As Single, nNumBarsPerYear As Integer, _
                              tCommissions As TypeTradeCommissions, anLongScore() As Short, anShortScore() As Short, ByRef anSig() As Integer, _
                              anExitSig() As Integer, nNumSig As Integer, ByRef aoOrders() As COrderStrategy, nBeg As Integer, nEnd As Integer, _
                              bMechanicalExits As Boolean) As Integer
        ' Takes the template, unique ID, display name and entry type from instance fields and
        ' fixes bOneOrderOnly at True.
        Return ApplyPlan(oDP, oOTDP, anTBO, afClose, nNumBarsPerYear, tCommissions, anLongScore, anShortScore, anSig, anExitSig, nNumSig, aoOrders, nBeg, nEnd, bMechanicalExits, True, moTemplate, msUniqueID, msStrategyDisplayName, mnEntryType)
    End Function

    ''' <summary>
    ''' Turns each accepted entry signal between nBeg and nEnd into one COrderStrategy and rewrites
    ''' anSig along the way; returns the order count, with aoOrders and the APR arrays trimmed to
    ''' that count.
    ''' </summary>
    Friend Function ApplyPlan(oDP As CNSDPBase, oOTDP As COTDPBase, anTBO() As Integer, afClose() As Single, nNumBarsPerYear As Integer, _
                              tCommissions As TypeTradeCommissions, anLongScore() As Short, anShortScore() As Short, ByRef anSig() As Integer, _
                              anExitSig() As Integer, nNumSig As Integer, ByRef aoOrders() As COrderStrategy, nBeg As Integer, nEnd As Integer, _
                              bMechanicalExits As Boolean, bOneOrderOnly As Boolean, oTemplate As ITradePlanTemplate, sUniqueID As String, _
                              sStrategyName As String, nEntryType As ITradePlan.enuEntryType) As Integer
        Dim nState As enuSignalState
        Dim nRec As Integer
        Dim nNumOrders As Integer = 0

        ' nNumOrders indexes these arrays directly, so nNumSig must be at least the number of
        ' trades the scan can produce.
        ReDim aoOrders(nNumSig - 1)
        Dim afAPRNet(nNumSig - 1) As Single
        Dim afAPRGross(nNumSig - 1) As Single

        ' For option templates, bars dated before the option history start lose their signals and
        ' nBeg moves past them, so no trade starts before option data exists.
        If oTemplate.Target = ITradePlanTemplate.enuTemplateTarget.Options Then
            For nRec = nBeg To nEnd
                If oDP.Date(nRec) >= oDP.OptionData.HistoryStartDate Then
                    Exit For
                End If
                anSig(nRec) = 0
                nBeg = nRec + 1
            Next
        End If

        ' For calculated periods the same trimming is done against the first date of the
        ' base-periodicity data provider; if that provider is not available, the function returns
        ' 0 before any bar is scanned.
        If oDP.Period.Calculated Then
            Dim oBaseDP As CNSDPBase = oDP.GetDP(enuDPConfirmation.None, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
            If oBaseDP Is Nothing Then
                Exit Function
            End If

            For nRec = nBeg To nEnd
                If oDP.Date(nRec) >= oBaseDP.Date(0) Then
                    Exit For
                End If
                anSig(nRec) = 0
                nBeg = nRec + 1
            Next
        End If

        ' In the None state, a bar with bit 1 (long) or bit 2 (short) set becomes a pending trade;
        ' the next pass runs the per-trade ApplyPlan from that bar and then returns to None.
        For nRec = nBeg To nEnd
            Select Case nState
                Case enuSignalState.None
                    ' Long is tested first. When the long entry fails IsValidEntry, only bit 1 is
                    ' cleared, and the short bit on the same bar is not examined in this pass.
                    If (anSig(nRec) And 1) <> 0 Then
                        If IsValidEntry(True, anSig(nRec), nEntryType) Then
                            nState = enuSignalState.PendingLong
                            ' Stepping nRec back makes the loop revisit the same bar in the
                            ' pending state. Example: a long signal on bar 10 sets PendingLong and
                            ' nRec to 9; the loop advances to 10, calls the per-trade ApplyPlan
                            ' with start and signal bar both 10, and then moves on to 11.
                            nRec -= 1
                            aoOrders(nNumOrders) = New COrderStrategy
                        Else
                            anSig(nRec) = anSig(nRec) And Not 1
                        End If
                    ElseIf (anSig(nRec) And 2) <> 0 Then
                        If IsValidEntry(False, anSig(nRec), nEntryType) Then
                            nState = enuSignalState.PendingShort
                            nRec -= 1
                            aoOrders(nNumOrders) = New COrderStrategy
                        Else
                            anSig(nRec) = anSig(nRec) And Not 2
                        End If
                    End If

                Case enuSignalState.PendingLong
                    ' The per-trade call clears anSig between the signal bar and its exit bar, so
                    ' the scan resumes past the trade. A False result leaves nNumOrders unchanged,
                    ' so the next signal reuses the same aoOrders slot.
                    If ApplyPlan(True, oDP, oOTDP, anTBO, anLongScore, anShortScore, anSig, nRec, nEnd, nRec, sStrategyName, tCommissions, aoOrders(nNumOrders), nNumBarsPerYear, bMechanicalExits, oTemplate, sUniqueID, afAPRNet(nNumOrders), afAPRGross(nNumOrders)) Then
                        nNumOrders += 1
                        ' With bOneOrderOnly, the scan stops after the first successful trade and
                        ' leaves the signals on later bars untouched.
                        If bOneOrderOnly Then
                            Exit For
                        End If
                    End If
                    nState = enuSignalState.None

                Case enuSignalState.PendingShort
                    If ApplyPlan(False, oDP, oOTDP, anTBO, anLongScore, anShortScore, anSig, nRec, nEnd, nRec, sStrategyName, tCommissions, aoOrders(nNumOrders), nNumBarsPerYear, bMechanicalExits, oTemplate, sUniqueID, afAPRNet(nNumOrders), afAPRGross(nNumOrders)) Then
                        nNumOrders += 1
                        If bOneOrderOnly Then
                            Exit For
                        End If
                    End If
                    nState = enuSignalState.None
            End Select
        Next

        ' Trimming to nNumOrders - 1 gives zero-length arrays when no order was made, which is why
        ' CalculateTradePlanOrders runs only when there is at least one order.
        If nNumOrders <> nNumSig Then
            ReDim Preserve aoOrders(nNumOrders - 1)
            ReDim Preserve afAPRNet(nNumOrders - 1)
            ReDim Preserve afAPRGross(nNumOrders - 1)
        End If

        If nNumOrders > 0 Then
            CalculateTradePlanOrders(anTBO, nNumBarsPerYear, oDP.ProfitData, aoOrders, afAPRNet, afAPRGross, nNumOrders)
        End If

        Return nNumOrders
    End Function

    ''' <summary>
    ''' Runs one trade from nStartRec and copies the outcome into oOrder, computes its APR and
    ''' writes entry and exit marks into anSig. It returns True whenever nStartRec &gt; 0 and a base
    ''' plan exists; otherwise it returns False and leaves oOrder untouched.
    ''' </summary>
    Private Function ApplyPlan(bLong As Boolean, oDP As CNSDPBase, oOTDP As COTDPBase, anTBO() As Integer, anLongScore() As Short, _
                               anShortScore() As Short, anSig() As Integer, nStartRec As Integer, nEndRec As Integer, nSigRec As Integer, _
                               sStrategyName As String, tCommissions As TypeTradeCommissions, ByRef oOrder As COrderStrategy, _
                               nNumBarsPerYear As Integer, bMechanicalExits As Boolean, oTemplate As ITradePlanTemplate, sUniqueID As String, _
                               ByRef fAPRNet As Single, ByRef fAPRGross As Single) As Boolean
        Dim bEntered As Boolean
        Dim fSumTime As Single, fSumGross As Single, fSumNet As Single
        Dim nExitExecution As Integer
        Dim bOpen As Boolean
        Dim fWeight As Single, fExposure As Single
        Dim nEntryExecution As Integer
        Dim tData As New CTradePlanData

        If nStartRec > 0 Then
            If bLong Then
                ' The base plan always comes from moBaseTemplate, while the working plan below
                ' comes from oTemplate or the option search; ResetPlan later copies option
                ' settings from the base plan back into the working plan.
                tData.oBasePlan = moBaseTemplate.LongPlan
            Else
                tData.oBasePlan = moBaseTemplate.ShortPlan
            End If

            If tData.oBasePlan Is Nothing Then
                Exit Function
            End If

            ' With option-space search on, the manager picks a plan for this bar from the base
            ' template instead of using oTemplate's plan.
            If tData.oBasePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.Options AndAlso tData.oBasePlan.OptionSearchSettings.SearchOptionSpace Then
                tData.oTradePlan = moTradePlanMgr.FindOptionPlan(moBaseTemplate, oOTDP, nStartRec, bLong, 100)
            ElseIf bLong Then
                tData.oTradePlan = oTemplate.LongPlan
            Else
                tData.oTradePlan = oTemplate.ShortPlan
            End If

            ' Spread templates build the spread on the working plan and scale it by the pair
            ' weight at the start bar.
            If oTemplate.Target = ITradePlanTemplate.enuTemplateTarget.Spread Then
                moTradePlanMgr.CreateSpreadPlan(tData.oTradePlan, False)
                tData.oTradePlan.ApplySpreadRatio(oDP.PairWeight2(nStartRec))
            End If

            ' Each trade runs at unit quantity; the order quantities are later divided by the
            ' largest exposure.
            tData.oTradePlan.InitialQuantity = 1
            tData.oStrategyOrder = New COrderStrategy
            ' Each trade gets fresh position and option collections, and every field is set before
            ' ProcessPlan runs; its results are read back from tData below.
            tData.colPositions = New SortedList(Of Integer, CTradePlanPosition)
            tData.colOptionData = New SortedList(Of Integer, IOptionContract)
            tData.oDP = oDP
            tData.oOTDP = oOTDP
            tData.nSigRec = nSigRec
            tData.nStartRec = nStartRec
            tData.nRec = nStartRec
            tData.nEndRec = nEndRec
            tData.anLongScore = anLongScore
            tData.anShortScore = anShortScore
            tData.tCommissions = tCommissions
            tData.nNumBarsPerYear = nNumBarsPerYear
            tData.sStrategyName = sStrategyName
            tData.sUniqueID = sUniqueID
            tData.nUnderlyerLegID = tData.oTradePlan.UnderlyerLegID()

            fExposure = LargestExposure(tData.oTradePlan)

            ' The array starts with 11 trade-plan order slots. After ProcessPlan it is cut to
            ' nNumPlanOrders, or set to Nothing when no order was placed.
            tData.oStrategyOrder.aoOrderTradePlan = New COrderTradePlan(10) {}
            ProcessPlan(tData, False, Nothing, Nothing)

            If tData.nNumPlanOrders > 0 Then
                ReDim Preserve tData.oStrategyOrder.aoOrderTradePlan(tData.nNumPlanOrders - 1)
            Else
                tData.oStrategyOrder.aoOrderTradePlan = Nothing
            End If

            oOrder.bLong = bLong
            oOrder.sSource = sUniqueID
            oOrder.nSigEntryRec = nSigRec
            ' A cancelled entry leaves oOrder.nEntryRec as it was and goes to the Else branch,
            ' which only marks the entry bar.
            If Not tData.bCancelledEntry Then
                oOrder.nEntryRec = tData.oStrategyOrder.nEntryRec
            End If
            oOrder.aoOrderTradePlan = tData.oStrategyOrder.aoOrderTradePlan

            If Not tData.bCancelledEntry Then
                ' The trade counts as entered only when ProcessPlan gave the strategy order a
                ' source.
                bEntered = tData.oStrategyOrder.sSource IsNot Nothing

                If bEntered Then
                    ' Each exit's time width and return are weighted by its invested amount over
                    ' the largest exposure, and APR is the weighted return divided by the weighted
                    ' time, times 100. Example: with exposure 100, exits investing 50 and 100 with
                    ' widths 0.2 and 0.5 and net returns 0.1 and 0.04 give sumNet 0.03, sumTime
                    ' 0.6 and an APR of 5.
                    For Each oPosition As CTradePlanPosition In tData.colPositions.Values
                        For nExit As Integer = 0 To oPosition.nNumPlanExits - 1
                            fWeight = oPosition.afAmountInvested(nExit) / fExposure
                            fSumNet += fWeight * oPosition.afTimeWidth(nExit) * oPosition.afReturnNet(nExit)
                            fSumGross += fWeight * oPosition.afTimeWidth(nExit) * oPosition.afReturnGross(nExit)
                            fSumTime += fWeight * oPosition.afTimeWidth(nExit)
                        Next
                    Next

                    ' When the total weighted time is zero, the APR outputs keep the values the
                    ' caller passed in.
                    If fSumTime <> 0 Then
                        fAPRNet = fSumNet / fSumTime * 100
                        fAPRGross = fSumGross / fSumTime * 100
                    End If

                    If oOrder.aoOrderTradePlan IsNot Nothing Then
                        For nOrder As Integer = 0 To oOrder.aoOrderTradePlan.Length - 1
                            With oOrder.aoOrderTradePlan(nOrder)
                                ' Quantities become fractions of the largest exposure, matching
                                ' the weights used for the APR.
                                .fQuantity = .fQuantity / fExposure
                            End With
                        Next
                    End If
                End If

                If Not bEntered Then
                    nEntryExecution = 251658240
                    If bLong Then
                        nEntryExecution = nEntryExecution Or 4096
                    Else
                        nEntryExecution = nEntryExecution Or 8192
                    End If
                Else
                    nEntryExecution = 117440512
                End If

                ' The trade is open when its exit bar is at or past nEndRec, the plan has not
                ' completed and it actually entered.
                bOpen = tData.oStrategyOrder.nExitRec >= nEndRec And Not tData.oTradePlan.Completed And bEntered

                ' nExitExecution stays 0 unless some position still holds more than MIN_QUANTITY;
                ' in that case it takes ProcessPlan's final exit code, or 496 when there is none.
                ' An open trade also passes its stop names, levels and active flags to oOrder.
                If bOpen And tData.oStrategyOrder.nEntryRec <= nEndRec Then
                    For Each oPosition As CTradePlanPosition In tData.colPositions.Values
                        If Math.Abs(oPosition.fClosableQuantity) > MIN_QUANTITY Then
                            If tData.nFinalExitCode = 0 Then
                                nExitExecution = 496
                            Else
                                nExitExecution = tData.nFinalExitCode
                            End If
                        End If
                    Next

                    oOrder.asStops = tData.oStrategyOrder.asStops
                    oOrder.afStopLevels = tData.oStrategyOrder.afStopLevels
                    oOrder.abStopActive = tData.oStrategyOrder.abStopActive
                ElseIf tData.oTradePlan.Completed Then
                    nExitExecution = 117440512
                    If tData.nFinalExitCode = 0 Then
                        tData.nFinalExitCode = 432
                        tData.nFinalExitRec = tData.oStrategyOrder.nExitRec
                    End If
                Else
                    nExitExecution = 496
                End If

                ' Signals strictly between the signal bar and the exit bar are zeroed, so the
                ' outer scan cannot start a second trade inside this one.
                For nClear As Integer = nSigRec + 1 To tData.oStrategyOrder.nExitRec - 1
                    anSig(nClear) = 0
                Next

                With tData.oStrategyOrder
                    ' The exit bar's signal is dropped in two cases. The first is when the trade
                    ' never entered. The second is when the bar holds exactly 1 or 2, the trade is
                    ' open, and either the entry came before the exit or the entry sits on nEndRec
                    ' but not on the signal bar.
                    If ((anSig(.nExitRec) = 1 OrElse anSig(.nExitRec) = 2) AndAlso _
                        (.nEntryRec < .nExitRec OrElse (.nEntryRec = nEndRec AndAlso .nEntryRec <> nSigRec)) AndAlso _
                        (bOpen Or Not bEntered)) OrElse Not bEntered Then
                        anSig(.nExitRec) = 0
                    End If

                    If bLong Then
                        ' 983040 is the sum of 65536, 131072, 262144 and 524288, the marks written
                        ' in this block; a bar that already carries any of them gets no new entry
                        ' mark.
                        If (anSig(.nEntryRec) And 983040) = 0 Then
                            anSig(.nEntryRec) = anSig(.nEntryRec) Or 65536 Or nEntryExecution
                        End If
                        ' An exit code other than 496 or 0 is always written together with 262144;
                        ' a 496 or 0 is ORed in only when the exit bar carries none of the marks.
                        If nExitExecution <> 496 And nExitExecution <> 0 Then
                            anSig(.nExitRec) = anSig(.nExitRec) Or 262144 Or nExitExecution
                        ElseIf (anSig(.nExitRec) And 983040) = 0 Then
                            anSig(.nExitRec) = anSig(.nExitRec) Or nExitExecution
                        End If
                    Else
                        If (anSig(.nEntryRec) And 983040) = 0 Then
                            anSig(.nEntryRec) = anSig(.nEntryRec) Or 131072 Or nEntryExecution
                        End If
                        If nExitExecution <> 496 And nExitExecution <> 0 Then
                            anSig(.nExitRec) = anSig(.nExitRec) Or 524288 Or nExitExecution
                        ElseIf (anSig(.nExitRec) And 983040) = 0 Then
                            anSig(.nExitRec) = anSig(.nExitRec) Or nExitExecution
                        End If
                    End If
                End With

                ' ProcessPlan's final exit code is ORed into its bar; a code of 0 leaves the bar
                ' unchanged.
                anSig(tData.nFinalExitRec) = anSig(tData.nFinalExitRec) Or tData.nFinalExitCode

                ' nADV takes the long or short score at the signal bar, but only when the caller
                ' supplied a score array.
                If bLong Then
                    If anLongScore IsNot Nothing Then
                        oOrder.nADV = anLongScore(oOrder.nSigEntryRec)
                    End If
                ElseIf anShortScore IsNot Nothing Then
                    oOrder.nADV = anShortScore(oOrder.nSigEntryRec)
                End If

                ' The signal exit bar is the final exit bar when that bar lies within the
                ' entry-to-exit span; otherwise it is the strategy exit bar.
                If bEntered Then
                    If tData.nFinalExitRec >= tData.oStrategyOrder.nEntryRec And tData.nFinalExitRec <= tData.oStrategyOrder.nExitRec Then
                        oOrder.nSigExitRec = tData.nFinalExitRec
                    Else
                        oOrder.nSigExitRec = tData.oStrategyOrder.nExitRec
                    End If
                Else
                    oOrder.nSigExitRec = tData.oStrategyOrder.nExitRec
                End If

                ' This runs only after the direction, the source and the trade-plan orders have
                ' been set on oOrder.
                COrders.CalcEntryExitPriceForWholePosition(oOrder, oOrder.fEntryValue, oOrder.fExitValue)

                With tData.oStrategyOrder
                    oOrder.fEntryExchangeRate = .fEntryExchangeRate
                    oOrder.nEntryExecution = nEntryExecution
                    oOrder.nExitRec = .nExitRec
                    oOrder.fExitExchangeRate = .fExitExchangeRate
                    If bEntered Then
                        oOrder.nExitExecution = nExitExecution
                    End If
                    oOrder.fMargin = .fMargin
                End With
            Else
                ' For a cancelled entry, only the bars between the signal bar and the entry bar
                ' are cleared. The entry bar is marked with 65536 or 131072 plus 4096 or 8192, and
                ' the execution code is 117440512.
                oOrder.nEntryExecution = 117440512
                With tData.oStrategyOrder
                    For nClear As Integer = nSigRec + 1 To .nEntryRec - 1
                        anSig(nClear) = 0
                    Next

                    If bLong Then
                        anSig(.nEntryRec) = anSig(.nEntryRec) Or 65536 Or 4096
                    Else
                        anSig(.nEntryRec) = anSig(.nEntryRec) Or 131072 Or 8192
                    End If
                End With
            End If

            ' 196608 is 65536 plus 131072. When the trade did not enter or was cancelled and its
            ' entry bar carries either of those marks, 1048576 is added to that bar.
            If (Not bEntered Or tData.bCancelledEntry) AndAlso (anSig(tData.oStrategyOrder.nEntryRec) And 196608) <> 0 Then
                anSig(tData.oStrategyOrder.nEntryRec) = anSig(tData.oStrategyOrder.nEntryRec) Or 1048576
            End If

            oOrder.bMechanical = bMechanicalExits
            ' Every call takes tData.oTradePlan again from oTemplate or the manager, so the reset
            ' lets the next signal start from a clean plan object.
            ResetPlan(tData.oTradePlan, tData.oBasePlan)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns a plan and all its steps, conditions and orders to the unstarted, unsubmitted state.
    ''' Option orders get their expiration, ITM, offset, offset amount and roll settings back from
    ''' the order at the same step, condition and order index in oBasePlan, so both plans need the
    ''' same shape.
    ''' </summary>
    Public Sub ResetPlan(oTradePlan As ITradePlan, oBasePlan As ITradePlan)
        Dim sErr As String = String.Empty

        Try
            oTradePlan.Started = False
            oTradePlan.Completed = False
            oTradePlan.CurrentStep = 0
            oTradePlan.PreviousStep = 0

            Dim nStep As Integer, nCondition As Integer, nOrder As Integer
            Dim oBaseOrder As ITradePlanOrder, oOrder As ITradePlanOrder
            Dim oCondition As ITradeCondition
            Dim oStep As ITradeStep

            For nStep = 0 To oTradePlan.Steps.Count - 1
                oStep = oTradePlan.Steps(nStep)
                oStep.Completed = False
                oStep.Started = False
                oStep.StartDate = Nothing
                oStep.CompletedDate = Nothing

                For nCondition = 0 To oStep.Conditions.Count - 1
                    oCondition = oStep.Conditions(nCondition)
                    oCondition.ConditionMet = False
                    oCondition.Satisfied = False
                    oCondition.DateSatisfied = Nothing
                    oCondition.DateModified = Nothing

                    For nOrder = 0 To oCondition.Orders().Count - 1
                        oOrder = oCondition.Orders()(nOrder)
                        oOrder.OrderSubmitted = False
                        oOrder.OrderFilled = False
                        oOrder.SubmittedPrice = 0
                        oOrder.ExecutedPrice = 0
                        oOrder.OrderEvent = IOrder.enuOrderEvent.None
                        oOrder.Quantity = 0
                        oOrder.OrderNumber = ""
                        oOrder.OrderToken = ""
                        oOrder.DateSubmitted = Nothing
                        oOrder.DateExecuted = Nothing

                        ' Offsets are zeroed only for virtual orders and for orders COrderUtils
                        ' treats as virtual-dependent; all other orders keep their offsets.
                        If oOrder.OrderType = IOrder.enuOrderType.Virtual OrElse COrderUtils.IsVirtualDependent(oOrder) Then
                            oOrder.StopOffset = 0
                            oOrder.LimitOffset = 0
                        End If

                        oOrder.StopTriggered = False

                        If oOrder.OrderClass = IOrder.enuOrderClass.OptionCall OrElse oOrder.OrderClass = IOrder.enuOrderClass.OptionPut Then
                            oBaseOrder = oBasePlan.Steps(nStep).Conditions(nCondition).Orders()(nOrder)
                            ' The contract is cleared so that none carries over into the next run
                            ' of the plan.
                            oOrder.OptionContract = Nothing
                            oOrder.OptionExpiration = oBaseOrder.OptionExpiration
                            oOrder.OptionITM = oBaseOrder.OptionITM
                            oOrder.OptionOffset = oBaseOrder.OptionOffset
                            oOrder.OptionOffsetAmount = oBaseOrder.OptionOffsetAmount
                            oOrder.OptionRoll = oBaseOrder.OptionRoll
                        End If
                    Next
                Next
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sErr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sErr, False)
        End Try
    End Sub

#End Region

End Class
