''' <summary>
''' The trade plans drawn on one chart: into the chart's plan plot, the record each plan was
''' applied on (a marker), the levels of its stops from there on (named) and the prices of its
''' orders.
''' What was drawn is kept, so the plans are drawn again when they changed.
''' </summary>
Friend Class CTradePlanGraph
    Inherits CGraphBase

    Private Const STOP_COLOR As Integer = &HFF        ' red (OLE colour)
    Private Const ORDER_COLOR As Integer = &HFF0000   ' blue
    Private Const MARKER_COLOR As Integer = &HFFFF    ' yellow

    Friend DP As CNSDPBase
    Friend Plot As CSystemPlotBase
    Friend Manager As ITradePlanManager
    Private msDrawn As String
    ' The stops' lines drawn (step, condition, level) and the one being dragged.
    Private ReadOnly mcolStops As New List(Of Tuple(Of Integer, Integer, Double))
    Private mtDragged As Tuple(Of Integer, Integer, Double)

    Public Overrides ReadOnly Property DataObject() As CNSDPBase
        Get
            Return DP
        End Get
    End Property

    ''' <summary>
    ''' A left press on a stop's line (within a 40th of the price area's range) picks the stop up,
    ''' a move drags it to the price under the mouse and the release leaves it there, its order
    ''' replaced through the client. The chart gives the mouse at its bar and price (fX, fY) and
    ''' its price area's range in fHeight.
    ''' </summary>
    Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        If nButton <> enuMouseButtons.enuLeftButton Then Return False
        mtDragged = mcolStops.Find(Function(t) Math.Abs(t.Item3 - fY) <= Math.Abs(fHeight) / 40)
        Return mtDragged IsNot Nothing
    End Function
    Public Overrides Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim fThreshold As Single
        If mtDragged Is Nothing Then Return False
        Manager.AdjustStop(DP, mtDragged.Item1, mtDragged.Item2, False, fThreshold, fY)
        Return True
    End Function
    Public Overrides Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim fThreshold As Single
        Dim sError As String = ""
        If mtDragged Is Nothing Then Return False
        If Not Manager.ReplaceStop(DP, mtDragged.Item1, mtDragged.Item2, False, fThreshold, fY, sError) Then Log(sError)
        mtDragged = Nothing
        Return True
    End Function

    ''' <summary>What the plans are now (which, on which step, which orders filled, where their stops were moved).</summary>
    Private Shared Function State(ByVal colPlans As List(Of CAppliedPlan)) As String
        Return String.Join("|", colPlans.ConvertAll(Function(oApplied) oApplied.AccountName & ":" & oApplied.Plan.CurrentStep & ":" &
            String.Join(",", oApplied.Plan.AllOrders.ConvertAll(Function(oOrder) CStr(oOrder.OrderFilled))) & ":" &
            String.Join(",", oApplied.Plan.Steps.SelectMany(Function(oStep) oStep.Conditions).Select(Function(oCondition) oCondition.AdjustedOffset))))
    End Function

    ''' <summary>True when the plans changed since they were drawn.</summary>
    Friend Function Changed(ByVal colPlans As List(Of CAppliedPlan)) As Boolean
        Return State(colPlans) <> msDrawn
    End Function

    ''' <summary>Each plan from its current step on, from the record it was applied on.</summary>
    Friend Sub Draw(ByVal colPlans As List(Of CAppliedPlan))
        msDrawn = State(colPlans)
        mcolStops.Clear()
        If DP Is Nothing OrElse Plot Is Nothing OrElse DP.NumRec = 0 Then Exit Sub
        Dim nLastRec As Integer = DP.NumRec - 1
        For Each oApplied As CAppliedPlan In colPlans
            Dim nEntryRec As Integer = DP.FindRecordByDate(oApplied.DateApplied)
            If nEntryRec < 0 OrElse nEntryRec > nLastRec Then nEntryRec = nLastRec
            Plot.PlotPriceVerticalMarker(nEntryRec, DP.High(nEntryRec), DP.Low(nEntryRec), MARKER_COLOR, enuLineStyle.enuLineStyleSolid, 1)
            For nStep As Integer = oApplied.Plan.CurrentStep To oApplied.Plan.Steps.Count - 1
                For nCondition As Integer = 0 To oApplied.Plan.Steps(nStep).Conditions.Count - 1
                    Dim oCondition As ITradeCondition = oApplied.Plan.Steps(nStep).Conditions(nCondition)
                    DrawStop(oApplied.Plan, nStep, nCondition, nEntryRec, nLastRec)
                    For Each oOrder As ITradePlanOrder In oCondition.Orders
                        For Each dPrice As Double In {oOrder.StopOffset, oOrder.LimitOffset}
                            If dPrice > 0 AndAlso oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.ActualValue Then Plot.PlotPriceLine(Math.Max(0, Math.Min(nEntryRec, nLastRec - 1)), CSng(dPrice), nLastRec, CSng(dPrice), ORDER_COLOR, enuLineStyle.enuLineStyleDash, 1)
                        Next
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' A stop's level for the plan's entry (its last fill, as the plan's stop is tested; before a
    ''' fill, at the entry record's close), up to its exit or the last record.
    ''' </summary>
    Private Sub DrawStop(ByVal oPlan As CTradePlan, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal nLastRec As Integer)
        Dim oCondition As ITradeCondition = oPlan.Steps(nStep).Conditions(nCondition)
        If oCondition.Stop Is Nothing Then Exit Sub
        Dim nExitRec As Integer = nLastRec, nExitCode As Integer
        Dim dLevel, dNextLevel As Double
        Dim bActive, bDirection As Boolean
        Dim fThreshold As Single
        Dim oLastFill As ITradePlanOrder = oPlan.AllOrders.FindLast(Function(o) o.OrderFilled)
        If oLastFill IsNot Nothing Then nEntryRec = DP.FindRecordByDate(oLastFill.DateExecuted)
        oCondition.TestStop(DP, Nothing, oPlan.LongSide, nEntryRec, If(oLastFill Is Nothing, DP.Close(nEntryRec), oLastFill.ExecutedPrice), Nothing, Nothing, Nothing, nExitRec, dLevel, dNextLevel, bActive, fThreshold, nExitCode, bDirection)
        If dNextLevel <= 0 Then Exit Sub
        mcolStops.Add(Tuple.Create(nStep, nCondition, dNextLevel))
        ' At least a bar wide (a plan applied on the last bar), with the stop's short name.
        Plot.PlotPriceLine(Math.Max(0, Math.Min(nEntryRec, nExitRec - 1)), CSng(dNextLevel), nExitRec, CSng(dNextLevel), STOP_COLOR, enuLineStyle.enuLineStyleSolid, 1)
        If TypeOf Plot Is IOTSystemPlotEx Then CType(Plot, IOTSystemPlotEx).PlotPriceText(nEntryRec, CSng(dNextLevel), oCondition.Stop.ShortName)
    End Sub

End Class
