' Exposes a trade plan template's long and short plans as an editable parameter tree, writes
' edited values back and saves them, loads the template for a chosen strategy, runs the plan
' against voted signals, and draws the resulting trades. GetParameterList builds a tree of "Step
' n", "Condition n", "Order n" and stop-name keys, and SetParameters reads back values under those
' same keys. SetParameters then saves moBaseTemplate and rebuilds moTemplate as a clone of it.
' SetBlocks loads both templates and sets mbTemplateValid, which Analyze and Plot check before
' doing any work. Analyze stores vote lines and order strategies on the signals object, and Plot
' reads those orders back and replays them through ProcessPlan.
Option Strict Off
Option Explicit On

Imports System.IO.Path
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTUtility80

Partial Public Class CBlockTradePlans
	Inherits CStrategyBlockBase

	'=====================================================================
	' Constant Declarations
	'=====================================================================
	'=====================================================================
	' Private Members
	'=====================================================================

	'=====================================================================
	' Properties and Methods - Override
	'=====================================================================
	Public Overrides Sub GetParameterList(ByVal colList As SortedList)
        ' Passed to FilterNativeException in the Catch filter and appended to the logged stack
        ' trace under the native exception heading.
        Dim sNativeInfo As String = String.Empty
        Try

            Dim sSide As String
            Dim colCat As SortedList
            Dim colStep As SortedList
            Dim colCond As SortedList
            Dim colOrder As SortedList
            Dim oBaseTradePlan As ITradePlan
            Dim nStep As Integer
            Dim nCondition As Integer
            Dim nOrder As Integer
            Dim nSide As Integer
            Dim bCopyLong As Boolean
            Dim oStep As ITradeStep
            Dim oCondition As ITradeCondition
            Dim oOrder As ITradePlanOrder
            Dim oStop As INSPlottable
            Dim colParams As SortedList
            Dim nParam As Integer

			oBaseTradePlan = moTradePlanMgr.CloneTradePlan(moBaseTemplate.ShortPlan)
			oBaseTradePlan.SetPlanDirection(IOrder.enuOrderAction.Sell)
            bCopyLong = moBaseTemplate.CopyLong
            ' Pass 0 handles the long plan and pass 1 the short plan. When CopyLong is set, only a
            ' single "Both" category is built from the long plan, and the method returns at the
            ' end of the first pass.
            For nSide = 0 To 1
                ' The case-insensitive comparer lets callers look up "step 1" as "Step 1". Keys
                ' sort as strings, so "Step 10" comes before "Step 2".
                colCat = New SortedList(New System.Collections.CaseInsensitiveComparer)
                If True.Equals(bCopyLong) Then
                    colList.Add("Both", colCat)
					oBaseTradePlan = moTradePlanMgr.CloneTradePlan(moBaseTemplate.LongPlan)
                ElseIf nSide = 0 Then
                    colList.Add("Long", colCat)
                    oBaseTradePlan = moTradePlanMgr.CloneTradePlan(moBaseTemplate.LongPlan)
                End If
                If nSide = 1 Then
                    colList.Add("Short", colCat)
                    oBaseTradePlan = moTradePlanMgr.CloneTradePlan(moBaseTemplate.ShortPlan)
                End If
                ' The category is added to colList before this check, so a missing plan leaves an
                ' empty "Long", "Short" or "Both" entry and ends the method. If only the short
                ' plan is missing, the long category is already complete.
                If oBaseTradePlan Is Nothing Then Exit Sub
                ' Keys are 1-based, so Steps.Item(0) is listed as "Step 1".
                For nStep = 0 To oBaseTradePlan.Steps.Count - 1
                    colStep = New SortedList(New System.Collections.CaseInsensitiveComparer)
                    colCat.Add("Step " & CStr(nStep + 1), colStep)
                    oStep = oBaseTradePlan.Steps.Item(nStep)
                    ' Leaf values are enuParamType codes that describe each parameter's type, not
                    ' its current value.
                    colStep.Add("QuantityPercent", enuParamType.ptSingle)
                    For nCondition = 0 To oStep.Conditions.Count - 1
                        oCondition = oStep.Conditions.Item(nCondition)
                        colCond = New SortedList(New System.Collections.CaseInsensitiveComparer)
                        colStep.Add("Condition " & CStr(nCondition + 1), colCond)
                        For nOrder = 0 To oCondition.Orders.Count - 1
                            colOrder = New SortedList(New System.Collections.CaseInsensitiveComparer)
                            colCond.Add("Order " & CStr(nOrder + 1), colOrder)
                            ' SetParameters maps StopLevel to StopOffset and LimitLevel to
                            ' LimitOffset on the order.
                            colOrder.Add("QuantityPercent", enuParamType.ptSingle)
                            colOrder.Add("StopLevel", enuParamType.ptSingle)
                            colOrder.Add("LimitLevel", enuParamType.ptSingle)
                            colOrder.Add("TimeLimit", enuParamType.ptInteger)
                            colOrder.Add("ATRPeriods", enuParamType.ptInteger)
                        Next nOrder
                        ' A fresh list is made for every condition but is only added to the tree
                        ' when the condition has a stop.
                        colParams = New SortedList(New System.Collections.CaseInsensitiveComparer)
                        If Not (oCondition.Stop Is Nothing) Then
                            ' The stop is keyed by its plottable name beside the "Order n" keys.
                            ' SortedList.Add throws on a duplicate key, so the name must differ
                            ' from those keys.
                            colCond.Add(CType(oCondition.Stop, CPlottableBase).Name, colParams)
                            oStop = oCondition.Stop
                            ' UseClosePrice and Unit come first, followed by the plottable's own
                            ' parameter names and types. SetParameters matches those names against
                            ' StopInfo.asParamNames.
                            colParams.Add("UseClosePrice", enuParamType.ptBoolean)
                            colParams.Add("Unit", enuParamType.ptInteger)
                            For nParam = 0 To oStop.NumParameters - 1
                                colParams.Add(oStop.ParameterName(nParam), oStop.ParameterType(nParam))
                            Next nParam
                        End If
                    Next nCondition
                Next nStep
                ' With CopyLong, the single "Both" pass covers both sides, so there is no short
                ' pass.
                If True.Equals(bCopyLong) Then Exit Sub
            Next nSide

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            ' The error is logged and not rethrown, so the caller keeps whatever part of colList
            ' was built before the failure.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Applies values from a tree shaped like GetParameterList's output to the base template's
    ''' plans. Any key absent from the tree leaves that plan value unchanged. The updated template
    ''' is then written to the strategy file.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As SortedList)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim bBoth As Boolean
            Dim bLong As Boolean
            Dim bShort As Boolean
            Dim colSide As SortedList
            Dim colStep As SortedList
            Dim colCond As SortedList
            Dim colOrder As SortedList
            Dim colStop As SortedList
            Dim oTradePlan As ITradePlan
            Dim nSide As Integer
            Dim nStep As Integer
            Dim nCondition As Integer
            Dim nOrder As Integer
            Dim nParam As Integer
            Dim oStep As ITradeStep
            Dim oCondition As ITradeCondition
            Dim oOrder As ITradePlanOrder
            Dim tStop As ITradeCondition.TypeStopInfo
            Dim oConn As CADOConnection
            ' Jet connection to the strategy file at msStrategyPath. It is opened only after all
            ' sides have been edited.
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)

            ' Side selection traced: with "Both", the long plan is edited in pass 0, copied to
            ' both sides, and the loop exits. With "Short" alone, pass 0 already takes the short
            ' branch, saves it, and exits. With "Long" and "Short", pass 0 edits long and pass 1
            ' edits short.
            For nSide = 0 To 1
                bBoth = colList.Contains("Both")
                bLong = colList.Contains("Long")
                bShort = colList.Contains("Short")
                If True.Equals(bBoth) Then
                    oTradePlan = moBaseTemplate.LongPlan
                    colSide = colList.Item("Both")
                ElseIf nSide = 0 And True.Equals(bLong) Then
                    oTradePlan = moBaseTemplate.LongPlan
                    colSide = colList.Item("Long")
                ElseIf True.Equals(bShort) Then
                    oTradePlan = moBaseTemplate.ShortPlan
                    colSide = colList.Item("Short")
                End If
                ' Stays Nothing when no side key matched or the template lacks that plan. The
                ' method then returns before saving, so earlier in-memory edits are not persisted.
                If oTradePlan Is Nothing Then
                    Exit Sub
                End If
                ' Only steps, conditions and orders that exist in the plan are visited, so tree
                ' entries beyond the plan's counts are ignored.
                For nStep = 0 To oTradePlan.Steps.Count - 1
                    If colSide.Contains("Step " & CStr(nStep + 1)) Then
                        oStep = oTradePlan.Steps.Item(nStep)
                        colStep = colSide.Item("Step " & CStr(nStep + 1))
                        For nCondition = 0 To oStep.Conditions.Count - 1
                            If colStep.Contains("Condition " & CStr(nCondition + 1)) Then
                                oCondition = oStep.Conditions.Item(nCondition)
                                colCond = colStep.Item("Condition " & CStr(nCondition + 1))

                                For nOrder = 0 To oCondition.Orders.Count - 1
                                    If colCond.Contains("Order " & CStr(nOrder + 1)) Then
                                        oOrder = oCondition.Orders(nOrder)
                                        colOrder = colCond.Item("Order " & CStr(nOrder + 1))
                                        ' Offsets and quantity are converted with CSng. TimeLimit
                                        ' and ATRPeriods rely on late-bound conversion under
                                        ' Option Strict Off.
                                        If colOrder.Contains("QuantityPercent") Then oOrder.QuantityPercent = CSng(colOrder.Item("QuantityPercent"))
                                        If colOrder.Contains("StopLevel") Then oOrder.StopOffset = CSng(colOrder.Item("StopLevel"))
                                        If colOrder.Contains("LimitLevel") Then oOrder.LimitOffset = CSng(colOrder.Item("LimitLevel"))
                                        If colOrder.Contains("TimeLimit") Then oOrder.TimeLimit = colOrder.Item("TimeLimit")
                                        If colOrder.Contains("ATRPeriods") Then oOrder.ATRPeriods = colOrder.Item("ATRPeriods")
                                    End If
                                Next nOrder

                                If Not (oCondition.Stop Is Nothing) Then
                                    If colCond.Contains(CType(oCondition.Stop, CPlottableBase).Name) Then
                                        ' The stop settings are edited on the local tStop and
                                        ' assigned back through StopInfo once all matching keys
                                        ' are applied.
                                        tStop = oCondition.StopInfo
                                        colStop = colCond.Item(CType(oCondition.Stop, CPlottableBase).Name)
                                        If colStop.Contains("UseClosePrice") Then tStop.bUseClosePrice = colStop.Item("UseClosePrice")
                                        If colStop.Contains("Unit") Then tStop.nUnit = colStop.Item("Unit")
                                        ' Parameters are matched by the names the stop reports in
                                        ' asParamNames, up to nNumParams. Extra keys in the tree
                                        ' are ignored.
                                        For nParam = 0 To tStop.nNumParams - 1
                                            If colStop.Contains(tStop.asParamNames(nParam)) Then
                                                tStop.afParamValues(nParam) = colStop.Item(tStop.asParamNames(nParam))
                                            End If
                                        Next nParam
                                        oCondition.StopInfo = tStop
                                    End If
                                End If
                            End If
                        Next nCondition
                    End If
                Next nStep
                ' oTradePlan is the template's own plan object, edited in place. Here each side
                ' receives its own clone of the edited long plan.
                If True.Equals(bBoth) Then
                    moBaseTemplate.LongPlan = moTradePlanMgr.CloneTradePlan(oTradePlan)
                    moBaseTemplate.ShortPlan = moTradePlanMgr.CloneTradePlan(oTradePlan)
                    Exit For
                ElseIf nSide = 0 And True.Equals(bLong) Then
                    moBaseTemplate.LongPlan = moTradePlanMgr.CloneTradePlan(oTradePlan)
                ElseIf True.Equals(bShort) Then
                    moBaseTemplate.ShortPlan = moTradePlanMgr.CloneTradePlan(oTradePlan)
                    If nSide = 0 Then
                        Exit For
                    End If
                End If
            Next nSide

            ' Saved once, after all sides are applied, under msUniqueID.
            oConn.Open()
            SaveTemplateData(oConn, moBaseTemplate,  msUniqueID)
            oConn.Close()
            oConn.Dispose()

			' Analyze and Plot read moTemplate, so it is rebuilt from the saved base template to
			' pick up the new values.
			moTemplate = moTradePlanMgr.CloneTemplate(moBaseTemplate)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

	''' <summary>
	''' Loads the trade plan template and settings for the strategy chosen by nIndex. When
	''' bSaveSettings is set, it then rewrites the settings into the base strategy's file.
	''' </summary>
	Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, _
			ByVal asBaseUniqueID() As String, _
			ByVal asStrategy() As String, _
			ByVal asUniqueID() As String, _
			ByVal nIndex As Integer, _
			ByVal bSaveSettings As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sStategyFilePath As String
            Dim bPrevLoaded As Boolean
            Dim sOrigStrategyUniqueID As String
            Dim sStrategy As String
            Dim sUniqueID As String
			Dim oConnection As CADOConnection
			Dim sScenario As String
            Dim oIni As CIni
			Dim nReason As ITradePlan.enuValidationError
			Dim sReasonMsg As String

			' Without asStrategy, the base strategy is used with asBaseUniqueID(nIndex). Otherwise
			' asStrategy and asUniqueID must both have an entry at nIndex.
			If asStrategy Is Nothing Then
				sStrategy = sBaseStrategy
				sUniqueID = asBaseUniqueID(nIndex)
			Else
				sStrategy = asStrategy(nIndex)
				sUniqueID = asUniqueID(nIndex)
			End If
			' Path pattern is AppPath\Strategies\<name>.ots. The same file serves as the Jet data
			' source and the ini file.
			sStategyFilePath = AppPath & "\Strategies\" & sStrategy & ".ots"
			oConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sStategyFilePath, "")
			' msUniqueID is switched to the chosen ID while loading and applying settings. The
			' outer Finally restores it even if loading fails.
			sOrigStrategyUniqueID = msUniqueID
			Try
			msUniqueID = sUniqueID
			oConnection.Open()
			' The inner Finally closes and disposes the connection whether or not LoadTemplateData
			' throws.
			Try
			moBaseTemplate = LoadTemplateData(moTradePlanMgr, sStrategy, msUniqueID, oConnection)
			moTemplate = moTradePlanMgr.CloneTemplate(moBaseTemplate)
			Finally
			oConnection.Close()
			oConnection.Dispose()
			End Try
			' Set True only when a template was loaded and ValidateForStrategies returns True.
			' Analyze and Plot do nothing while it is False.
			mbTemplateValid = If(moBaseTemplate Is Nothing OrElse Not moBaseTemplate.ValidateForStrategies(nReason, sReasonMsg), False, True)

            ' Reads the section for the chosen unique ID from the same .ots file, and the Finally
            ' disposes the ini object even if ApplySettings throws.
            oIni = New CIni(sStategyFilePath, msUniqueID, "", Nothing)
            Try
            ApplySettings(oIni)
            Finally
            oIni.Dispose()
            End Try
			Finally
			msUniqueID = sOrigStrategyUniqueID
			End Try

            ' This runs after msUniqueID is restored and targets sBaseStrategy's file, not
            ' sStrategy's. Old settings are deleted before the new ones are saved.
            If True.Equals(bSaveSettings) Then
                sStategyFilePath = AppPath & "\Strategies\" & sBaseStrategy & ".ots"
                DeleteSettings(sStategyFilePath)
                SaveSettings(sStategyFilePath, True)
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the primary and secondary voted signals, rejects data the template cannot trade, and
    ''' has ApplyPlan turn votes into order strategies. It stores the vote line and the orders on
    ''' oSignals for this periodicity and compression.
    ''' </summary>
    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, _
                ByVal nPeriodicity As enuPeriodicity, _
                ByVal nCompression As Short, _
                ByVal nStartRec As Integer, _
                ByVal nNumRec As Integer, _
                ByVal bOptimize As Boolean, _
                ByRef tSettings As TypeAnalyzeSettings, _
                ByVal oSymbol As INSSymbol, _
                ByVal oResult As CVotingResultBase, _
                ByRef oSignals As CVotingSignalsBase)

        Dim sNativeInfo As String = String.Empty
        Try
            Dim nSignalType As Integer
            Dim anVotedRec() As Integer
            Dim anVotedScore() As Short
            Dim anVotedSide() As Short
            Dim nVotedCount As Integer
            Dim anVotedRec1() As Integer
            Dim anVotedScore1() As Short
            Dim anVotedSide1() As Short
            Dim nVotedCount2 As Integer
            Dim anVotedRec2() As Integer
            Dim anVotedSide2() As Short
            Dim oOTDP As COTDPBase
            Dim anVotedUnderlyerLegID() As Short
            Dim bInvalid As Boolean
            Dim oPeriod As CPeriod

            oPeriod = New CPeriod(nPeriodicity, nCompression)
            oOTDP = oDP

			' nBegin is the start time in ticks, handed to TraceTiming at the end.
			Dim tsnow As DateTime = Now()
			Dim nBegin As Long = tsnow.Ticks

			' When several child signals exist, child 0 supplies the primary votes over records 0
			' to NumRec. Children 1 and up become the secondary votes below.
			If (oSignals.NumChildSignals > 1) Then
				nVotedCount = oSignals.ChildSignals(0).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anVotedRec, anVotedScore, anVotedSide)
			Else
				nVotedCount = oSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anVotedRec, anVotedScore, anVotedSide)
			End If
            ' Any of these conditions stores an empty vote line (count 0) and leaves without
            ' orders.
            bInvalid = (Not (oDP.NumRec > 0 AndAlso nNumRec > 0) OrElse moBaseTemplate Is Nothing OrElse moTemplate Is Nothing OrElse Not mbTemplateValid OrElse nVotedCount <= 0)
            If bInvalid = True Then
                oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing)
                Exit Sub
            End If

            ' For option templates, option data is loaded on demand when the data object has none
            ' yet, using INITIAL_TPORDER_SIZE.
            If moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.eTargetOption Then
                If oDP.OptionData Is Nothing Then
                    oDP.OptionData = goGlobals.goOptionsDataManager.LoadOptionable(oDP.Symbol, oDP.Country, oDP.Exchange, INITIAL_TPORDER_SIZE)
                End If
            End If

            ' Checked after the load attempt, so data that still lacks option support gets an
            ' empty vote line.
            If moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.eTargetOption AndAlso Not oDP.SupportsOptions Then
                oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing)
                Exit Sub
            End If

            ' A pair template runs only on CORREL2 or SPREAD symbols.
            If moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.eTargetPair AndAlso oDP.SymbolType <> enuSymbolType.CORREL2 AndAlso oDP.SymbolType <> enuSymbolType.SPREAD Then
                oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing)
                Exit Sub
            End If

            ' For CORREL2 or SPREAD data, IsPairTrader must agree with the template. Pair-trader
            ' data with a non-pair template is rejected here, and the reverse case just below.
            If oDP.SymbolType = enuSymbolType.CORREL2 OrElse oDP.SymbolType = enuSymbolType.SPREAD Then
                If oDP.IsPairTrader AndAlso moTemplate.Target <> ITradePlanTemplate.enuTemplateTarget.eTargetPair Then
                    oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing)
                    Exit Sub
                End If
            End If
            If oDP.SymbolType = enuSymbolType.CORREL2 OrElse oDP.SymbolType = enuSymbolType.SPREAD Then
                If Not oDP.IsPairTrader AndAlso moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.eTargetPair Then
                    oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing)
                    Exit Sub
                End If
            End If

            ' Collects the secondary children from index 1 up. Children that already have a vote
            ' are taken as they are, and children with tracks only are analyzed by moVote first.
            ' Children with neither are skipped.
            Dim oVoted As CVotingSignalsBase = New CVotingSignals("", False, False, False, 0)

            For i As Integer = 1 To oSignals.NumChildSignals - 1
                If oSignals.ChildSignals(i).HasVote Then
                    oVoted.NumChildSignals += 1
                    oVoted.ChildSignals(oVoted.NumChildSignals - 1) = oSignals.ChildSignals(i)
                ElseIf oSignals.ChildSignals(i).HasTracks Then
                    moVote.Analyze(oDP, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals.ChildSignals(i))
                    oVoted.NumChildSignals += 1
                    oVoted.ChildSignals(oVoted.NumChildSignals - 1) = oSignals.ChildSignals(i)
                End If
            Next i
            ' Two or more collected children are first combined by moVote, and their joint range
            ' is read. A single child's range is read directly.
            If oVoted.NumChildSignals > 0 Then
                If (oVoted.NumChildSignals > 1) Then
                    moVote.Analyze(oDP, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oVoted)
                    nVotedCount2 = oVoted.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anVotedRec2, anVotedSide2, anVotedSide2)
                Else
                    nVotedCount2 = oVoted.ChildSignals(0).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anVotedRec2, anVotedSide2, anVotedSide2)
                End If
            End If
            ' Nothing is passed to ApplyPlan when there are no secondary votes. nVotedCount2 also
            ' stays 0 when no child was collected.
            If nVotedCount2 = 0 Then anVotedRec2 = Nothing

            ' ReDim takes an upper bound, so nVotedCount = 3 gives indices 0..2. ApplyPlan and
            ' SetVoteLineRange both receive this copy.
            ReDim anVotedRec1(nVotedCount - 1)
            anVotedRec.CopyTo(anVotedRec1, 0)

            Dim aoOrderStrategy() As COrderStrategy
            Dim nValidOrders As Integer
            Dim oStrategyOrder As COrderStrategy

            ' The last record is nStartRec + nNumRec - 1, so start 100 with 50 records ends at
            ' 149. The return value counts the orders placed in aoOrderStrategy.
            nValidOrders = ApplyPlan(oDP, oOTDP, oOTDP.ArrTBO, oDP.ArrClose, oOTDP.TradePeriodPC.NumBarsPerYear, tSettings.tCommissions, anVotedScore, anVotedSide, anVotedRec1, anVotedRec2, nVotedCount, aoOrderStrategy, nStartRec, nStartRec + nNumRec - 1, MechanicalExits, mbOneOrderOnly, moTemplate, msUniqueID, msStrategyDisplayName, mnEntryType)
            oSignals.SetVoteLineRange(oPeriod.Periodicity, oPeriod.Compression, 0, nVotedCount, anVotedRec1, anVotedScore, anVotedSide)
            oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, nValidOrders, aoOrderStrategy)
            ' Counts one more analysis for this periodicity and compression.
            oSignals.TickCount(oPeriod.Periodicity, oPeriod.Compression) += 1
			TraceTiming(nBegin, "Analyzing Trade Plans: ")
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replays each finished order that Analyze stored through ProcessPlan, so its trade is drawn
    ''' on a trace plot.
    ''' </summary>
    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim nRow As Integer
            Dim nVotedCount As Integer
            Dim anVotedRec() As Integer
            Dim anVotedLongScore() As Short
            Dim anVotedShortScore() As Short
            Dim anVotedUnderlyerID() As Integer
            Dim aoOrderStrategy() As COrderStrategy
            Dim oSignalsTP As CVotingSignalsBase
            Dim oOrderStrategy As COrderStrategy
            Dim oTradePlanData As CTradePlanData
            Dim oOTDP As COTDPBase
            Dim sStrategyName As String
            Dim tCommissions As TypeTradeCommissions
            Dim nChildIndex As Integer

            ' Only trace plots are drawn, and only while the template passed validation in
            ' SetBlocks.
            If mbTemplateValid = False OrElse oPlot.PlotType <> enuPlotType.eTracePlot Then Exit Sub 'plot nothing
            ' The strategy file's name without extension is used to find the matching child
            ' signals and is copied into each plan data.
            sStrategyName = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)

			' With several children, the child whose UniqueID equals the strategy name supplies
			' the signals for sUniqueID. If more than one child matches, the last one wins.
			If oSignals.NumChildSignals > 1 Then 'Saving block search for proper signals
                For nChildIndex = 0 To oSignals.NumChildSignals - 1
					If (oSignals.ChildSignals(nChildIndex).UniqueID = sStrategyName) Then
                        oSignalsTP = oSignals.ChildSignals(nChildIndex).GetSignals(sUniqueID)
                    End If
                Next nChildIndex
            Else
                oSignalsTP = oSignals.GetSignals(sUniqueID)
            End If
            If oSignalsTP Is Nothing Then Exit Sub 'no tp signals
            ' The long and short score arrays filled here are handed to every replayed plan.
            nVotedCount = oSignalsTP.VotedSignals(nPeriodicity, nCompression, anVotedRec, anVotedUnderlyerID, anVotedLongScore, anVotedShortScore)
			oSignalsTP.GetOrders(nPeriodicity, nCompression, aoOrderStrategy)
			If aoOrderStrategy Is Nothing Then Exit Sub

            oOTDP = oDP
            For Each oOrderStrategy In aoOrderStrategy
				' Orders are kept only when both entry and exit executions are nonzero and the
				' exit falls in the window. Start 200 with 100 records accepts exits 200 to 299.
				If oOrderStrategy.nExitRec >= nStartRec And oOrderStrategy.nExitRec <= nStartRec + nNumRec - 1 AndAlso oOrderStrategy.nEntryExecution <> 0 And oOrderStrategy.nExitExecution <> 0 Then
                    oTradePlanData = New CTradePlanData
                    If True.Equals(oOrderStrategy.bLong) Then
                        oTradePlanData.oBasePlan = moBaseTemplate.LongPlan
                    Else
                        oTradePlanData.oBasePlan = moBaseTemplate.ShortPlan
                    End If
                    ' Exit Sub ends the whole loop, so the remaining orders are not drawn.
                    If oTradePlanData.oBasePlan Is Nothing Then Exit Sub 'with porder steps no base plan exists
                    ' An option template with option-space search gets a plan found for the signal
                    ' entry record. Otherwise the current template's plan for the order's side is
                    ' used.
                    If oTradePlanData.oBasePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.eTargetOption AndAlso oTradePlanData.oBasePlan.OptionSearchSettings.SearchOptionSpace Then
                        oTradePlanData.oTradePlan = moTradePlanMgr.FindOptionPlan(moBaseTemplate, oOTDP, oOrderStrategy.nSigEntryRec, oOrderStrategy.bLong, 100)
                    ElseIf True.Equals(oOrderStrategy.bLong) Then
                        oTradePlanData.oTradePlan = moTemplate.LongPlan
                    Else
                        oTradePlanData.oTradePlan = moTemplate.ShortPlan
                    End If
                    ' For pair templates, the plan is converted to a spread and scaled by the pair
                    ' weight at the signal entry record.
                    If moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.eTargetPair Then
                        moTradePlanMgr.CreateSpreadPlan(oTradePlanData.oTradePlan, False)
                        oTradePlanData.oTradePlan.ApplySpreadRatio(oDP.PairWeight2(oOrderStrategy.nSigEntryRec))
                    End If
                    ' Each replay runs with a quantity of 1.
                    oTradePlanData.oTradePlan.InitialQuantity = 1
                    oTradePlanData.oStrategyOrder = New COrderStrategy
                    oTradePlanData.colPositions = New SortedList(Of Integer, CTradePlanPosition)
                    oTradePlanData.colOptionData = New SortedList(Of Integer, IOptionContract)
                    oTradePlanData.oDP = oDP
                    oTradePlanData.oOTDP = oOTDP
                    oTradePlanData.nSigRec = oOrderStrategy.nSigEntryRec
                    ' The replay starts at the signal entry record and runs to the order's exit
                    ' record.
                    oTradePlanData.nStartRec = oOrderStrategy.nSigEntryRec
                    oTradePlanData.nRec = oTradePlanData.nStartRec
                    oTradePlanData.nEndRec = oOrderStrategy.nExitRec
                    oTradePlanData.anLongScore = anVotedLongScore
                    oTradePlanData.anShortScore = anVotedShortScore
                    oTradePlanData.tCommissions = tSettings.tCommissions
                    oTradePlanData.nNumBarsPerYear = oOTDP.TradePeriodPC.NumBarsPerYear
                    oTradePlanData.sStrategyName = sStrategyName
                    oTradePlanData.sUniqueID = sUniqueID
                    oTradePlanData.nUnderlyerLegID = oTradePlanData.oTradePlan.UnderlyerLegID
                    ' The upper bound 10 gives an array of 11 COrderTradePlan slots.
                    oTradePlanData.oStrategyOrder.aoOrderTradePlan = New COrderTradePlan(10) {}
                    ProcessPlan(oTradePlanData, True, oPlot, oDisplaySettings)
                    ' ResetPlan gets the replayed plan and its base plan after every replay,
                    ' before the next order reuses the same template plan object.
                    ResetPlan(oTradePlanData.oTradePlan, oTradePlanData.oBasePlan)
                    oTradePlanData = Nothing
                End If
            Next oOrderStrategy
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
