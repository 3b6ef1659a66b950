''' <summary>
''' A plot on a chart (IOTSystemPlotEx): what one plottable (an indicator, system or stop) draws,
''' in the price area, the volume area or a pane of its own. Everything is recorded in user
''' coordinates (TBO across, values up) into the plot's buffer on the chart's picture, and a pane's
''' value scale follows what is drawn in it. Plot computes the plottable on the chart's bars. As a
''' trade system plot (CSystemPlotExBase) it takes what the strategies draw: their stops and plans.
''' </summary>
Friend Class CSystemPlot
    Inherits CSystemPlotExBase
    Implements IOTSystemPlotEx

    ''' <summary>
    ''' Fallback line colour, an OLE-style integer colour. Plot uses it when the indicator reports
    ''' no lines of its own, and DrawText uses it when no text colour is given.
    ''' </summary>
    Private Const DEFAULT_LINE_COLOR As Integer = &HC00000

    ''' <summary>
    ''' The graph manager cast to CChart. It stays Nothing when the manager is another
    ''' IOTGraphManager, and then pane scaling, pixel sizes for arrows and ellipses, and mouse hit
    ''' testing are all skipped.
    ''' </summary>
    Private moChart As CChart
    ''' <summary>
    ''' Nothing before Initialize and after a full Terminate. Plot, DrawBuffers and Terminate test
    ''' it first and do nothing while it is Nothing.
    ''' </summary>
    Private moPicture As IOTPicture
    Private moManager As IOTGraphManager
    Private moDP As IOTDP
    ''' <summary>
    ''' Periodicity and compression are only stored here and handed back through the interface; no
    ''' drawing code reads them.
    ''' </summary>
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Short
    Private msCaption As String = String.Empty
    Private msName As String = String.Empty
    Private msProgID As String = String.Empty
    Private mnPlotType As enuPlotType
    ''' <summary>
    ''' The zone every Full* method draws into and whose value scale ScalePane sets. When it is the
    ''' price zone, Plot draws the indicator over the prices instead of in a pane.
    ''' </summary>
    Private mnPlotArea As enuPCDChartZone
    ''' <summary>
    ''' When set, Plot clears the old drawing and draws nothing, both for strategies and for
    ''' indicators.
    ''' </summary>
    Private mbDisablePlotting As Boolean
    Private mbSelected As Boolean
    ''' <summary>
    ''' The plottable behind the plot. Plot branches on its runtime type: a strategy block is drawn
    ''' by the chart, an indicator is computed and drawn here, and anything else draws nothing.
    ''' </summary>
    Private moChild As Object
    ''' <summary>
    ''' Graphs registered through AddGraph. They are also added to the manager, and a full Terminate
    ''' deletes them from it.
    ''' </summary>
    Private ReadOnly mcolGraphs As New List(Of IOTGraph)

    ' The plot's buffers: its lines in its area's scale, the labels of a pane's scale in pixels.
    Private mnBuffer As Integer
    ''' <summary>
    ''' Created at the front z-order, so the pane's scale labels paint over the plot's lines in
    ''' mnBuffer.
    ''' </summary>
    Private mnScaleBuffer As Integer

    ' A pane's value range, from what was drawn in it.
    Private mfPaneMin As Single = Single.MaxValue
    ''' <summary>
    ''' The minimum starts at Single.MaxValue and the maximum at Single.MinValue, so the first
    ''' TakeValue sets both. While the minimum is above the maximum the range counts as empty:
    ''' MergeRange leaves the caller's arrays alone and ScalePane does nothing.
    ''' </summary>
    Private mfPaneMax As Single = Single.MinValue

    ' The lines drawn (user coordinates), for finding the plot under the mouse.
    Private ReadOnly mcolLines As New List(Of PointF())

    ''' <summary>
    ''' The colour, style and width of the plot's lines when its plottable has none of its own.
    ''' </summary>
    Friend Property LineColor() As Integer = DEFAULT_LINE_COLOR
    ''' <summary>
    ''' Plot passes LineStyle and LineWidth with LineColor for the indicator lines it draws.
    ''' </summary>
    Friend Property LineStyle() As enuLineStyle = enuLineStyle.enuLineStyleSolid
    Friend Property LineWidth() As Short = 1

#Region "Set up"

    ''' <summary>
    ''' Must run before any drawing. Every helper uses moPicture and the two buffers created here,
    ''' and moChart comes from a TryCast, so a manager that is not a CChart leaves it Nothing
    ''' without an error.
    ''' </summary>
    Friend Sub Initialize(ByVal oManager As IOTGraphManager, ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal nPlotType As enuPlotType, ByVal nPlotarea As enuPCDChartZone) Implements IOTSystemPlotEx.Initialize
        moManager = oManager
        moChart = TryCast(oManager, CChart)
        moPicture = oManager.OTPicture
        moDP = oDP
        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
        msCaption = sCaption
        mnPlotType = nPlotType
        mnPlotArea = nPlotarea
        ' The lines go in a middle z-order buffer; both buffers carry the caption in their names.
        mnBuffer = moPicture.CreateBuffer(Nothing, enuZOrder.enuZOrderMiddle, "Plot " & sCaption)
        mnScaleBuffer = moPicture.CreateBuffer(Nothing, enuZOrder.enuZOrderFront, "Plot scale " & sCaption)
    End Sub

    ''' <summary>
    ''' Clears what the plot drew; without bGraphsOnly it also lets go of its buffers and graphs
    ''' (which leave the chart with it).
    ''' </summary>
    Friend Sub Terminate(ByVal bGraphsOnly As Boolean) Implements IOTSystemPlotEx.Terminate
        ' A call after a full Terminate does nothing, because that call set moPicture to Nothing.
        If moPicture Is Nothing Then Exit Sub
        ClearPlot()
        ' With bGraphsOnly the buffers and graphs stay, so Plot can draw into them again later.
        If bGraphsOnly Then Exit Sub
        For Each oGraph As Object In mcolGraphs
            moManager.DeleteGraph(oGraph)
        Next
        mcolGraphs.Clear()
        moPicture.DestroyBuffer(mnBuffer)
        moPicture.DestroyBuffer(mnScaleBuffer)
        ' Releasing the picture turns later Plot, DrawBuffers and Terminate calls into no-ops.
        moPicture = Nothing
    End Sub

    ''' <summary>
    ''' Resets everything one plotting pass builds up. Without it, each redraw would add its lines
    ''' on top of the last and keep the old pane range, so a pane could never shrink its scale.
    ''' </summary>
    Private Sub ClearPlot()
        moPicture.ClearBuffer(mnBuffer)
        moPicture.ClearBuffer(mnScaleBuffer)
        mcolLines.Clear()
        mfPaneMin = Single.MaxValue
        mfPaneMax = Single.MinValue
    End Sub

    ''' <summary>
    ''' The bar data. TBO gives each record's x and NumRec bounds every record check in the drawing
    ''' helpers.
    ''' </summary>
    Friend Property DP() As IOTDP Implements IOTSystemPlotEx.DP
        Get
            Return moDP
        End Get
        Set(ByVal Value As IOTDP)
            moDP = Value
        End Set
    End Property

    Private ReadOnly Property GraphManager() As IOTGraphManager Implements IOTSystemPlotEx.GraphManager
        Get
            Return moManager
        End Get
    End Property

    Private ReadOnly Property Periodicity() As enuPeriodicity Implements IOTSystemPlotEx.Periodicity
        Get
            Return mnPeriodicity
        End Get
    End Property

    Private ReadOnly Property Compression() As Short Implements IOTSystemPlotEx.Compression
        Get
            Return mnCompression
        End Get
    End Property

    Friend Function GetChild() As Object Implements IOTSystemPlotEx.GetChild
        Return moChild
    End Function

    Friend Sub SetChild(ByVal oVal As Object) Implements IOTSystemPlotEx.SetChild
        moChild = oVal
    End Sub

    Friend Property ProgID() As String Implements IOTSystemPlotEx.ProgID
        Get
            Return msProgID
        End Get
        Set(ByVal Value As String)
            msProgID = Value
        End Set
    End Property

    Friend Property PlotArea() As enuPCDChartZone Implements IOTSystemPlotEx.PlotArea
        Get
            Return mnPlotArea
        End Get
        Set(ByVal Value As enuPCDChartZone)
            mnPlotArea = Value
        End Set
    End Property

    Friend Property DisablePlotting() As Boolean Implements IOTSystemPlotEx.DisablePlotting
        Get
            Return mbDisablePlotting
        End Get
        Set(ByVal Value As Boolean)
            mbDisablePlotting = Value
        End Set
    End Property

    Friend Property Selected() As Boolean Implements IOTSystemPlotEx.Selected
        Get
            Return mbSelected
        End Get
        Set(ByVal Value As Boolean)
            mbSelected = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the picture's palette, so it needs Initialize to have run.
    ''' </summary>
    Private ReadOnly Property Palette(ByVal nPalletIndex As enuPCDPalette) As Integer Implements IOTSystemPlotEx.Palette
        Get
            Return moPicture.Palette(nPalletIndex)
        End Get
    End Property

    Public Overrides ReadOnly Property PlotType() As enuPlotType Implements IOTSystemPlotEx.PlotType
        Get
            Return mnPlotType
        End Get
    End Property

    Public Overrides Property Name() As String Implements IOTSystemPlotEx.Name
        Get
            Return msName
        End Get
        Set(ByVal Value As String)
            msName = Value
        End Set
    End Property

    Private ReadOnly Property Caption() As String Implements IOTSystemPlotEx.Caption
        Get
            Return msCaption
        End Get
    End Property

#End Region

#Region "Plotting the plottable"

    ''' <summary>
    ''' Computes the plot's indicator on the chart's bars and draws its line(s): over the prices,
    ''' or in its pane with the pane's scale.
    ''' </summary>
    Friend Sub Plot()
        If moPicture Is Nothing Then Exit Sub
        ' The plot is cleared before either branch, so strategies drawing through the chart also
        ' start from empty buffers and an empty pane range.
        ClearPlot()
        ' The strategies (the strategy manager) draw their trades through the chart.
        If TypeOf moChild Is CStrategyBlockBase Then
            ' The chart gets Me so the strategies can call back into this plot's Plot* methods for
            ' their stops and plans.
            If Not mbDisablePlotting AndAlso moChart IsNot Nothing Then moChart.PlotStrategies(CType(moChild, CStrategyBlockBase), Me)
            Exit Sub
        End If
        Dim oIndicator As CIndicatorBase = TryCast(moChild, CIndicatorBase)
        Dim oDP As CNSDPBase = TryCast(moDP, CNSDPBase)
        ' In these cases the plot stays blank, because ClearPlot has already removed the previous
        ' drawing.
        If mbDisablePlotting OrElse oIndicator Is Nothing OrElse oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub

        Dim afLong() As Single = Nothing, afShort() As Single = Nothing
        Dim bSeparate As Boolean
        ' GetEntryFilterData fills afLong, afShort and bSeparate. A False result draws nothing,
        ' and afShort is drawn as a second line only when bSeparate is set.
        If Not oIndicator.GetEntryFilterData(oDP, New VTIndi80.CIndicatorLib, afLong, afShort, bSeparate) Then Exit Sub

        ' Clips the drawing to the shorter of the bar data and the values. For example, 500
        ' records with 480 values gives nLast = 479. DrawValues also skips any index past
        ' afShort's own length.
        Dim nLast As Integer = Math.Min(oDP.NumRec, afLong.Length) - 1
        Dim lColor As Integer = LineColor
        ' The indicator's first line colour is converted to the same OLE integer form as
        ' LineColor.
        If oIndicator.NumLines > 0 Then lColor = ColorTranslator.ToOle(oIndicator.LineColor(0))
        If mnPlotArea = enuPCDChartZone.enuChartZonePricePlot Then
            PlotPriceIndicator(0, nLast, afLong, lColor, LineStyle, LineWidth)
            If bSeparate Then PlotPriceIndicator(0, nLast, afShort, lColor, LineStyle, LineWidth)
        Else
            ' afMin and afMax start as Nothing. Each PlotFullIndicator call turns them into
            ' one-element arrays holding the pane's range so far, and PlotFullScaleAuto then sets
            ' the pane's scale from them.
            Dim afMin() As Single = Nothing, afMax() As Single = Nothing
            PlotFullIndicator(0, nLast, afLong, lColor, LineStyle, LineWidth, afMin, afMax)
            If bSeparate Then PlotFullIndicator(0, nLast, afShort, lColor, LineStyle, LineWidth, afMin, afMax)
            PlotFullScaleAuto(afMin, afMax)
        End If
    End Sub

    ''' <summary>
    ''' The picture paints the plot's buffers with the chart's.
    ''' </summary>
    Friend Sub DrawBuffers()
        ' Both buffers are painted, the scale labels after the lines.
        If moPicture Is Nothing Then Exit Sub
        moPicture.DrawBuffer(mnBuffer)
        moPicture.DrawBuffer(mnScaleBuffer)
    End Sub

#End Region

#Region "Drawing helpers"

    ''' <summary>
    ''' The chart area of a zone (price, volume or the plot's pane).
    ''' </summary>
    Private Function AreaOf(ByVal nZone As enuPCDChartZone) As Integer
        ' Maps a zone to the picture's scale (chart area) index. Other members cast the result to
        ' CChart.enuChartArea when they call the chart.
        Return moPicture.GetScale(nZone)
    End Function

    ''' <summary>
    ''' The x coordinate is the record's TBO, not its index, so uneven TBO values show as uneven
    ''' spacing.
    ''' </summary>
    Private Function RecordX(ByVal nRec As Integer) As Single
        Return moDP.TBO(nRec)
    End Function

    ''' <summary>
    ''' Enabling the buffer on the zone's area makes the following picture calls draw into mnBuffer
    ''' in that area's user scale. Every caller sets the style back to solid after drawing.
    ''' </summary>
    Private Sub BeginDraw(ByVal nZone As enuPCDChartZone, ByVal nLineStyle As enuLineStyle)
        moPicture.EnableBuffer(mnBuffer, True, AreaOf(nZone))
        moPicture.LineStyle = nLineStyle
    End Sub

    ''' <summary>
    ''' A line through the records' values (values of 0, not yet computed, are left out).
    ''' </summary>
    Private Sub DrawValues(ByVal nZone As enuPCDChartZone, ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nFirst As Integer, ByVal nLast As Integer, ByVal lColor As Integer, ByVal nLineStyle As enuLineStyle)
        ' Only the kept points are collected, so the polyline joins the remaining points directly
        ' across any gaps. Example: values 5, 0, 7 at records 0 to 2 give one segment from
        ' (TBO(0), 5) to (TBO(2), 7).
        Dim colX As New List(Of Single), colY As New List(Of Single)
        For i As Integer = nFirst To nLast
            ' Indexes outside the array are skipped instead of raising, so callers may pass nFirst
            ' and nLast wider than the values.
            If i < 0 OrElse i >= afValues.Length Then Continue For
            If afValues(i) = 0 OrElse Single.IsNaN(afValues(i)) Then Continue For
            ' Without a record map the array index is the record number; otherwise anRecords(i)
            ' says which record the value belongs to.
            Dim nRec As Integer = If(anRecords Is Nothing, i, anRecords(i))
            ' Points on records outside the bar data are dropped.
            If nRec < 0 OrElse nRec >= moDP.NumRec Then Continue For
            colX.Add(RecordX(nRec))
            colY.Add(afValues(i))
            ' Each kept value widens the pane range even when fewer than two points remain and
            ' nothing is drawn.
            TakeValue(nZone, afValues(i))
        Next
        ' PolyLine needs at least two points; a single point is not drawn.
        If colX.Count < 2 Then Exit Sub
        BeginDraw(nZone, nLineStyle)
        Dim afX() As Single = colX.ToArray, afY() As Single = colY.ToArray
        moPicture.PolyLine(afX, afY, afX.Length, lColor)
        ' The same points are kept in user coordinates so MouseHandled can hit-test them later.
        Dim aoPoints(afX.Length - 1) As PointF
        For i As Integer = 0 To afX.Length - 1
            aoPoints(i) = New PointF(afX(i), afY(i))
        Next
        mcolLines.Add(aoPoints)
        moPicture.LineStyle = enuLineStyle.enuLineStyleSolid
    End Sub

    ''' <summary>
    ''' A value drawn in the pane widens its range.
    ''' </summary>
    Private Sub TakeValue(ByVal nZone As enuPCDChartZone, ByVal fValue As Single)
        ' The price and volume areas keep scales of their own, so only values drawn in the plot's
        ' pane count toward its range.
        If nZone = enuPCDChartZone.enuChartZonePricePlot OrElse nZone = enuPCDChartZone.enuChartZoneVolumePlot Then Exit Sub
        mfPaneMin = Math.Min(mfPaneMin, fValue)
        mfPaneMax = Math.Max(mfPaneMax, fValue)
    End Sub

    ''' <summary>
    ''' The caller's arrays are ByRef. Nothing or empty arrays become one-element arrays holding an
    ''' empty range, which are then widened by the pane range. That range holds everything drawn in
    ''' the pane since the last ClearPlot, not just the latest call.
    ''' </summary>
    Private Sub MergeRange(ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
        If afScaleMinValue Is Nothing OrElse afScaleMinValue.Length = 0 Then afScaleMinValue = New Single() {Single.MaxValue}
        If afScaleMaxValue Is Nothing OrElse afScaleMaxValue.Length = 0 Then afScaleMaxValue = New Single() {Single.MinValue}
        ' An empty pane range, where nothing has been drawn yet, leaves the arrays unchanged.
        If mfPaneMin <= mfPaneMax Then
            afScaleMinValue(0) = Math.Min(afScaleMinValue(0), mfPaneMin)
            afScaleMaxValue(0) = Math.Max(afScaleMaxValue(0), mfPaneMax)
        End If
    End Sub

    Private Sub DrawLine(ByVal nZone As enuPCDChartZone, ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle)
        ' The line is dropped if either end lies outside the bar data.
        If lStartRecord < 0 OrElse lEndRecord < 0 OrElse lStartRecord >= moDP.NumRec OrElse lEndRecord >= moDP.NumRec Then Exit Sub
        BeginDraw(nZone, nLineStyle)
        ' Flag 0 draws a plain segment; PlotPriceEngulfRect passes RectFrame to draw a frame
        ' instead.
        moPicture.Line(0, RecordX(lStartRecord), fStartValue, RecordX(lEndRecord), fEndValue, lLineColor)
        TakeValue(nZone, fStartValue)
        TakeValue(nZone, fEndValue)
        ' Only the two end points are stored for hit testing.
        mcolLines.Add(New PointF() {New PointF(RecordX(lStartRecord), fStartValue), New PointF(RecordX(lEndRecord), fEndValue)})
        moPicture.LineStyle = enuLineStyle.enuLineStyleSolid
    End Sub

    Private Sub DrawText(ByVal nZone As enuPCDChartZone, ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal oColor As Object, ByVal oFont As Object)
        ' Text on a record outside the bar data is dropped.
        If lRecord < 0 OrElse lRecord >= moDP.NumRec Then Exit Sub
        BeginDraw(nZone, enuLineStyle.enuLineStyleSolid)
        ' The text is anchored at the record's x and the value, top-left aligned. A missing colour
        ' falls back to LineColor, boxed to match the Object parameter.
        moPicture.Text(sText, RecordX(lRecord), fValue, 0, 0, If(oColor, CObj(LineColor)), oFont, enuTextFormat.enuTextFormatLeftTop)
        TakeValue(nZone, fValue)
    End Sub

    ''' <summary>
    ''' Each row of afX holds record numbers stored as Single, and CInt rounds them. Each line goes
    ''' through DrawValues on its own, so zero values are gaps and a line needs two usable points.
    ''' Example: row 0 with x {10, 11, 12} and y {1.5, 0, 2} joins records 10 and 12.
    ''' </summary>
    Private Sub DrawMultiPolyLine(ByVal nZone As enuPCDChartZone, ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anNumPoints() As Integer, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle)
        For nLine As Integer = 0 To nNumLines - 1
            Dim nPoints As Integer = anNumPoints(nLine)
            Dim anRecords(nPoints - 1) As Integer
            Dim afValues(nPoints - 1) As Single
            For i As Integer = 0 To nPoints - 1
                anRecords(i) = CInt(afX(nLine, i))
                afValues(i) = afY(nLine, i)
            Next
            DrawValues(nZone, anRecords, afValues, 0, nPoints - 1, alLineColor(nLine), anLineStyle(nLine))
        Next
    End Sub

    Private Sub DrawSignals(ByVal nZone As enuPCDChartZone, ByVal oSignals As IOTSignals)
        If oSignals Is Nothing Then Exit Sub
        ' GetNextTradeEx reports one trade per call: its entry and exit records, the next entry to
        ' look from, the entry value and whether it is long.
        Dim lEntryRec, lExitRec, nNextEntryRec, nLastExitRec As Integer
        Dim fEntryValue As Single
        Dim bLong As Boolean
        Dim lStart As Integer = 0
        Do While lStart < moDP.NumRec AndAlso oSignals.GetNextTradeEx(lStart, lEntryRec, lExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
            ' The entry arrow points the trade's way, and its fill colour depends on whether the
            ' trade is long.
            DrawArrow(nZone, lEntryRec, fEntryValue, bLong, CInt(IIf(bLong, &HC000&, &HFF&)))
            ' An exit arrow is drawn only when the exit comes after the entry and lies within the
            ' bar data. It sits at that bar's close, points the other way and is filled with 0.
            If lExitRec > lEntryRec AndAlso lExitRec < moDP.NumRec Then DrawArrow(nZone, lExitRec, moDP.Close(lExitRec), Not bLong, &H0)
            ' Stops the walk when the next entry does not move forward; otherwise the loop would
            ' ask for the same trade again and never end.
            If nNextEntryRec <= lStart Then Exit Do
            lStart = nNextEntryRec
        Loop
    End Sub

    Private Sub DrawArrow(ByVal nZone As enuPCDChartZone, ByVal nRecord As Integer, ByVal fValue As Single, ByVal bArrowUp As Boolean, ByVal nFillColor As Integer)
        If nRecord < 0 OrElse nRecord >= moDP.NumRec Then Exit Sub
        Dim fPixelX, fPixelY As Single
        ' Asks the chart how many user units one pixel spans, so the arrow keeps the same size on
        ' screen at any zoom.
        If moChart IsNot Nothing Then moChart.CalculatePixelInUserScale(CType(AreaOf(nZone), CChart.enuChartArea), fPixelX, fPixelY)
        ' Fallback sizes when there is no chart or it gave zero. For a value of 100, fPixelY
        ' becomes 100 * 0.002 + 0.001 = 0.201, so the arrow's base sits about 2.01 from the value.
        If fPixelX = 0 Then fPixelX = 0.05F
        If fPixelY = 0 Then fPixelY = Math.Abs(fValue) * 0.002F + 0.001F
        Dim fX As Single = RecordX(nRecord)
        ' For an up arrow the tip is 3 pixels below the value and the base 10 pixels below, so the
        ' triangle points up at the value from under it; a down arrow is mirrored above.
        Dim fTip As Single = fValue + CSng(IIf(bArrowUp, -3, 3)) * fPixelY
        Dim fBase As Single = fValue + CSng(IIf(bArrowUp, -10, 10)) * fPixelY
        BeginDraw(nZone, enuLineStyle.enuLineStyleSolid)
        ' The triangle is 8 pixels wide at its base, centred on the record.
        moPicture.Triangle(fX - 4 * fPixelX, fBase, fX, fTip, fX + 4 * fPixelX, fBase, nFillColor, nFillColor)
        ' Only the value itself widens the pane range, not the arrow's tip or base.
        TakeValue(nZone, fValue)
    End Sub

    ''' <summary>
    ''' Sets the pane's value scale from its range (opened by a twentieth on each side) and labels
    ''' its top, middle and bottom on the scale column.
    ''' </summary>
    Private Sub ScalePane(ByVal fMin As Single, ByVal fMax As Single, ByVal lScaleColor As Integer, ByVal afTicks() As Single, ByVal asText() As String)
        ' Nothing happens without a chart or with an empty range, such as when nothing was drawn
        ' and MergeRange left its starting values.
        If moChart Is Nothing OrElse fMin > fMax Then Exit Sub
        ' A flat range is opened by 1 on each side. For example, values that are all 50 give 49 to
        ' 51 before padding.
        If fMin = fMax Then
            fMin -= 1
            fMax += 1
        End If
        ' The padding keeps lines off the pane's edges. For example, a range of 0 to 100 gives a
        ' padding of 5 and a scale from -5 to 105.
        Dim fPad As Single = (fMax - fMin) / 20
        Dim nArea As Integer = AreaOf(mnPlotArea)
        moChart.SetPaneScale(CType(nArea, CChart.enuChartArea), fMin - fPad, fMax + fPad)
        ' The buffer takes the pane's new scale.
        moPicture.EnableBuffer(mnBuffer, True, nArea)

        ' The default ticks are the top, middle and bottom of the range without padding. No label
        ' texts go with them, even if the caller passed some.
        If afTicks Is Nothing Then
            afTicks = New Single() {fMax, (fMin + fMax) / 2, fMin}
            asText = Nothing
        End If
        ' The labels are drawn into the scale buffer, which sits in front of the lines.
        moChart.DrawPaneScale(CType(nArea, CChart.enuChartArea), mnScaleBuffer, afTicks, asText, lScaleColor)
    End Sub

#End Region

#Region "Price plots"

    ''' <summary>
    ''' Both PlotPriceSignals overloads draw the trades' arrows in the price area. This one serves
    ''' the base class and the next one serves the interface.
    ''' </summary>
    Public Overrides Sub PlotPriceSignals(ByVal oSignals As CSignalsBase)
        DrawSignals(enuPCDChartZone.enuChartZonePricePlot, oSignals)
    End Sub

    Private Overloads Sub PlotPriceSignals(ByVal oSignals As IOTSignals) Implements IOTSystemPlotEx.PlotPriceSignals
        DrawSignals(enuPCDChartZone.enuChartZonePricePlot, oSignals)
    End Sub

    Public Overrides Sub PlotPriceLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceLine
        DrawLine(enuPCDChartZone.enuChartZonePricePlot, lStartRecord, fStartValue, lEndRecord, fEndValue, lLineColor, nLineStyle)
    End Sub

    ''' <summary>
    ''' Each value's index in the array is its record number.
    ''' </summary>
    Private Sub PlotPriceIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceIndicator
        DrawValues(enuPCDChartZone.enuChartZonePricePlot, Nothing, afValues, lStartRecord, lEndRecord, lLineColor, nLineStyle)
    End Sub

    ''' <summary>
    ''' anRecords pairs each of the first nNumValues values with its record.
    ''' </summary>
    Private Sub PlotPricePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotPricePolyLine
        DrawValues(enuPCDChartZone.enuChartZonePricePlot, anRecords, afValues, 0, nNumValues - 1, lLineColor, nLineStyle)
    End Sub

    Private Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlotEx.PlotPriceText
        DrawText(enuPCDChartZone.enuChartZonePricePlot, lRecord, fValue, sText, oColor, ofont)
    End Sub

    Private Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String) Implements IOTSystemPlotEx.PlotPriceText
        DrawText(enuPCDChartZone.enuChartZonePricePlot, lRecord, fValue, sText, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The lines are drawn from the points, counts, colours and styles of each line.
    ''' </summary>
    Private Sub PlotPriceMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short) Implements IOTSystemPlotEx.PlotPriceMultiPolyLine
        DrawMultiPolyLine(enuPCDChartZone.enuChartZonePricePlot, afX, afY, anNumPoints, nNumLines, alLineColor, anLineStyle)
    End Sub

    ''' <summary>
    ''' A vertical line at one record, from the low value up to the high value.
    ''' </summary>
    Public Overrides Sub PlotPriceVerticalMarker(ByVal lRecords As Integer, ByVal fHigh As Single, ByVal fLow As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceVerticalMarker
        DrawLine(enuPCDChartZone.enuChartZonePricePlot, lRecords, fLow, lRecords, fHigh, lLineColor, nLineStyle)
    End Sub

    ''' <summary>
    ''' The radius is in TBO units across and in value units up, so the ellipse is round on screen
    ''' only when those two scales match. The chart's pixel sizes are passed to the picture with it.
    ''' </summary>
    Private Sub PlotPriceEllipse(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal fRadius As Single, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceEllipse
        If nX1 < 0 OrElse nX1 >= moDP.NumRec Then Exit Sub
        Dim fPixelX, fPixelY As Single
        Dim nCount As Integer
        If moChart IsNot Nothing Then moChart.CalculatePixelInUserScale(CChart.enuChartArea.enuChartAreaPrice, fPixelX, fPixelY)
        BeginDraw(enuPCDChartZone.enuChartZonePricePlot, nLineStyle)
        moPicture.Ellipse(RecordX(nX1) - fRadius, fY1 + fRadius, RecordX(nX1) + fRadius, fY1 - fRadius, nLineColor, -1, fPixelX, fPixelY, nCount)
        moPicture.LineStyle = enuLineStyle.enuLineStyleSolid
    End Sub

    Private Sub PlotPriceArrow(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal bArrowUp As Boolean, ByVal nFillColor As Integer) Implements IOTSystemPlotEx.PlotPriceArrow
        DrawArrow(enuPCDChartZone.enuChartZonePricePlot, nX1, fY1, bArrowUp, nFillColor)
    End Sub

    Private Sub PlotPriceLineEx(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal nStartBarPos As enuBarPos, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal nEndBarPos As enuBarPos, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceLineEx
        DrawLine(enuPCDChartZone.enuChartZonePricePlot, lStartRecord, fStartValue, lEndRecord, fEndValue, lLineColor, nLineStyle)
    End Sub

    ''' <summary>
    ''' The frame is widened by half a TBO on each side so it encloses the first and last bars
    ''' rather than cutting through their centres. Reversed or out-of-range records draw nothing.
    ''' </summary>
    Public Overrides Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlotEx.PlotPriceEngulfRect
        If lStartRec < 0 OrElse lEndRec >= moDP.NumRec OrElse lStartRec > lEndRec Then Exit Sub
        BeginDraw(enuPCDChartZone.enuChartZonePricePlot, nLineStyle)
        moPicture.Line(enuLineFlags.RectFrame, RecordX(lStartRec) - 0.5F, fLowValue, RecordX(lEndRec) + 0.5F, fHighValue, lLineColor)
        moPicture.LineStyle = enuLineStyle.enuLineStyleSolid
    End Sub

#End Region

#Region "Volume plots"

    ''' <summary>
    ''' The volume methods draw the same shapes as their price counterparts, in the volume area's
    ''' scale, and leave the pane range untouched.
    ''' </summary>
    Private Sub PlotVolumeSignals(ByVal oSignal As IOTSignals) Implements IOTSystemPlotEx.PlotVolumeSignals
        DrawSignals(enuPCDChartZone.enuChartZoneVolumePlot, oSignal)
    End Sub

    Private Sub PlotVolumeLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotVolumeLine
        DrawLine(enuPCDChartZone.enuChartZoneVolumePlot, lStartRecord, fStartValue, lEndRecord, fEndValue, lLineColor, nLineStyle)
    End Sub

    Private Sub PlotVolumeIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotVolumeIndicator
        DrawValues(enuPCDChartZone.enuChartZoneVolumePlot, Nothing, afValues, lStartRecord, lEndRecord, lLineColor, nLineStyle)
    End Sub

    Private Sub PlotVolumePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short) Implements IOTSystemPlotEx.PlotVolumePolyLine
        DrawValues(enuPCDChartZone.enuChartZoneVolumePlot, anRecords, afValues, 0, nNumValues - 1, lLineColor, nLineStyle)
    End Sub

    Private Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlotEx.PlotVolumeText
        DrawText(enuPCDChartZone.enuChartZoneVolumePlot, lRecord, fValue, sText, oColor, ofont)
    End Sub

    Private Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String) Implements IOTSystemPlotEx.PlotVolumeText
        DrawText(enuPCDChartZone.enuChartZoneVolumePlot, lRecord, fValue, sText, Nothing, Nothing)
    End Sub

#End Region

#Region "Full (pane) plots"

    ''' <summary>
    ''' Each Full* method draws into the plot's area and then writes the pane's accumulated range
    ''' into the caller's arrays. A caller can pass the same arrays through a series of calls and
    ''' finish with PlotFullScaleAuto or PlotFullScaleCustom.
    ''' </summary>
    Private Sub PlotFullSignals(ByVal oSignal As IOTSignals, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullSignals
        DrawSignals(mnPlotArea, oSignal)
        MergeRange(afScaleMinValue, afScaleMaxValue)
    End Sub

    Private Sub PlotFullLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullLine
        DrawLine(mnPlotArea, lStartRecord, fStartValue, lEndRecord, fEndValue, lLineColor, nLineStyle)
        MergeRange(afScaleMinValue, afScaleMaxValue)
    End Sub

    Private Sub PlotFullIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullIndicator
        DrawValues(mnPlotArea, Nothing, afValues, lStartRecord, lEndRecord, lLineColor, nLineStyle)
        MergeRange(afScaleMinValue, afScaleMaxValue)
    End Sub

    Private Sub PlotFullPolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullPolyLine
        DrawValues(mnPlotArea, anRecords, afValues, 0, nNumValues - 1, lLineColor, nLineStyle)
        MergeRange(afScaleMinValue, afScaleMaxValue)
    End Sub

    Private Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlotEx.PlotFullText
        DrawText(mnPlotArea, lRecord, fValue, sText, oColor, ofont)
        MergeRange(afScaleMinValue, afScaleMaxValue)
    End Sub

    Private Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullText
        DrawText(mnPlotArea, lRecord, fValue, sText, Nothing, Nothing)
        MergeRange(afScaleMinValue, afScaleMaxValue)
    End Sub

    ''' <summary>
    ''' Bars from fLevel to each value.
    ''' </summary>
    Private Sub PlotFullHistogram(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullHistogram
        ' Draws one vertical line per record from fLevel to its value. The loop is clipped to the
        ' values and the bar data: for example, start -5, end 1000, 300 values and 250 records
        ' draw records 0 to 249. Unlike DrawValues, zero values are drawn, and these lines are not
        ' stored for hit testing.
        BeginDraw(mnPlotArea, nLineStyle)
        For nRec As Integer = Math.Max(0, lStartRecord) To Math.Min(lEndRecord, Math.Min(afValues.Length, moDP.NumRec) - 1)
            moPicture.Line(0, RecordX(nRec), fLevel, RecordX(nRec), afValues(nRec), lLineColor)
            TakeValue(mnPlotArea, afValues(nRec))
        Next
        ' The level widens the range too, so the bars' common base stays inside the pane.
        TakeValue(mnPlotArea, fLevel)
        moPicture.LineStyle = enuLineStyle.enuLineStyleSolid
        MergeRange(afScaleMinValue, afScaleMaxValue)
    End Sub

    ''' <summary>
    ''' Scales the pane to everything drawn in it, using the chart's text colour and the default
    ''' top, middle and bottom ticks.
    ''' </summary>
    Private Sub PlotFullScaleAuto(ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullScaleAuto
        MergeRange(afScaleMinValue, afScaleMaxValue)
        ScalePane(afScaleMinValue(0), afScaleMaxValue(0), moPicture.Palette(enuPCDPalette.enuPCDPColorChartText), Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Copies the first nNumTicks values as ticks and widens the range so every tick is in view.
    ''' With bDefaultLabels the caller's texts are dropped. With nNumTicks of 0 the tick array is
    ''' empty rather than Nothing, so no default ticks are used.
    ''' </summary>
    Private Sub PlotFullScaleCustom(ByVal nNumTicks As Short, ByRef afValues() As Single, ByRef asText() As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal bDefaultLabels As Boolean, ByVal lScaleColor As Integer) Implements IOTSystemPlotEx.PlotFullScaleCustom
        MergeRange(afScaleMinValue, afScaleMaxValue)
        Dim afTicks(nNumTicks - 1) As Single
        Array.Copy(afValues, afTicks, nNumTicks)
        For Each fTick As Single In afTicks
            afScaleMinValue(0) = Math.Min(afScaleMinValue(0), fTick)
            afScaleMaxValue(0) = Math.Max(afScaleMaxValue(0), fTick)
        Next
        ScalePane(afScaleMinValue(0), afScaleMaxValue(0), lScaleColor, afTicks, CType(IIf(bDefaultLabels, Nothing, asText), String()))
    End Sub

    Private Sub PlotFullMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlotEx.PlotFullMultiPolyLine
        DrawMultiPolyLine(mnPlotArea, afX, afY, anNumPoints, nNumLines, alLineColor, anLineStyle)
        MergeRange(afScaleMinValue, afScaleMaxValue)
    End Sub

#End Region

#Region "Mouse and graphs"

    ''' <summary>
    ''' True when the device point lies within four pixels of a line the plot drew.
    ''' </summary>
    Private Function MouseHandled(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean Implements IOTSystemPlotEx.MouseHandled
        ' Converting user coordinates to device pixels needs the chart, so without one nothing is
        ' hit.
        If moChart Is Nothing Then Return False
        Dim nArea As CChart.enuChartArea = CType(AreaOf(mnPlotArea), CChart.enuChartArea)
        ' Only the stored vertices are tested, not the points between them. A line from record 0
        ' to record 100 is therefore found only near its two ends.
        For Each aoLine As PointF() In mcolLines
            For Each oPoint As PointF In aoLine
                Dim fDevX, fDevY As Single
                moChart.ConvertCoordinates(nArea, True, oPoint.X, oPoint.Y, fDevX, fDevY)
                ' A hit is a point within a 4-pixel square around the mouse, tested on each axis
                ' separately.
                If Math.Abs(fDevX - fX) <= 4 AndAlso Math.Abs(fDevY - fY) <= 4 Then Return True
            Next
        Next
        Return False
    End Function

    Private Function ContainsGraph(ByVal oFindGraph As IOTGraph) As Boolean Implements IOTSystemPlotEx.ContainsGraph
        Return mcolGraphs.Contains(oFindGraph)
    End Function

    ''' <summary>
    ''' A graph the plottable draws with the plot (it joins the chart in the zone given).
    ''' </summary>
    Private Sub AddGraph(ByVal oGraphToAdd As IOTGraph, ByVal nZone As enuPCDChartZone) Implements IOTSystemPlotEx.AddGraph
        ' The graph is kept here as well as in the manager, so ContainsGraph and GetGraph can find
        ' it and Terminate can delete it.
        mcolGraphs.Add(oGraphToAdd)
        moManager.AddGraph(oGraphToAdd, nZone)
    End Sub

    Private Function NumGraphs() As Integer Implements IOTSystemPlotEx.NumGraphs
        Return mcolGraphs.Count
    End Function

    Private Function GetGraph(ByVal lIndex As Integer) As IOTGraph Implements IOTSystemPlotEx.GetGraph
        ' Index into the graphs in the order they were added; an index outside 0 to NumGraphs - 1
        ' raises from the List.
        Return mcolGraphs(lIndex)
    End Function

#End Region

End Class
