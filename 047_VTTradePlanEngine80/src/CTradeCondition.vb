''' <summary>
''' A condition of a trade plan's step. An order condition holds the orders the step places; a
''' virtual condition is met when its stop (one of the loaded stops, with the parameters kept in
''' StopInfo) or its script rule (VBARule) fires, and then places its own orders. NextStep is the
''' step the plan goes to once the condition is satisfied (0 ends the plan).
''' </summary>
Public Class CTradeCondition
    Implements ITradeCondition

    ''' <summary>
    ''' The condition owns this list. Orders returns it live, so edits made through Orders change
    ''' what ToBinary writes.
    ''' </summary>
    Private mcolOrders As New List(Of ITradePlanOrder)
    Private moStop As CStopBase
    ''' <summary>
    ''' nNumParams must equal the length of both parameter arrays, because ToBinary,
    ''' ConditionSummary and ApplyStopInfo all index up to nNumParams - 1.
    ''' </summary>
    Private mtStopInfo As ITradeCondition.TypeStopInfo

#Region " Properties "

    Public Property ConditionType As ITradeCondition.enuConditionType = ITradeCondition.enuConditionType.enuOrder Implements ITradeCondition.ConditionType
    Public Property VirtualType As ITradeCondition.enuVirtualType = ITradeCondition.enuVirtualType.enuNone Implements ITradeCondition.VirtualType
    Public Property ConditionMet As Boolean Implements ITradeCondition.ConditionMet
    Public Property Satisfied As Boolean Implements ITradeCondition.Satisfied
    Public Property DateSatisfied As Date Implements ITradeCondition.DateSatisfied
    Public Property DateModified As Date Implements ITradeCondition.DateModified
    Public Property PriorDateModified As Date Implements ITradeCondition.PriorDateModified
    Public Property Adjusting As Boolean Implements ITradeCondition.Adjusting
    Public Property AdjustedOffset As Double Implements ITradeCondition.AdjustedOffset
    Public Property ModifiedEntry As Double Implements ITradeCondition.ModifiedEntry
    Public Property PriorModifiedEntry As Double Implements ITradeCondition.PriorModifiedEntry
    Public Property NextStep As Integer Implements ITradeCondition.NextStep
    ''' <summary>
    ''' The rule must never be Nothing, because ToBinary writes it with BinaryWriter.Write(String),
    ''' which rejects Nothing, and ValidateCondition calls Trim on it.
    ''' </summary>
    Public Property VBARule As String = "" Implements ITradeCondition.VBARule
    Public Property StopAlwaysActive As Boolean Implements ITradeCondition.StopAlwaysActive
    Public Property SimBasedTesting As Boolean Implements ITradeCondition.SimBasedTesting
    Public Property Saved As Boolean Implements ITradeCondition.Saved

    ''' <summary>The condition's own stop; setting one takes its parameters into StopInfo.</summary>
    Public Property [Stop] As CStopBase Implements ITradeCondition.Stop
        Get
            Return moStop
        End Get
        Set(ByVal oValue As CStopBase)
            moStop = oValue
            ' This runs after the assignment because RefreshStopInfo reads moStop. Setting Nothing
            ' makes RefreshStopInfo exit at once, so StopInfo keeps its last values.
            RefreshStopInfo()
        End Set
    End Property

    Public Property StopInfo As ITradeCondition.TypeStopInfo Implements ITradeCondition.StopInfo
        Get
            Return mtStopInfo
        End Get
        Set(ByVal tValue As ITradeCondition.TypeStopInfo)
            mtStopInfo = tValue
            ' Assigning StopInfo also pushes its values into the current stop. FromBinary relies
            ' on this: it creates the stop first and then assigns StopInfo, so the new stop takes
            ' the saved parameters.
            ApplyStopInfo()
        End Set
    End Property

#End Region

#Region " Binary form "

    ''' <summary>
    ''' The layout is condition type, virtual type, next step, rule, the two flags, stop info, order
    ''' count, then the orders. FromBinary reads the same fields in the same order, so any change
    ''' must be made to both methods.
    ''' </summary>
    Public Sub ToBinary(ByVal oWriter As IO.BinaryWriter) Implements ITradeCondition.ToBinary
        oWriter.Write(CInt(ConditionType))
        oWriter.Write(CInt(VirtualType))
        oWriter.Write(NextStep)
        oWriter.Write(VBARule)
        oWriter.Write(StopAlwaysActive)
        oWriter.Write(SimBasedTesting)
        With mtStopInfo
            ' A StopInfo that was never set has a Nothing name, which is written as "". FromBinary
            ' reads that back as "" and so restores no stop.
            oWriter.Write(If(.sName, ""))
            oWriter.Write(.nNumParams)
            For nParam As Integer = 0 To .nNumParams - 1
                oWriter.Write(.asParamNames(nParam))
                oWriter.Write(.afParamValues(nParam))
            Next
            oWriter.Write(CInt(.nEntryCalcOption))
            oWriter.Write(.bUseClosePrice)
            oWriter.Write(CInt(.nUnit))
        End With
        ' The count comes before the orders so that FromBinary knows how many to read.
        oWriter.Write(mcolOrders.Count)
        For Each oOrder As ITradePlanOrder In mcolOrders
            oOrder.ToBinary(oWriter)
        Next
    End Sub

    ''' <summary>
    ''' A stop is made anew from the loaded stop of its name in colStops (name to stop); a stop
    ''' that is not loaded leaves the condition without one, which validation reports.
    ''' </summary>
    Public Sub FromBinary(ByVal oReader As IO.BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) Implements ITradeCondition.FromBinary
        ' A fresh local structure is used so that none of the previous stop info survives the
        ' read.
        Dim tStopInfo As ITradeCondition.TypeStopInfo

        ConditionType = CType(oReader.ReadInt32, ITradeCondition.enuConditionType)
        VirtualType = CType(oReader.ReadInt32, ITradeCondition.enuVirtualType)
        NextStep = oReader.ReadInt32
        VBARule = oReader.ReadString
        StopAlwaysActive = oReader.ReadBoolean
        SimBasedTesting = oReader.ReadBoolean
        With tStopInfo
            .sName = oReader.ReadString
            .nNumParams = oReader.ReadInt32
            ' With zero parameters this is ReDim x(-1), which gives empty arrays, and the loop
            ' below is skipped.
            ReDim .asParamNames(.nNumParams - 1), .afParamValues(.nNumParams - 1)
            For nParam As Integer = 0 To .nNumParams - 1
                .asParamNames(nParam) = oReader.ReadString
                .afParamValues(nParam) = oReader.ReadSingle
            Next
            .nEntryCalcOption = CType(oReader.ReadInt32, INSStops.enuEntryCalcOptions)
            .bUseClosePrice = oReader.ReadBoolean
            .nUnit = CType(oReader.ReadInt32, enuPriceUnit)
        End With
        ' The old stop is dropped first, so a saved name that is not in colStops leaves the
        ' condition without a stop.
        moStop = Nothing
        ' ReadString never returns Nothing, so the Length check is enough for a condition that had
        ' no stop.
        If tStopInfo.sName.Length > 0 AndAlso colStops IsNot Nothing AndAlso colStops.Contains(tStopInfo.sName) Then
            ' A new instance of the loaded stop's type is created, not the loaded object itself.
            ' This lets ApplyStopInfo set parameters without changing the shared stop, but the
            ' type needs a public parameterless constructor.
            moStop = CType(Activator.CreateInstance(colStops(tStopInfo.sName).GetType), CStopBase)
        End If
        ' The assignment goes through the property so that ApplyStopInfo runs. Without a stop, the
        ' info is still kept for ConditionSummary and for the not-loaded message in
        ' ValidateCondition.
        StopInfo = tStopInfo
        mcolOrders.Clear()
        ' ReadInt32 is evaluated once, as the loop's upper bound; a count of 0 leaves no orders.
        For nOrder As Integer = 1 To oReader.ReadInt32
            ' Every order is read back as a CTradePlanOrder, whatever class wrote it.
            Dim oOrder As New CTradePlanOrder
            oOrder.FromBinary(oReader)
            mcolOrders.Add(oOrder)
        Next
    End Sub

    Public Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeCondition Implements ITradeCondition.Clone
        ' The clone is a binary round trip, so its stop is recreated from colStops. Runtime fields
        ' that ToBinary does not write (ConditionMet, Satisfied, the dates, Adjusting,
        ' AdjustedOffset, ModifiedEntry, Saved) start at their defaults in the copy.
        Return modTradePlanEngine.CopyOf(Of CTradeCondition)(AddressOf ToBinary, Sub(oCopy, oReader) oCopy.FromBinary(oReader, colStops, oOTUtility))
    End Function

    Public Function CompareTo(ByVal oTradeCondition As ITradeCondition, ByVal bInvertVBAFormulae As Boolean) As Integer Implements ITradeCondition.CompareTo
        ' The result comes from comparing the two binary forms, so conditions that differ only in
        ' runtime state compare as equal.
        Return modTradePlanEngine.CompareBinary(AddressOf ToBinary, AddressOf oTradeCondition.ToBinary)
    End Function

#End Region

#Region " Stop "

    ''' <summary>StopInfo takes the stop's name, parameters and settings.</summary>
    Public Sub RefreshStopInfo() Implements ITradeCondition.RefreshStopInfo
        If moStop Is Nothing Then Exit Sub
        With mtStopInfo
            .sName = moStop.Name
            .nNumParams = moStop.NumParameters
            ' ReDim replaces both arrays with new ones sized to the stop's parameter count, for
            ' example 2 parameters gives indexes 0 and 1.
            ReDim .asParamNames(.nNumParams - 1), .afParamValues(.nNumParams - 1)
            For nParam As Integer = 0 To .nNumParams - 1
                .asParamNames(nParam) = moStop.ParameterName(nParam)
                .afParamValues(nParam) = moStop.ParameterValue(nParam)
            Next
            .nEntryCalcOption = moStop.EntryCalcOption
            .bUseClosePrice = moStop.UseClosePrice
            .nUnit = moStop.Unit
        End With
    End Sub

    ''' <summary>The stop takes StopInfo's parameters (by name) and settings.</summary>
    Private Sub ApplyStopInfo()
        If moStop Is Nothing Then Exit Sub
        With mtStopInfo
            ' Parameters are paired by position, and a value is applied only where the names also
            ' match. For example, with 3 saved parameters against a stop with 2, only indexes 0
            ' and 1 are checked, and a renamed parameter keeps the stop's own value.
            For nParam As Integer = 0 To Math.Min(.nNumParams, moStop.NumParameters) - 1
                If String.Equals(.asParamNames(nParam), moStop.ParameterName(nParam), StringComparison.OrdinalIgnoreCase) Then moStop.ParameterValue(nParam) = .afParamValues(nParam)
            Next
            moStop.EntryCalcOption = .nEntryCalcOption
            moStop.UseClosePrice = .bUseClosePrice
            moStop.Unit = .nUnit
        End With
        ' The stop is enabled after every apply, whatever its earlier state.
        moStop.Enabled = True
    End Sub

    ''' <summary>
    ''' The stop's exit after nEntryRec for an entry at dRecentOrderLevel, looked for up to nExitRec
    ''' (the end of the search): True when it fires, with its bar (nExitRec), level and exit code.
    ''' </summary>
    Public Function TestStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef bActive As Boolean, ByRef fThreshold As Single, ByRef nExitCode As Integer, ByRef bDirection As Boolean) As Boolean Implements ITradeCondition.TestStop
        ' The incoming nExitRec is the search limit; 0 or less means the search runs to the last
        ' record.
        Dim tExit As INSStops.TypeExitInfo = StopExit(oDP, oIndicators, bLong, nEntryRec, dRecentOrderLevel, anLongAdvisor, anShortAdvisor, nExitRec)
        bActive = tExit.bActive
        fThreshold = tExit.fThreshold
        bDirection = bLong
        ' bActive, fThreshold, bDirection and dNextStopLevel are set even when the stop does not
        ' fire. For example, a loss level of 95 and a profit level of 110 give 110.
        dNextStopLevel = Math.Max(tExit.fNextLossLevel, tExit.fNextProfitLevel)
        ' An exit code of 0 means no exit. nExitRec, nExitCode and dCurrrentStopLevel then keep
        ' the caller's values.
        If tExit.nSigExit = 0 Then Return False
        nExitRec = tExit.nExitBar
        nExitCode = tExit.nSigExit
        ' The loss level is reported when it is positive or when there is no positive profit
        ' level; otherwise the profit level is. For example, loss 0 and profit 105 give 105, loss
        ' 98 and profit 105 give 98, and both 0 give 0.
        dCurrrentStopLevel = If(tExit.fCurrentLossLevel > 0 OrElse tExit.fCurrentProfitLevel <= 0, tExit.fCurrentLossLevel, tExit.fCurrentProfitLevel)
        Return True
    End Function

    ''' <summary>As TestStop, for the bar that is forming (its close dCurrentClose is the last record's).</summary>
    Public Function TestTickStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef fThreshold As Single, ByRef bActive As Boolean, ByRef nActiveBar As Integer) As Boolean Implements ITradeCondition.TestTickStop
        Dim nExitCode As Integer
        Dim bDirection As Boolean
        Dim bFired As Boolean = TestStop(oDP, oIndicators, bLong, nEntryRec, dRecentOrderLevel, anLongAdvisor, anShortAdvisor, aoPositions, nExitRec, dCurrentStopLevel, dNextStopLevel, bActive, fThreshold, nExitCode, bDirection)
        ' nActiveBar is set to the entry bar only when the stop is active; otherwise the caller's
        ' value stays.
        If bActive Then nActiveBar = nEntryRec
        Return bFired
    End Function

    ''' <summary>
    ''' The stop's exit; a stop moved to a level (Adjusting, at AdjustedOffset) exits on the first
    ''' bar after the entry that reaches that level.
    ''' </summary>
    Private Function StopExit(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dEntry As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal nLastRec As Integer) As INSStops.TypeExitInfo
        Dim tExit As INSStops.TypeExitInfo
        ' A positive nLastRec caps the search; otherwise it runs to the last record. For example,
        ' NumRec 200 with nLastRec 0 gives 199.
        tExit.nExitBar = If(nLastRec > 0, nLastRec, oDP.NumRec - 1)
        ' Adjusting takes precedence over the loaded stop, which is then not consulted.
        If Adjusting Then
            tExit.fNextLossLevel = CSng(AdjustedOffset)
            tExit.fCurrentLossLevel = CSng(AdjustedOffset)
            ' The search starts after the entry bar, so the entry bar itself can never trigger the
            ' exit.
            For nRec As Integer = nEntryRec + 1 To tExit.nExitBar
                ' A long position exits when the low reaches the level, a short when the high
                ' does. For example, long with AdjustedOffset 95 and lows of 97 then 94 exits on
                ' the second bar after the entry.
                If If(bLong, oDP.Low(nRec) <= AdjustedOffset, oDP.High(nRec) >= AdjustedOffset) Then
                    tExit.nExitBar = nRec
                    tExit.nSigExit = enuStops.enuStopFixedLoss
                    Exit For
                End If
            Next
        ElseIf moStop IsNot Nothing Then
            ' The stop fills tExit, with nExitBar already preset to the search limit.
            moStop.CalculateExit(bLong, oDP, oIndicators, nEntryRec, CSng(dEntry), False, anLongAdvisor, anShortAdvisor, tExit)
        End If
        ' With neither Adjusting nor a stop, nSigExit stays 0, so TestStop returns False.
        Return tExit
    End Function

    ''' <summary>The stop draws its levels for the entries of oSignals.</summary>
    Public Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oSystemPlot As CSystemPlotBase, ByVal oDisplaySettings As INSDisplaySettings, ByVal anLongScore() As Short, ByVal anShortScore() As Short) Implements ITradeCondition.Plot
        If moStop IsNot Nothing Then moStop.Plot(oDP, oSignals, oIndicators, oSystemPlot, anLongScore, anShortScore)
    End Sub

#End Region

#Region " Script rule "

    ''' <summary>The first bar from nEntryRec on where the rule holds (nExitRec), if any.</summary>
    Public Function TestVBA(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nMode As enuMode, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean Implements ITradeCondition.TestVBA
        ' Empty strategy and block names make the script name "___" plus the step and condition,
        ' for example "___0_1" for step 0 and condition 1 before ScriptNameFix.
        Return FirstTrue(RuleValues("", "", oDP, oIndicators, nStep, nCondition), nEntryRec, nExitRec)
    End Function

    Public Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean Implements ITradeCondition.TestVBA_Strategy
        Return FirstTrue(RuleValues(sStrategyName, sBlockID, oDP, oIndicators, nStep, nCondition), nEntryRec, nExitRec)
    End Function

    ''' <summary>The rule's value on every bar (False where it has none).</summary>
    Public Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short) As Boolean() Implements ITradeCondition.TestVBA_Strategy
        Return RuleValues(sStrategyName, sBlockID, oDP, oIndicators, nStep, nCondition)
    End Function

    Private Shared Function FirstTrue(ByVal abValues() As Boolean, ByVal nFromRec As Integer, ByRef nRec As Integer) As Boolean
        ' Math.Max clamps a negative start to 0. Unlike StopExit, nFromRec itself is tested, and
        ' nRec is left unchanged when no bar holds.
        For nBar As Integer = Math.Max(nFromRec, 0) To abValues.Length - 1
            If abValues(nBar) Then
                nRec = nBar
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The rule's compiled script (the strategy block compiles each rule as the function
    ''' _Strategy_Block_Step_Condition of the trade plan scripts), run on oDP's bars.
    ''' </summary>
    Private Function RuleValues(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer) As Boolean()
        ' The array is sized by NumRec so that index n is bar n; with no records it is empty.
        Dim abValues(oDP.NumRec - 1) As Boolean
        Dim abRule() As Boolean = Nothing
        ' For example, strategy "S", block "B", step 2 and condition 0 give "_S_B_2_0" before
        ' ScriptNameFix and Trim. Using disposes the function object after the read.
        Using oRule As New VTVBA80.CVBAFuncBool(VTVBA80.CIDE.ScriptNameFix("_" & sStrategyName & "_" & sBlockID & "_" & nStep & "_" & nCondition).Trim)
            ' Only the overlap is copied. A shorter result leaves the remaining bars False, and a
            ' failed read leaves every bar False.
            If oRule.GetBoolData(oDP, oIndicators, abRule) Then Array.Copy(abRule, abValues, Math.Min(abRule.Length, abValues.Length))
        End Using
        Return abValues
    End Function

#End Region

#Region " Orders "

    Public Function Orders() As List(Of ITradePlanOrder) Implements ITradeCondition.Orders
        Return mcolOrders
    End Function

    Public Function OrdersCopy() As List(Of ITradePlanOrder) Implements ITradeCondition.OrdersCopy
        ' Each order is replaced by its own Clone, so changes to the copies leave the condition's
        ' orders unchanged.
        Return mcolOrders.ConvertAll(Function(oOrder) oOrder.Clone)
    End Function

    Public Function OrderByNumber(ByVal sOrderNumber As String) As ITradePlanOrder Implements ITradeCondition.OrderByNumber
        ' Find returns the first match, or Nothing when no order has the number.
        Return mcolOrders.Find(Function(oOrder) oOrder.OrderNumber = sOrderNumber)
    End Function

    Public Function OrderByToken(ByVal sOrderNumber As String) As ITradePlanOrder Implements ITradeCondition.OrderByToken
        Return mcolOrders.Find(Function(oOrder) oOrder.OrderToken = sOrderNumber)
    End Function

    Public Sub RemoveOrderByNumber(ByVal sOrderNumber As String) Implements ITradeCondition.RemoveOrderByNumber
        ' RemoveAll removes every order with the number, not only the first.
        mcolOrders.RemoveAll(Function(oOrder) oOrder.OrderNumber = sOrderNumber)
    End Sub

    Public Sub RemoveOrderByToken(ByVal sOrderToken As String) Implements ITradeCondition.RemoveOrderByToken
        mcolOrders.RemoveAll(Function(oOrder) oOrder.OrderToken = sOrderToken)
    End Sub

    Public Function SubmittedOrders() As List(Of ITradePlanOrder) Implements ITradeCondition.SubmittedOrders
        Return mcolOrders.FindAll(Function(oOrder) oOrder.OrderSubmitted)
    End Function

    Public Function ExecutedOrders() As List(Of ITradePlanOrder) Implements ITradeCondition.ExecutedOrders
        Return mcolOrders.FindAll(Function(oOrder) oOrder.OrderFilled)
    End Function

    Public Function LegOrders(ByVal nLegID As Integer) As List(Of ITradePlanOrder) Implements ITradeCondition.LegOrders
        Return mcolOrders.FindAll(Function(oOrder) oOrder.LegID = nLegID)
    End Function

    Public Function HasAdjustableOrders() As Boolean Implements ITradeCondition.HasAdjustableOrders
        Return mcolOrders.Exists(Function(oOrder) COrderUtils.IsAdjustable(oOrder.OrderType))
    End Function

    ''' <summary>A stop or a script rule is worked out on the bars, so it needs them.</summary>
    Public Function NeedsCurrentData() As Boolean Implements ITradeCondition.NeedsCurrentData
        ' A stop-type condition whose stop was not loaded gives False here.
        Return moStop IsNot Nothing OrElse VirtualType = ITradeCondition.enuVirtualType.enuVBA
    End Function

    ''' <summary>The condition and its orders go back to not submitted, not met.</summary>
    Public Sub Clean() Implements ITradeCondition.Clean
        ' Only runtime state is reset. The definition (types, rule, stop, NextStep), the order
        ' definitions, Adjusting, AdjustedOffset and ModifiedEntry stay as they are.
        ConditionMet = False
        Satisfied = False
        DateSatisfied = Nothing
        DateModified = Nothing
        For Each oOrder As ITradePlanOrder In mcolOrders
            oOrder.OrderSubmitted = False
            oOrder.OrderFilled = False
            oOrder.OrderError = False
            oOrder.OrderEvent = IOrder.enuOrderEvent.None
            oOrder.OrderNumber = ""
            oOrder.OrderToken = ""
            ' Quantity goes back to 0, so the quantity is set again before the next submission.
            oOrder.Quantity = 0
            oOrder.SubmittedPrice = 0
            oOrder.ExecutedPrice = 0
            oOrder.StopTriggered = False
        Next
    End Sub

#End Region

#Region " Summaries and validation "

    ''' <summary>For example "Fixed Loss (Distance 2)", "Rule: Close &gt; Open" or "Orders".</summary>
    Public Function ConditionSummary() As String Implements ITradeCondition.ConditionSummary
        ' The rule is checked first, so a rule condition shows its rule even if stop info is
        ' present.
        If VirtualType = ITradeCondition.enuVirtualType.enuVBA Then Return TL("Rule: %1", VBARule)
        ' The Nothing check covers a StopInfo that was never set, whose name is Nothing.
        If mtStopInfo.sName IsNot Nothing AndAlso mtStopInfo.sName.Length > 0 Then
            Dim asParams As New List(Of String)
            For nParam As Integer = 0 To mtStopInfo.nNumParams - 1
                ' Each parameter appears as its name, a space and its value, for example "Distance
                ' 2".
                asParams.Add(mtStopInfo.asParamNames(nParam) & " " & mtStopInfo.afParamValues(nParam))
            Next
            Return mtStopInfo.sName & " (" & String.Join(", ", asParams) & ")"
        End If
        Return TL("Orders")
    End Function

    Public Function OrdersSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String Implements ITradeCondition.OrdersSummary
        ' Orders are joined with "; ", and a condition with no orders gives "".
        Return String.Join("; ", mcolOrders.ConvertAll(Function(oOrder) oOrder.OrderSummary(bInTrade, fInitialQuantity, oDP, nRec, bShortHand)))
    End Function

    ''' <summary>
    ''' A condition needs its orders (an order condition at least one), a virtual one its stop or
    ''' rule, and its next step must be a later step of the plan, 0 (the plan's end) or -1 (the
    ''' plan stays on the step).
    ''' </summary>
    Public Function ValidateCondition(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByVal bCustom As Boolean, ByRef sError As String) As Boolean Implements ITradeCondition.ValidateCondition
        ' Step and condition are shown 1-based, so indexes 0 and 0 appear as "Step 1, condition
        ' 1".
        Dim sWhere As String = TL("Step %1, condition %2: ", nCurrentStep + 1, nCurrentCondition + 1)
        If ConditionType = ITradeCondition.enuConditionType.enuOrder AndAlso mcolOrders.Count = 0 Then
            sError = sWhere & TL("the condition has no order.")
        ElseIf VirtualType = ITradeCondition.enuVirtualType.enuStop AndAlso moStop Is Nothing Then
            sError = sWhere & TL("the stop '%1' is not loaded.", mtStopInfo.sName)
        ElseIf VirtualType = ITradeCondition.enuVirtualType.enuVBA AndAlso VBARule.Trim.Length = 0 Then
            sError = sWhere & TL("the rule is empty.")
        ElseIf NextStep > 0 AndAlso (NextStep <= nCurrentStep OrElse NextStep >= nTotalSteps) Then
            sError = sWhere & TL("the next step must be a later step of the plan, or its end.")
        Else
            For Each oOrder As ITradePlanOrder In mcolOrders
                ' Orders are checked only after the condition's own checks pass, and the first
                ' failing order's sError is kept.
                If Not oOrder.ValidateOrder(nCurrentStep, nCurrentCondition, nTotalSteps, sError) Then Return False
            Next
            Return True
        End If
        ' Reached only from the error branches above, each of which has already set sError.
        Return False
    End Function

#End Region

End Class
