''' <summary>
''' The chart's interfaces to the rest of the program:
''' - IOTGraph: the chart is a graph on its picture (010 CGDIPlus), which calls Draw on every render
'''   and hands it the window's mouse and keys;
''' - IOTGraphManager and IOTPicture (the rest of CChart.vb): the graphs on the chart (trendlines,
'''   text, alerts) and its plots (indicators, systems) draw through the chart, in its areas;
''' - INSChart, IOTDataNotify, IOTAnalyzeNotify, IOTGraphNotify: its data, real-time updates,
'''   analysis results and graph changes.
''' </summary>
Partial Public Class CChart

#Region "IOTGraph (the chart on its picture)"

    Private Sub IOTGraph_Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As IOTDP) Implements IOTGraph.Initialize
        Dim sNativeInfo As String = String.Empty
        Try
            moPicture = oPicture
            moGraphManager = oGraphManager
            If oDP IsNot Nothing Then moDP = CType(oDP, COTDPBase)

            ' Everything the chart draws goes into its buffers; the picture paints them by Z order.
            moPicture.BufferDrawing = True
            ' CGDIPlus has no pixel size to give (its scale 0 maps user units one to one onto
            ' pixels): one unit then.
            Try
                mfOnePixelSizeX = moPicture.OnePixelSizeX
                mfOnePixelSizeY = moPicture.OnePixelSizeY
            Catch ex As NotImplementedException
                mfOnePixelSizeX = 1
                mfOnePixelSizeY = 1
            End Try

            mlBackBuffer = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderBack, "Chart background")
            mlPriceGridBuffer = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderBack, "Chart price grid")
            mlBarBuffer = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderMiddle, "Chart bars")
            mlBarBuffer2 = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderMiddle, "Chart last bar")
            mlVolumeBuffer = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderMiddle, "Chart volume")
            mlVolumeBuffer2 = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderMiddle, "Chart last volume")
            mlSignalsBuffer = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderMiddle, "Chart signals")
            mlFibonacciBuffer = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderMiddle, "Chart Fibonacci levels")
            mlTradeScopeBuffer = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderMiddle, "Chart trade scope")
            mlGraphBuffer = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderMiddle, "Chart graphs")
            mlPriceScaleBuffer = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderFront, "Chart price scale")
            mlPriceScaleBuffer2 = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderFront, "Chart last price")
            mlLocksBuffer = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderFront, "Chart lock buttons")
            mlBidAskBuffer = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderFront, "Chart statistics")
            mlFrontBuffer = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderFront, "Chart front")
            mlInformationLinkBuffer = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderFront, "Chart information link")
            mlDataValuesBuffer = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderFrontFront, "Chart data values")

            If moTemplate Is Nothing Then
                moTemplate = goChartTemplateMgr.GetTemplateEx(goChartTemplateMgr.GetDefaultTemplate(), True)
                ApplyTemplate(False, True, CChartTemplate.enuTemplateUpdate.enuAll)
            End If
            SetDirty("Initialize")
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Private Sub IOTGraph_Terminate() Implements IOTGraph.Terminate
        If moPicture Is Nothing Then Exit Sub
        ' The template (shared by the charts) no longer reaches this one.
        If moHookedTemplate IsNot Nothing Then RemoveHandler moHookedTemplate.Refreshed, AddressOf Template_Refreshed
        moHookedTemplate = Nothing

        For Each oPlot As IOTSystemPlotEx In New List(Of IOTSystemPlotEx)(mcolPlots)
            oPlot.Terminate(False)
        Next
        mcolPlots.Clear()
        If moTradePlanPlot IsNot Nothing Then moTradePlanPlot.Terminate(False)
        moTradePlanPlot = Nothing
        If goBrokerManager IsNot Nothing Then goBrokerManager.DestroyPlot(msChartID)
        For Each oGraph As IOTGraph In New List(Of IOTGraph)(mcolGraphs)
            oGraph.Terminate()
        Next
        mcolGraphs.Clear()
        moActiveGraph = Nothing

        For Each nBuffer As Integer In New Integer() {mlBackBuffer, mlPriceGridBuffer, mlBarBuffer, mlBarBuffer2, mlVolumeBuffer, mlVolumeBuffer2, mlSignalsBuffer, mlFibonacciBuffer, mlTradeScopeBuffer, mlGraphBuffer, mlPriceScaleBuffer, mlPriceScaleBuffer2, mlLocksBuffer, mlBidAskBuffer, mlFrontBuffer, mlInformationLinkBuffer, mlDataValuesBuffer}
            If nBuffer > 0 Then moPicture.DestroyBuffer(nBuffer)
        Next
        DestroyAreaScales()
        For Each nScale As Integer In New Integer() {mlBarScale, mlVolumeScale, mlPriceScale, mlPriceGridScale, mlSignalsScale, mlPlotScale}
            If nScale > 0 Then moPicture.DestroyScale(nScale)
        Next
        mlBarScale = 0 : mlVolumeScale = 0 : mlPriceScale = 0 : mlPriceGridScale = 0 : mlSignalsScale = 0 : mlPlotScale = 0
        moPicture = Nothing
        moGraphManager = Nothing
    End Sub

    ''' <summary>
    ''' The picture renders: the chart lays itself out in the given device area and fills its
    ''' buffers; without bars it shows only its frame and the no-data message.
    ''' </summary>
    Private Sub IOTGraph_Draw(ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer) Implements IOTGraph.Draw
        Dim sNativeInfo As String = String.Empty
        Try
            If moPicture Is Nothing Then Exit Sub

            ' A new size lays everything out again.
            With matScales(enuChartArea.enuChartAreaZMin).tDevScale
                If .fOriginX <> Ori_X Or .fOriginY <> Ori_Y Or .fWidth <> Width Or .fHeight <> Height Then
                    SetDirty("Resize")
                End If
            End With
            SetChartScale(enuChartArea.enuChartAreaZMin, False, False, Ori_X, Ori_Y, Width, Height)

            If moDP Is Nothing OrElse moDP.NumRec = 0 Then
                DrawChartNoData(Ori_X, Ori_Y, Width, Height)
            Else
                If mdRightDate = Date.MinValue Then mdRightDate = moDP.Date(moDP.NumRec - 1)
                DrawChart(Ori_X, Ori_Y, Width, Height)
            End If
            mbRender = False
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' A click on the chart: the graph under it is selected (the first that takes it); a right
    ''' click keeps the selection for the context menu. A click on the vote line (the signals under
    ''' the bars) goes to the world (the strategies) on the bar under it.
    ''' </summary>
    Private Function IOTGraph_MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.MouseDown
        mbWasRightClicked = (nButton = enuMouseButtons.enuRightButton)
        Dim fLeft, fTop, fRight, fBottom, fTBO, fValue As Single
        GetAreaCoordinates(enuChartArea.enuChartAreaSignals, fLeft, fTop, fRight, fBottom)
        If mbSignalsVisible AndAlso moAnalyze IsNot Nothing AndAlso goWorld IsNot Nothing AndAlso fX >= fLeft AndAlso fX <= fRight AndAlso fY >= fTop AndAlso fY <= fBottom Then
            ConvertCoordinates(enuChartArea.enuChartAreaSignals, False, fX, fY, fTBO, fValue)
            Dim nRec As Integer = moDP.FindRecordByTBO(CInt(Math.Round(fTBO)))
            If nRec >= 0 Then goWorld.ClickVote(nButton, nShift, nRec, moDP, moAnalyze, mnPeriodicity, mnCompression)
            Return True
        End If
        GetAreaCoordinates(enuChartArea.enuChartAreaPriceScale, fLeft, fTop, fRight, fBottom)
        If nButton = enuMouseButtons.enuLeftButton AndAlso fX >= fLeft AndAlso fX <= fRight AndAlso fY >= fTop AndAlso fY <= fBottom Then
            mfScaleDragY = fY
            Return True
        End If
        GetAreaCoordinates(enuChartArea.enuChartAreaPrice, fLeft, fTop, fRight, fBottom)
        If fX >= fLeft AndAlso fX <= fRight AndAlso fY >= fTop AndAlso fY <= fBottom AndAlso TradePlanMouse(Function(x, y, ox, oy, w, h) goBrokerManager.MouseDown(nButton, nShift, x, y, ox, oy, w, h, msChartID), fX, fY) Then Return True
        Return IOTGraphManager_MouseDown(nButton, nShift, fX, fY)
    End Function

    ''' <summary>
    ''' The mouse goes to the trade plans drawn on the chart (through the broker manager) at the bar
    ''' and price under it, with the price area's bars and prices (left, bottom, width, height):
    ''' True when they took it (a plan's line is dragged), and the chart is drawn again.
    ''' </summary>
    Private Function TradePlanMouse(ByVal fnMouse As Func(Of Single, Single, Single, Single, Single, Single, Boolean), ByVal fX As Single, ByVal fY As Single) As Boolean
        Dim fLeft, fTop, fRight, fBottom, fTBO, fPrice, fLeftTBO, fBottomPrice, fRightTBO, fTopPrice As Single
        If goBrokerManager Is Nothing OrElse moDP Is Nothing Then Return False
        GetAreaCoordinates(enuChartArea.enuChartAreaPrice, fLeft, fTop, fRight, fBottom)
        ConvertCoordinates(enuChartArea.enuChartAreaPrice, False, fX, fY, fTBO, fPrice)
        ConvertCoordinates(enuChartArea.enuChartAreaPrice, False, fLeft, fBottom, fLeftTBO, fBottomPrice)
        ConvertCoordinates(enuChartArea.enuChartAreaPrice, False, fRight, fTop, fRightTBO, fTopPrice)
        If Not fnMouse(fTBO, fPrice, fLeftTBO, fBottomPrice, fRightTBO - fLeftTBO, fTopPrice - fBottomPrice) Then Return False
        mbRender = True
        Return True
    End Function

    ''' <summary>
    ''' The mouse moves over the chart: the cross-hairs follow it and the graphs see the move.
    ''' </summary>
    Private Function IOTGraph_MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.MouseMove
        Dim bRefresh As Boolean
        Dim bOK As Boolean
        If Not Single.IsNaN(mfScaleDragY) AndAlso nButton = enuMouseButtons.enuLeftButton Then
            DragPriceScale(nShift, fY)
            Return True
        End If
        mfCrosshairsX = fX
        mfCrosshairsY = fY
        If mbCrosshairs Then
            UpdateCrossHairs(bRefresh, bOK)
            If bRefresh Then mbRender = True
        End If
        If TradePlanMouse(Function(x, y, ox, oy, w, h) goBrokerManager.MouseMove(nButton, nShift, x, y, ox, oy, w, h, msChartID), fX, fY) Then Return True
        Return IOTGraphManager_MouseMove(nButton, nShift, fX, fY) Or bRefresh
    End Function

    Private Function IOTGraph_MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.MouseUp
        If Not Single.IsNaN(mfScaleDragY) Then
            DragPriceScale(nShift, fY)
            mfScaleDragY = Single.NaN
            Return True
        End If
        If TradePlanMouse(Function(x, y, ox, oy, w, h) goBrokerManager.MouseUp(nButton, nShift, x, y, ox, oy, w, h, msChartID), fX, fY) Then Return True
        Return IOTGraphManager_MouseUp(nButton, nShift, fX, fY)
    End Function

    ''' <summary>
    ''' A drag on the price scale: a vertical drag stretches the scale (down widens the price range
    ''' by the dragged part of the area's height on each side, up narrows it); with Shift held it
    ''' shifts the scale, so that the price under the mouse follows it. Reset View (AutoScale) takes
    ''' both back.
    ''' </summary>
    Private Sub DragPriceScale(ByVal nShift As enuKeyMasks, ByVal fY As Single)
        Dim fLeft, fTop, fRight, fBottom, fX, fFrom, fTo As Single
        GetAreaCoordinates(enuChartArea.enuChartAreaPrice, fLeft, fTop, fRight, fBottom)
        If fBottom <= fTop OrElse fY = mfScaleDragY Then Exit Sub
        If (nShift And enuKeyMasks.enuShiftMask) <> 0 Then
            ConvertCoordinates(enuChartArea.enuChartAreaPriceScale, False, fLeft, mfScaleDragY, fX, fFrom)
            ConvertCoordinates(enuChartArea.enuChartAreaPriceScale, False, fLeft, fY, fX, fTo)
            mfAdjustPriceOffset += fFrom - fTo
        Else
            mfAdjustPriceScale = Math.Max(-0.45F, mfAdjustPriceScale + (fY - mfScaleDragY) / (fBottom - fTop))
        End If
        mfScaleDragY = fY
        SetDirty("DragPriceScale")
    End Sub

    ''' <summary>
    ''' The wheel zooms: up shows fewer bars, down more (a tenth of them at a time, at least one).
    ''' </summary>
    Private Function IOTGraph_MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single) As Boolean Implements IOTGraph.MouseScroll
        Dim nStep As Integer = Math.Max(1, mlNumRec \ 10)
        mlNumRec = Math.Max(10, mlNumRec + CInt(IIf(bScrollUp, -nStep, nStep)))
        SetDirty("MouseScroll")
        Return True
    End Function

    Private Function IOTGraph_DblClick(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.DblClick
        Return IOTGraphManager_DoubleClick(fX, fY)
    End Function

    ''' <summary>
    ''' The keys of a chart: the graphs take them first; otherwise Left and Right scroll by a bar,
    ''' Page Up and Page Down by a screen of bars, Home and End go to the first and last bar, and
    ''' + and - zoom; Delete removes the selection.
    ''' </summary>
    Private Function IOTGraph_KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean Implements IOTGraph.KeyDown
        If IOTGraphManager_KeyDown(nKeyCode, nShift) Then Return True
        If moDP Is Nothing OrElse moDP.NumRec = 0 Then Return False

        Dim nRec As Integer = moDP.FindRecordByDate(mdRightDate)
        If nRec < 0 Then nRec = moDP.NumRec - 1
        Select Case CType(nKeyCode, Keys)
            Case Keys.Left
                nRec = Math.Max(0, nRec - 1)
            Case Keys.Right
                nRec = Math.Min(moDP.NumRec - 1, nRec + 1)
            Case Keys.Home
                nRec = Math.Min(moDP.NumRec - 1, mlNumRec - 1)
            Case Keys.End
                nRec = moDP.NumRec - 1
            Case Keys.PageUp
                nRec = Math.Max(Math.Min(moDP.NumRec - 1, mlNumRec - 1), nRec - mlNumRec)
            Case Keys.PageDown
                nRec = Math.Min(moDP.NumRec - 1, nRec + mlNumRec)
            Case Keys.Add, Keys.Oemplus
                mlNumRec = Math.Max(10, mlNumRec - Math.Max(1, mlNumRec \ 10))
            Case Keys.Subtract, Keys.OemMinus
                mlNumRec = mlNumRec + Math.Max(1, mlNumRec \ 10)
            Case Keys.Delete
                Return DeleteGraphInternal(True)
            Case Else
                Return False
        End Select
        mdRightDate = moDP.Date(nRec)
        SetDirty("KeyDown")
        Return True
    End Function

    Private Function IOTGraph_Delete(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.Delete
        Return DeleteGraphInternal(True)
    End Function

    ''' <summary>
    ''' The chart's settings: the chart options dialog on its template.
    ''' </summary>
    Private Function IOTGraph_DoSettings(ByVal oParent As Object) As Boolean Implements IOTGraph.DoSettings
        Return EditChartOptions(TryCast(oParent, IWin32Window))
    End Function

    Private Sub IOTGraph_Refresh() Implements IOTGraph.Refresh
        SetDirty("Refresh")
        If moPicture IsNot Nothing Then moPicture.Refresh()
    End Sub

    Private Function IOTGraph_IsOutdated(ByVal oDP As IOTDP, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fYy As Single) As Boolean Implements IOTGraph.IsOutdated
        Return oDP IsNot moDP
    End Function

    Private Function IOTGraph_GetProperties(ByVal nPropId As Short) As Object Implements IOTGraph.GetProperties
        Return Nothing
    End Function

    Private Sub IOTGraph_SetProperties(ByVal nPropId As Short, ByVal oValue As Object) Implements IOTGraph.SetProperties
    End Sub

    Private ReadOnly Property IOTGraph_Type() As enuGraphType Implements IOTGraph.Type
        Get
            Return enuGraphType.enuGraphTypeChart
        End Get
    End Property

    Private Property IOTGraph_GraphScale() As Integer Implements IOTGraph.GraphScale
        Get
            Return mnGraphScale
        End Get
        Set(ByVal Value As Integer)
            mnGraphScale = Value
        End Set
    End Property

    ''' <summary>
    ''' True while the chart has something new to paint.
    ''' </summary>
    Private ReadOnly Property IOTGraph_Dirty() As Boolean Implements IOTGraph.Dirty
        Get
            Return mbDirty Or mbDirtyScale Or mbRender
        End Get
    End Property

    Private Property IOTGraph_Selected() As Boolean Implements IOTGraph.Selected
        Get
            Return mbSelected
        End Get
        Set(ByVal Value As Boolean)
            mbSelected = Value
        End Set
    End Property

    ''' <summary>
    ''' The bars the chart shows. A new data pack starts at its last bar.
    ''' </summary>
    Private Property IOTGraph_DataObject() As IOTDP Implements IOTGraph.DataObject
        Get
            Return moDP
        End Get
        Set(ByVal Value As IOTDP)
            moDP = CType(Value, COTDPBase)
            mdRightDate = Date.MinValue
            mlVertexBar = Nothing
            If moDP IsNot Nothing Then
                mnPeriodicity = moDP.Periodicity
                mnCompression = moDP.Compression
                mtSymbolInfo.sSymbol = moDP.Symbol
                mtSymbolInfo.sCountry = moDP.Country
                mtSymbolInfo.sExchange = moDP.Exchange
                mtSymbolInfo.nSymbolType = moDP.SymbolType
                If moDP.NumRec > 0 Then mdRightDate = moDP.Date(moDP.NumRec - 1)
            End If
            ' The plots are computed again on the new bars.
            For Each oPlot As IOTSystemPlotEx In mcolPlots
                oPlot.DP = moDP
            Next
            SetDirty("DataObject")
        End Set
    End Property

    Private ReadOnly Property IOTGraph_PictureObject() As IOTPicture Implements IOTGraph.PictureObject
        Get
            Return moPicture
        End Get
    End Property

    ''' <summary>
    ''' The chart's own settings are those of its template: its name.
    ''' </summary>
    Private Function IOTGraph_GetSettings() As Object Implements IOTGraph.GetSettings
        If moTemplate Is Nothing Then Return String.Empty
        Return moTemplate.Name
    End Function

    Private Sub IOTGraph_SetSettings(ByVal oValue As Object) Implements IOTGraph.SetSettings
        Dim oTemplate As CChartTemplate = goChartTemplateMgr.GetTemplateEx(CStr(oValue), False)
        If oTemplate IsNot Nothing Then INSChart_Template = oTemplate
    End Sub

    Private ReadOnly Property IOTGraph_IsEmpty() As Boolean Implements IOTGraph.IsEmpty
        Get
            Return moDP Is Nothing OrElse moDP.NumRec = 0
        End Get
    End Property

    Private Function IOTGraph_GetTag() As Object Implements IOTGraph.GetTag
        Return moTag
    End Function

    Private Sub IOTGraph_SetTag(ByVal oValue As Object) Implements IOTGraph.SetTag
        moTag = oValue
    End Sub

    ''' <summary>
    ''' The chart's name: its symbol (and its id while it has none).
    ''' </summary>
    Public ReadOnly Property Name() As String Implements IOTGraph.Name, IOTDataNotify.Name, IOTAnalyzeNotify.Name
        Get
            If String.IsNullOrEmpty(mtSymbolInfo.sSymbol) Then Return "Chart " & msChartID
            Return mtSymbolInfo.sSymbol
        End Get
    End Property

    Private Sub IOTGraph_Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) Implements IOTGraph.Move
        SetChartScale(enuChartArea.enuChartAreaZMin, False, False, fX, fY, fWidth, fHeight)
        SetDirty("Move")
    End Sub

#End Region

#Region "IOTGraphManager (the graphs and plots on the chart)"

    ''' <summary>
    ''' A graph (trendline, text, alert) joins the chart in the area of its zone.
    ''' </summary>
    Private Sub IOTGraphManager_AddGraph(ByVal oGraph As IOTGraph, ByVal nChartZone As enuPCDChartZone) Implements IOTGraphManager.AddGraph
        If oGraph Is Nothing OrElse mcolGraphs.Contains(oGraph) Then Exit Sub
        mcolGraphs.Add(oGraph)
        oGraph.Initialize(Me, Me, moDP)
        oGraph.GraphScale = IOTPicture_GetScale(nChartZone)
        IOTGraphNotify_NotifyGraphAdded(oGraph)
    End Sub

    ''' <summary>
    ''' Deletes one graph (by object or index), or all of them when given Nothing.
    ''' </summary>
    Private Sub IOTGraphManager_DeleteGraph(ByRef oGraph As Object) Implements IOTGraphManager.DeleteGraph
        If oGraph Is Nothing Then
            For Each oOne As IOTGraph In New List(Of IOTGraph)(mcolGraphs)
                DeleteGraphObj(oOne)
            Next
        ElseIf TypeOf oGraph Is IOTGraph Then
            DeleteGraphObj(CType(oGraph, IOTGraph))
        ElseIf IsNumeric(oGraph) AndAlso CInt(oGraph) >= 0 AndAlso CInt(oGraph) < mcolGraphs.Count Then
            DeleteGraphObj(mcolGraphs(CInt(oGraph)))
        End If
    End Sub

    ''' <summary>
    ''' A plot of an indicator, system or stop (oChild, a plottable) on the chart. Indicators that
    ''' overlay prices, the patterns and the strategies' trades (drawn on the bars) go in the price
    ''' area; the others get a pane of their own.
    ''' </summary>
    Private Function IOTGraphManager_CreateSystemPlot(ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal sName As String, ByVal nPlotType As enuPlotType, ByVal sProgId As String, ByVal oChild As Object) As IOTSystemPlotEx Implements IOTGraphManager.CreateSystemPlot
        Dim oPlot As New CSystemPlot
        Dim nArea As enuPCDChartZone

        If nPlotType = enuPlotType.enuPlotTypePatterns OrElse IsPriceOverlay(oChild) OrElse TypeOf oChild Is CStrategyBlockBase Then
            nArea = enuPCDChartZone.enuChartZonePricePlot
        Else
            nArea = IOTPicture_GetPlotArea(sCaption, nPlotType)
        End If
        oPlot.Initialize(Me, oDP, nPeriodicity, nCompression, sCaption, nPlotType, nArea)
        oPlot.Name = sName
        oPlot.ProgID = sProgId
        oPlot.SetChild(oChild)
        mcolPlots.Add(oPlot)
        If TypeOf oChild Is INSPlottable Then matPlotInfo(nArea).colPlottable.Add(CType(oChild, INSPlottable))
        SetDirty("CreateSystemPlot")
        Return oPlot
    End Function

    Private Sub IOTGraphManager_DeleteSystemPlot(ByVal oSystemPlot As IOTSystemPlotEx) Implements IOTGraphManager.DeleteSystemPlot
        If oSystemPlot Is Nothing OrElse Not mcolPlots.Contains(oSystemPlot) Then Exit Sub
        Dim nArea As enuPCDChartZone = oSystemPlot.PlotArea
        oSystemPlot.Terminate(False)
        mcolPlots.Remove(oSystemPlot)
        If TypeOf oSystemPlot.GetChild() Is INSPlottable Then matPlotInfo(nArea).colPlottable.Remove(CType(oSystemPlot.GetChild(), INSPlottable))
        If nArea <> enuPCDChartZone.enuChartZonePricePlot Then
            ' The pane goes when its last plot does.
            matPlotInfo(nArea).nNumPlots = Math.Max(0, matPlotInfo(nArea).nNumPlots - 1)
            If matPlotInfo(nArea).nNumPlots = 0 Then
                matPlotInfo(nArea).bVisible = False
                matPlotInfo(nArea).fHeightPercent = 0
            End If
            FixFullPlotSize(mfTotalUsableHeight)
        End If
        SetDirty("DeleteSystemPlot")
    End Sub

    ''' <summary>
    ''' The strategies' plot (oVote, the strategy manager) draws the trades of the chart's symbol
    ''' that its analysis voted in the chart's time frame: each order by the strategy that made it,
    ''' with its stops and trade plans, over the prices.
    ''' </summary>
    Friend Sub PlotStrategies(ByVal oVote As CStrategyBlockBase, ByVal oPlot As CSystemPlotExBase)
        If moAnalyze Is Nothing OrElse moDP Is Nothing OrElse moDP.NumRec = 0 Then Exit Sub
        Dim oSignals As CVotingSignalsBase = moAnalyze.SignalsPC("", mnPeriodicity, mnCompression)
        If oSignals Is Nothing Then Exit Sub
        Dim tSettings As TypeAnalyzeSettings
        With moAnalyze
            oVote.Plot("", .Symbol, moDP, mnPeriodicity, mnCompression, 0, moDP.NumRec, Nothing, goVote.GetResult(.Symbol, .Country, .Exchange, .SymbolType), oSignals, oPlot, goProfileIni, tSettings)
        End With
    End Sub

    Private ReadOnly Property IOTGraphManager_SelectedGraph() As IOTGraph Implements IOTGraphManager.SelectedGraph
        Get
            Return moActiveGraph
        End Get
    End Property

    Private ReadOnly Property IOTGraphManager_OTPicture() As IOTPicture Implements IOTGraphManager.OTPicture
        Get
            Return Me
        End Get
    End Property

    Private Property IOTGraphManager_GraphMode() As enuPCDGraphMode Implements IOTGraphManager.GraphMode
        Get
            Return mnGraphMode
        End Get
        Set(ByVal Value As enuPCDGraphMode)
            mnGraphMode = Value
        End Set
    End Property

    Private Function IOTGraphManager_KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean Implements IOTGraphManager.KeyDown
        For Each oGraph As IOTGraph In New List(Of IOTGraph)(mcolGraphs)
            If oGraph.KeyDown(nKeyCode, nShift) Then
                mbRender = True
                Return True
            End If
        Next
        Return False
    End Function

    Private Function IOTGraphManager_DoubleClick(ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.DoubleClick
        Dim fUserX, fUserY As Single
        For Each oGraph As IOTGraph In New List(Of IOTGraph)(mcolGraphs)
            IOTPicture_PointDevToUser(fX, fY, fUserX, fUserY, False, oGraph.GraphScale)
            If oGraph.DblClick(fUserX, fUserY, 0, 0, 0, 0) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The first graph (topmost, the last added) that takes the click becomes the active one. The
    ''' graphs get the mouse in the user units of their own scale.
    ''' </summary>
    Private Function IOTGraphManager_MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseDown
        Dim fUserX, fUserY As Single
        For i As Integer = mcolGraphs.Count - 1 To 0 Step -1
            IOTPicture_PointDevToUser(fX, fY, fUserX, fUserY, False, mcolGraphs(i).GraphScale)
            If mcolGraphs(i).MouseDown(nButton, nShift, fUserX, fUserY, 0, 0, 0, 0) Then
                GraphDeActivate()
                GraphActivate(mcolGraphs(i))
                mbRender = True
                Return True
            End If
        Next
        GraphDeActivate()
        Return False
    End Function

    Private Function IOTGraphManager_MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseMove
        Dim bHandled As Boolean
        Dim fUserX, fUserY As Single
        For Each oGraph As IOTGraph In New List(Of IOTGraph)(mcolGraphs)
            IOTPicture_PointDevToUser(fX, fY, fUserX, fUserY, False, oGraph.GraphScale)
            bHandled = oGraph.MouseMove(nButton, nShift, fUserX, fUserY, 0, 0, 0, 0) Or bHandled
        Next
        If bHandled Then mbRender = True
        Return bHandled
    End Function

    Private Function IOTGraphManager_MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseUp
        Dim bHandled As Boolean
        Dim fUserX, fUserY As Single
        For Each oGraph As IOTGraph In New List(Of IOTGraph)(mcolGraphs)
            IOTPicture_PointDevToUser(fX, fY, fUserX, fUserY, False, oGraph.GraphScale)
            bHandled = oGraph.MouseUp(nButton, nShift, fUserX, fUserY, 0, 0, 0, 0) Or bHandled
        Next
        If bHandled Then mbRender = True
        Return bHandled
    End Function

#End Region

#Region "IOTGraphNotify"

    Private Sub IOTGraphNotify_NotifyGraphAdded(ByVal oGraph As IOTGraph) Implements IOTGraphNotify.NotifyGraphAdded
        mbDirtyGraphs = True
        mbRender = True
    End Sub

    Private Sub IOTGraphNotify_NotifyGraphDeleted(ByVal oGraph As IOTGraph) Implements IOTGraphNotify.NotifyGraphDeleted
        mbDirtyGraphs = True
        mbRender = True
    End Sub

    Private Sub IOTGraphNotify_NotifyGraphChanged(ByVal oGraph As IOTGraph) Implements IOTGraphNotify.NotifyGraphChanged
        GraphChanged(oGraph)
    End Sub

    ''' <summary>
    ''' The chart's graphs as one block: for each graph its type, then the length and bytes of its
    ''' settings (graphs without settings bytes are left out).
    ''' </summary>
    Private Function IOTGraphNotify_GraphData() As Byte() Implements IOTGraphNotify.GraphData
        Using oStream As New IO.MemoryStream
            Using oWriter As New IO.BinaryWriter(oStream)
                For Each oGraph As IOTGraph In mcolGraphs
                    Dim abSettings As Byte() = TryCast(oGraph.GetSettings(), Byte())
                    If abSettings IsNot Nothing Then
                        oWriter.Write(CInt(oGraph.Type))
                        oWriter.Write(abSettings.Length)
                        oWriter.Write(abSettings)
                    End If
                Next
            End Using
            Return oStream.ToArray()
        End Using
    End Function

    Private Property IOTGraphNotify_Tag() As Integer Implements IOTGraphNotify.Tag
        Get
            Return mnGraphNotifyTag
        End Get
        Set(ByVal Value As Integer)
            mnGraphNotifyTag = Value
        End Set
    End Property

#End Region

#Region "INSChart"

    ''' <summary>
    ''' The number of bars on screen.
    ''' </summary>
    Public Property NumRec() As Integer Implements INSChart.NumRec
        Get
            Return mlNumRec
        End Get
        Set(ByVal Value As Integer)
            If Value < 1 Then Value = 1
            mlNumRec = Value
            SetDirty("NumRec")
        End Set
    End Property

    ''' <summary>
    ''' The date of the bar at the right edge.
    ''' </summary>
    Public Property RightDate() As Date Implements INSChart.RightDate
        Get
            Return mdRightDate
        End Get
        Set(ByVal Value As Date)
            mdRightDate = Value
            SetDirty("RightDate")
        End Set
    End Property

    Public Property BTStartDate() As Date Implements INSChart.BTStartDate
        Get
            Return mdBacktestStart
        End Get
        Set(ByVal Value As Date)
            mdBacktestStart = Value
            SetDirty("BTStartDate")
        End Set
    End Property

    Public Property BTEndDate() As Date Implements INSChart.BTEndDate
        Get
            Return mdBacktestEnd
        End Get
        Set(ByVal Value As Date)
            mdBacktestEnd = Value
            SetDirty("BTEndDate")
        End Set
    End Property

    Public ReadOnly Property DP() As IOTDP Implements INSChart.DP
        Get
            Return moDP
        End Get
    End Property

    ''' <summary>
    ''' The chart symbol's bars in another time frame (from its real-time data), or the chart's own
    ''' when they are the ones asked for.
    ''' </summary>
    Public ReadOnly Property DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP Implements INSChart.DPEx
        Get
            If moRTData IsNot Nothing Then Return moRTData.DPObject(nPeriodicity, nCompression)
            If moDP IsNot Nothing AndAlso moDP.Periodicity = nPeriodicity AndAlso moDP.Compression = nCompression Then Return moDP
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Shows the symbol in another time frame (the bars of its real-time data).
    ''' </summary>
    Public Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements INSChart.PeriodicityCompression
        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
        If moRTData IsNot Nothing Then
            Dim oDP As IOTDP = moRTData.DPObject(nPeriodicity, nCompression)
            If oDP IsNot Nothing Then IOTGraph_DataObject = oDP
        End If
        SetDirty("PeriodicityCompression")
    End Sub

    ''' <summary>
    ''' Everything is laid out and drawn again on the next render.
    ''' </summary>
    Public Sub SetDirty(ByVal sReason As String) Implements INSChart.SetDirty
        mbDirty = True
        mbDirtyScale = True
        mbDirtyGraphs = True
        mbRender = True
    End Sub

    ''' <summary>
    ''' The real-time data (020 CRTData) of the chart's symbol: its other time frames, name and
    ''' statistics. The chart listens to the symbol's analysis (its vote line) while it shows it.
    ''' </summary>
    Public Property RTData() As VTProcess80.CRTData
        Get
            Return moRTData
        End Get
        Set(ByVal Value As VTProcess80.CRTData)
            If moAnalyze IsNot Nothing Then VTProcess80.modMain.goAnalyzeServer.FreeReference(moAnalyze, Me)
            moAnalyze = Nothing
            If Value IsNot Nothing Then moAnalyze = VTProcess80.modMain.goAnalyzeServer.GetReference(Value.Symbol, Value.Country, Value.Exchange, Value.SymbolType, Me)
            moRTData = Value
            SetDirty("RTData")
        End Set
    End Property

    Public Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents) Implements INSChart.SetMenuEvent
        moMenuEvent = oEvent
    End Sub

    Public Property AutoScale() As Boolean Implements INSChart.AutoScale
        Get
            Return Not mbLockAutoScale
        End Get
        Set(ByVal Value As Boolean)
            mbLockAutoScale = Not Value
            If Value Then
                mfAdjustPriceScale = 0
                mfAdjustPriceOffset = 0
            End If
            SetDirty("AutoScale")
        End Set
    End Property

    Public Property AutoScaleLockVisible() As Boolean Implements INSChart.AutoScaleLockVisible
        Get
            Return mbLockAutoScaleVisible
        End Get
        Set(ByVal Value As Boolean)
            mbLockAutoScaleVisible = Value
            SetDirty("AutoScaleLockVisible")
        End Set
    End Property

    ''' <summary>
    ''' The chart's template (CChartTemplate): setting one applies its options and plots.
    ''' </summary>
    Private Property INSChart_Template() As Object Implements INSChart.Template
        Get
            Return moTemplate
        End Get
        Set(ByVal Value As Object)
            moTemplate = CType(Value, CChartTemplate)
            ApplyTemplate(True, True, CChartTemplate.enuTemplateUpdate.enuAll)
        End Set
    End Property

    ''' <summary>
    ''' The template whose options the chart shows.
    ''' </summary>
    Public Property Template() As CChartTemplate
        Get
            Return moTemplate
        End Get
        Set(ByVal Value As CChartTemplate)
            INSChart_Template = Value
        End Set
    End Property

    Public ReadOnly Property ChartHandle() As Integer Implements INSChart.ChartHandle
        Get
            If moPicture Is Nothing Then Return 0
            Return moPicture.hWnd
        End Get
    End Property

#End Region

#Region "IOTDataNotify, IOTAnalyzeNotify (new bars, ticks and analysis)"

    Private ReadOnly Property IOTDataNotify_IsChart() As Boolean Implements IOTDataNotify.IsChart
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' A trade changes the last bar: it is drawn again.
    ''' </summary>
    Private Sub IOTDataNotify_NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean) Implements IOTDataNotify.NotifyTick
        TakeRTDataBars()
        If bTrade Then SetDirty("NotifyTick")
    End Sub

    ''' <summary>
    ''' The symbol's data holds the bars of a time frame in a new data pack once it loaded or
    ''' received them: the chart takes that pack.
    ''' </summary>
    Private Sub TakeRTDataBars()
        If moRTData Is Nothing Then Exit Sub
        Dim oDP As IOTDP = moRTData.DPObject(mnPeriodicity, mnCompression)
        If oDP IsNot Nothing AndAlso oDP IsNot moDP Then IOTGraph_DataObject = oDP
    End Sub

    ''' <summary>
    ''' New bars in the chart's time frame; a chart at the last bar follows them.
    ''' </summary>
    Private Sub IOTDataNotify_NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer) Implements IOTDataNotify.NotifyBars
        If nPeriodicity <> mnPeriodicity OrElse nCompression <> mnCompression Then Exit Sub
        TakeRTDataBars()
        If moDP IsNot Nothing AndAlso moDP.NumRec > nNumBars Then
            If moDP.FindRecordByDate(mdRightDate) >= moDP.NumRec - 1 - nNumBars Then mdRightDate = moDP.Date(moDP.NumRec - 1)
        End If
        SetDirty("NotifyBars")
    End Sub

    Private Sub IOTDataNotify_NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTDataNotify.NotifyChange
        TakeRTDataBars()
        SetDirty("NotifyChange")
    End Sub

    ''' <summary>
    ''' New votes: the signals and test marks come from this analysis.
    ''' </summary>
    Private Sub IOTAnalyzeNotify_NotifyVote(ByVal oAnalysis As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTAnalyzeNotify.NotifyVote
        moAnalyze = TryCast(oAnalysis, VTProcess80.CAnalyze)
        SetDirty("NotifyVote")
    End Sub

    Private Sub IOTAnalyzeNotify_NotifyChange(ByVal oAnalysis As IAnalyze, ByVal nMessage As IOTAnalyzeNotify.enuAnalysisChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTAnalyzeNotify.NotifyChange
        moAnalyze = TryCast(oAnalysis, VTProcess80.CAnalyze)
        SetDirty("NotifyChange")
    End Sub

#End Region

End Class
