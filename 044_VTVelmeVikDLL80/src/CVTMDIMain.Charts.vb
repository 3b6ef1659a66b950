''' <summary>
''' The chart window's chart on the charted symbol: its bars come from the data server (020
''' CRTData, loaded from the program's data files and moved by the data feed's trades), in the
''' main time frame (daily while none is set); the chart is the data's listener, and the render
''' timer draws a chart window again when its chart has something new. The chart's own menu (a right
''' click) draws trend lines, Fibonacci retracements, the rule of eighths, texts and signals (003
''' VTGraphs80), sets alerts (037's alert manager), adds indicators to its template, works its
''' templates, panes and colour charts, prints the chart and deletes graphs; the graphs drawn on a
''' symbol's chart are kept in the profile (section ChartGraphs, by symbol) and come back with its
''' chart. View > Reset View shows the last bars again.
''' </summary>
Partial Public Class CVTMDIMain

    Private Const INI_SECT_CHART_GRAPHS As String = "ChartGraphs"
    Private Const DEFAULT_CHART_BARS As Integer = 150

    ''' <summary>
    ''' The symbol data each chart window shows, by window id.
    ''' </summary>
    Private ReadOnly moChartData As New Dictionary(Of Short, VTProcess80.CRTData)
    ''' <summary>
    ''' The chart menu last shown (CChart.CreateChartMenus).
    ''' </summary>
    Private moChartMenu As Object
    ''' <summary>
    ''' The alert line that the next drag places (Draw ... with Alert), until it is placed.
    ''' </summary>
    Private moPlacedAlertLine As IOTGraph

    ''' <summary>
    ''' The time frame the charts show: the main one once set, else daily bars.
    ''' </summary>
    Private Shared Sub ChartPeriod(ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short)
        nPeriodicity = goGlobals.MainPeriodicity
        nCompression = goGlobals.MainCompression
        If nCompression < 1 Then
            nPeriodicity = enuPeriodicity.Daily
            nCompression = 1
        End If
    End Sub

    ''' <summary>
    ''' The chart window's chart shows the charted symbol of the open profile (once): its data (loaded
    ''' and, while the feed is connected, opened on it), the graphs kept for it and, while View >
    ''' Patterns Feature is ticked, its patterns.
    ''' </summary>
    Private Sub ShowChartSymbol(ByVal nWindowID As Short)
        Dim oView As CChartView = Nothing
        If Not moChartViews.TryGetValue(nWindowID, oView) Then Exit Sub
        If moChartData.ContainsKey(nWindowID) AndAlso String.Equals(moChartData(nWindowID).Symbol, msChartSymbol, StringComparison.OrdinalIgnoreCase) Then Exit Sub
        ReleaseChartData(nWindowID)
        Dim oRow As Dictionary(Of String, Object) = FocusListRow(msChartSymbol, "")
        If oRow Is Nothing Then Exit Sub

        Dim nPeriodicity As enuPeriodicity, nCompression As Short
        ChartPeriod(nPeriodicity, nCompression)
        Dim oData As VTProcess80.CRTData = VTProcess80.modMain.goDataServer.GetReference(CStr(oRow("Symbol")), CStr(oRow("Country")), CStr(oRow("ExchangeName")), CType(CInt(oRow("Type")), enuSymbolType), CType(oView.Chart, IOTDataNotify))
        oData.AddPCToLoad(CProfile.GetPeriod(nPeriodicity, nCompression))
        oData.LoadData("", 0)
        If VTProcess80.modMain.goDataServer.RTManager IsNot Nothing Then oData.StartRT(True)
        moChartData(nWindowID) = oData
        oView.Chart.RTData = oData
        CType(oView.Chart, IOTGraph).DataObject = oData.DP(nPeriodicity, nCompression)
        ' The template's plots again, on these bars (an indicator within the prices goes over them).
        oView.Chart.Template = oView.Chart.Template
        LoadChartGraphs(oView)
        ShowChartPatterns(nWindowID)
        oView.Window.Invalidate()
    End Sub

    ''' <summary>
    ''' The chart lets go of its symbol: its graphs are kept in the profile, its data freed.
    ''' </summary>
    Private Sub ReleaseChartData(ByVal nWindowID As Short)
        Dim oData As VTProcess80.CRTData = Nothing
        If Not moChartData.TryGetValue(nWindowID, oData) Then Exit Sub
        Dim oView As CChartView = moChartViews(nWindowID)
        SaveChartGraphs(oView, oData.Symbol)
        CType(oView.Chart, IOTGraphManager).DeleteGraph(Nothing)
        oView.Chart.RTData = Nothing
        CType(oView.Chart, IOTGraph).DataObject = Nothing
        moChartData.Remove(nWindowID)
        VTProcess80.modMain.goDataServer.FreeReference(oData, CType(oView.Chart, IOTDataNotify))
    End Sub

    ''' <summary>
    ''' The chart's graphs (IOTGraphNotify.GraphData) as the profile keeps them for the symbol.
    ''' </summary>
    Private Sub SaveChartGraphs(ByVal oView As CChartView, ByVal sSymbol As String)
        If goProfileIni Is Nothing Then Exit Sub
        goProfileIni.SaveData(INI_SECT_CHART_GRAPHS, sSymbol, Convert.ToBase64String(CType(oView.Chart, IOTGraphNotify).GraphData()))
    End Sub

    ''' <summary>
    ''' The graphs kept for the chart's symbol go on its chart again: for each its type, the length
    ''' of its settings and the settings. The graphs the chart draws are those of 003 (NewChartGraph).
    ''' </summary>
    Private Sub LoadChartGraphs(ByVal oView As CChartView)
        Dim sGraphs As String = goProfileIni.LoadData(INI_SECT_CHART_GRAPHS, CStr(oView.Chart.Name), "")
        If sGraphs.Length = 0 Then Exit Sub
        Using oReader As New IO.BinaryReader(New IO.MemoryStream(Convert.FromBase64String(sGraphs)))
            Do While oReader.BaseStream.Position < oReader.BaseStream.Length
                Dim nType As enuGraphType = CType(oReader.ReadInt32(), enuGraphType)
                Dim abSettings() As Byte = oReader.ReadBytes(oReader.ReadInt32())
                Dim oLine As VTGraphs80.CDrawTrendline = NewChartGraph(nType)
                If oLine Is Nothing Then
                    Log("[Info] A graph of type {0} kept for {1} is not one the chart draws", nType, oView.Chart.Name)
                Else
                    CType(oView.Chart, IOTGraphManager).AddGraph(oLine, enuPCDChartZone.enuChartZonePrices)
                    CType(oLine, IOTGraph).SetSettings(abSettings)
                End If
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' The drawing of 003 that draws a graph of the type: trend lines (alert lines too), Fibonacci
    ''' retracements, the rule of eighths, texts and signals; Nothing for another type.
    ''' </summary>
    Private Shared Function NewChartGraph(ByVal nType As enuGraphType) As VTGraphs80.CDrawTrendline
        Select Case nType
            Case enuGraphType.enuGraphTypeLine, enuGraphType.enuGraphTypeSegment, enuGraphType.enuGraphTypeRay, enuGraphType.enuGraphTypeSupport,
                 enuGraphType.GRAPHTYPE_ALERT_TRENDLINE, enuGraphType.GRAPHTYPE_ALERT_LINE, enuGraphType.GRAPHTYPE_ALERT_SEGMENT, enuGraphType.GRAPHTYPE_ALERT_RAY
                Return New VTGraphs80.CDrawTrendline
            Case enuGraphType.enuGraphTypeFibonacciRetracement
                Return New VTGraphs80.CDrawFibonacci
            Case enuGraphType.enuGraphTypeEights, enuGraphType.GRAPHTYPE_ALERT_EIGHTS
                Return New VTGraphs80.CDrawEights
            Case enuGraphType.enuGraphTypeText
                Return New VTGraphs80.CDrawText
            Case enuGraphType.enuGraphTypeSignal
                Return New VTGraphs80.CDrawSignal
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The render timer: a chart window whose chart has something new (a trade, new bars, a graph
    ''' placed) is drawn again.
    ''' </summary>
    Private Sub RenderDirtyCharts()
        For Each oView As CChartView In moChartViews.Values
            If CType(oView.Chart, IOTGraph).Dirty Then oView.Window.Invalidate()
        Next
    End Sub

    ''' <summary>
    ''' A right click on a chart shows its menu (CChart.CreateChartMenus) at the mouse.
    ''' </summary>
    Private Sub ShowChartMenu(ByVal nWindowID As Short, ByVal fX As Single, ByVal fY As Single)
        Dim oView As CChartView = Nothing
        If Not moChartViews.TryGetValue(nWindowID, oView) Then Exit Sub
        Dim oMenu As Object = CreateObject("VTCore80.CContextMenu")
        oView.Chart.CreateChartMenus(oMenu)
        Dim oEvent As Reflection.EventInfo = oMenu.GetType().GetEvent("ItemClick")
        oEvent.AddEventHandler(oMenu, [Delegate].CreateDelegate(oEvent.EventHandlerType, New CChartMenuSink With {.Core = Me, .WindowID = nWindowID}, "ItemClick"))
        moChartMenu = oMenu
        oMenu.Show(oView.Window, New Point(CInt(fX), CInt(fY)))
    End Sub

    ''' <summary>
    ''' The chart menu's clicks (its ItemClick event, joined late as the chart core is) go to the
    ''' command of its chart window.
    ''' </summary>
    Private Class CChartMenuSink
        Public Core As CVTMDIMain
        Public WindowID As Short

        Public Sub ItemClick(ByVal sKey As String)
            Core.ChartMenuCommand(WindowID, sKey)
        End Sub
    End Class

    ''' <summary>
    ''' A command of the chart menu: a trend line, Fibonacci retracement, rule of eighths (placed by
    ''' the next drag on the chart), text or signal (placed by the next click) to draw, alerts, the
    ''' selected graph's properties, an indicator, system or measurement added to the chart's
    ''' template, a template applied, saved as a new one or managed (the chart options over the
    ''' templates), the colour charts, the panes, the chart printed, the selected graph or all
    ''' graphs deleted, the data reloaded.
    ''' </summary>
    Private Sub ChartMenuCommand(ByVal nWindowID As Short, ByVal sKey As String)
        Dim oView As CChartView = Nothing
        If Not moChartViews.TryGetValue(nWindowID, oView) Then Exit Sub
        Dim asKey() As String = sKey.Split("|"c)
        Dim oGraphs As IOTGraphManager = CType(oView.Chart, IOTGraphManager)

        Select Case asKey(0)
            Case "mnuSegment", "mnuRay", "mnuLine", "mnuSupport"
                Dim oLine As New VTGraphs80.CDrawTrendline
                oLine.LineType = CType(Array.IndexOf(New String() {"mnuLine", "mnuSegment", "mnuRay", "mnuSupport"}, asKey(0)) + enuGraphType.enuGraphTypeLine, enuGraphType)
                oGraphs.AddGraph(oLine, enuPCDChartZone.enuChartZonePrices)
            Case "mnuFibonacciRetracement", "mnuEights"
                oGraphs.AddGraph(NewChartGraph(If(asKey(0) = "mnuEights", enuGraphType.enuGraphTypeEights, enuGraphType.enuGraphTypeFibonacciRetracement)), enuPCDChartZone.enuChartZonePrices)
            Case "mnuTextLabel"
                Dim sText As String = InputBox(TL("Text:"), TL("Add Text"), "")
                If sText.Length > 0 Then oGraphs.AddGraph(New VTGraphs80.CDrawText With {.Text = sText}, enuPCDChartZone.enuChartZonePrices)
            Case "mnuLongSignal", "mnuShortSignal", "mnuReinforcingLongSignal", "mnuReinforcingShortSignal"
                Dim anSignals() As enuSignals = {enuSignals.enuSignalsLong, enuSignals.enuSignalsShort, enuSignals.enuSignalsReinforcingLong, enuSignals.enuSignalsReinforcingShort}
                oGraphs.AddGraph(New VTGraphs80.CDrawSignal With {.Signal = anSignals(Array.IndexOf(New String() {"mnuLongSignal", "mnuShortSignal", "mnuReinforcingLongSignal", "mnuReinforcingShortSignal"}, asKey(0)))}, enuPCDChartZone.enuChartZonePrices)
            Case "mnuGraphProperties"
                If oGraphs.SelectedGraph IsNot Nothing Then oGraphs.SelectedGraph.DoSettings(oView.Window)
            Case "mnuAlert", "mnuSupportAlert", "mnuEightsAlert"
                ' Its alert is set once it is placed (FormMouseUp).
                Dim nType As enuGraphType = If(asKey(0) = "mnuAlert", enuGraphType.GRAPHTYPE_ALERT_TRENDLINE, If(asKey(0) = "mnuSupportAlert", enuGraphType.GRAPHTYPE_ALERT_LINE, enuGraphType.GRAPHTYPE_ALERT_EIGHTS))
                Dim oLine As VTGraphs80.CDrawTrendline = NewChartGraph(nType)
                oLine.LineType = nType
                oGraphs.AddGraph(oLine, enuPCDChartZone.enuChartZonePrices)
                moPlacedAlertLine = oLine
            Case "mnuAddAlert"
                AddChartPriceAlert(nWindowID)
            Case "mnuSetAsAlertLine"
                Dim oGraph As IOTGraph = oGraphs.SelectedGraph
                If oGraph Is Nothing Then Exit Select
                If CBool(oGraph.GetProperties(enuTrendlineProp.enuLinePropAlertEnabled)) Then
                    ProgramAlertManager.RemoveAlert(CInt(oGraph.GetProperties(enuTrendlineProp.enuLinePropAlert)))
                    oGraph.SetProperties(enuTrendlineProp.enuLinePropAlert, 0)
                Else
                    SetChartLineAlert(nWindowID, oGraph)
                End If
            Case "mnuAddIndicator", "mnuAddSystem", "mnuAddMeasurement"
                Dim oTemplate As Object = oView.Chart.Template
                oTemplate.AddPlot(asKey(1), If(asKey(0) = "mnuAddIndicator", enuPlotType.enuPlotTypeIndicator, If(asKey(0) = "mnuAddSystem", enuPlotType.enuPlotTypeSystem, enuPlotType.enuPlotTypeMeasurement)))
                oTemplate.Save()
                oTemplate.Refresh()
            Case "mnuTemplateApply"
                oView.Chart.Template = CreateObject("VTCore80.CChartTemplateMgr").GetTemplateEx(asKey(1), False)
            Case "mnuTemplateSaveAs"
                Dim sName As String = InputBox(TL("Name of the new template:"), TL("Save Template As"), CStr(oView.Chart.Template.Name)).Trim()
                If sName.Length = 0 Then Exit Select
                oView.Chart.Template = CreateObject("VTCore80.CChartTemplateMgr").SaveTemplateAs(oView.Chart.Template, sName)
                Log("Chart template {0} saved", sName)
            Case "mnuTemplateManage"
                CreateObject("VTCore80.CChartTemplateMgr").EditChartOptions(CStr(oView.Chart.Template.Name), oView.Window)
            Case "mnuColorChart"
                oView.Chart.EditColorCharts(oView.Window)
            Case "mnuPaneInsert"
                oView.Chart.InsertPane()
            Case "mnuPaneRemove"
                oView.Chart.RemovePane()
            Case "mnuPaneSizeEqual"
                oView.Chart.SizePanesEqual()
            Case "mnuPrint"
                PrintChart(oView)
            Case "mnuDeleteGraph"
                CType(oView.Chart, IOTGraph).Delete(0, 0, 0, 0, 0, 0)
            Case "mnuDeleteAllAnnotations"
                oGraphs.DeleteGraph(Nothing)
            Case "mnuReloadData"
                If moChartData.ContainsKey(nWindowID) Then moChartData(nWindowID).ReloadData(False, False)
            Case Else
                Log("[Info] Chart menu {0}: not joined", sKey)
        End Select
        oView.Window.Invalidate()
    End Sub

    ''' <summary>
    ''' Print: the chart as the window shows it, on a page of the default printer; on a machine
    ''' without a printer into a file as a print-to-file port would (the temp folder's Charts, an
    ''' image named for the symbol).
    ''' </summary>
    Private Sub PrintChart(ByVal oView As CChartView)
        Using oImage As Bitmap = ChartViewImage(oView)
            If Printing.PrinterSettings.InstalledPrinters.Count > 0 Then
                Using oDocument As New Printing.PrintDocument With {.DocumentName = CStr(oView.Chart.Name)}
                    AddHandler oDocument.PrintPage, Sub(sender As Object, e As Printing.PrintPageEventArgs) e.Graphics.DrawImage(oImage, e.MarginBounds.Location)
                    oDocument.Print()
                End Using
                Log("Chart {0} printed", oView.Chart.Name)
            Else
                Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "Charts", CStr(oView.Chart.Name) & ".png")
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sFile))
                oImage.Save(sFile, Imaging.ImageFormat.Png)
                Log("Chart {0} printed to {1}", oView.Chart.Name, sFile)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Add Alert: a price alert (037's alert manager) at the price where the chart was clicked,
    ''' drawn as its alert line across the bars.
    ''' </summary>
    Private Sub AddChartPriceAlert(ByVal nWindowID As Short)
        Dim oView As CChartView = moChartViews(nWindowID)
        Dim oDP As IOTDP = CType(oView.Chart, IOTGraph).DataObject
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub
        Dim oPicture As IOTPicture = CType(oView.Chart, IOTPicture)
        Dim fTBO, fPrice As Single
        oPicture.PointDevToUser(mfMouseDownX, mfMouseDownY, fTBO, fPrice, False, oPicture.GetScale(enuPCDChartZone.enuChartZonePrices))
        Dim oLine As New VTGraphs80.CDrawTrendline With {.LineType = enuGraphType.GRAPHTYPE_ALERT_LINE}
        oLine.SetPoints(oDP.TBO(0), fPrice, oDP.TBO(oDP.NumRec - 1), fPrice)
        CType(oView.Chart, IOTGraphManager).AddGraph(oLine, enuPCDChartZone.enuChartZonePrices)
        SetChartLineAlert(nWindowID, oLine)
    End Sub

    ''' <summary>
    ''' The alert (037's alert manager) of an alert line on a chart: on the line through its points
    ''' (a support/resistance line at its price), in eight bands for the rule of eighths; the line
    ''' keeps its id.
    ''' </summary>
    Private Sub SetChartLineAlert(ByVal nWindowID As Short, ByVal oGraph As IOTGraph)
        Dim oData As VTProcess80.CRTData = Nothing
        If Not moChartData.TryGetValue(nWindowID, oData) Then Exit Sub
        Dim oDP As IOTDP = CType(moChartViews(nWindowID).Chart, IOTGraph).DataObject
        Dim afPoints() As Single = CType(oGraph.GetProperties(enuGraphProp.enuGraphPoints), Single())
        If oGraph.Type = enuGraphType.GRAPHTYPE_ALERT_LINE Then afPoints(3) = afPoints(1)
        Dim nBand As Short, bAbove As Boolean
        Dim nAlertID As Integer = ProgramAlertManager.AddTrendlineAlert(oData.Symbol, oData.Country, oData.Exchange, oData.SymbolType, oDP.Periodicity, oDP.Compression, Now,
                                                                         oDP.ConvertTBOToDate(CInt(afPoints(0)), oDP.Periodicity, oDP.Compression), afPoints(1),
                                                                         oDP.ConvertTBOToDate(CInt(afPoints(2)), oDP.Periodicity, oDP.Compression), afPoints(3),
                                                                         CShort(If(oGraph.Type = enuGraphType.GRAPHTYPE_ALERT_EIGHTS, 8, 0)), nBand, bAbove)
        If nAlertID = 0 Then Exit Sub
        oGraph.SetProperties(enuTrendlineProp.enuLinePropAlert, nAlertID)
        Log("Alert {0} of {1} set at {2}", nAlertID, oData.Symbol, afPoints(3))
    End Sub

    ''' <summary>
    ''' An alert line just placed on the chart (Draw ... with Alert) gets its alert.
    ''' </summary>
    Private Sub SetPlacedLineAlert(ByVal nWindowID As Short)
        Dim oGraph As IOTGraph = CType(moChartViews(nWindowID).Chart, IOTGraphManager).SelectedGraph
        If oGraph Is Nothing OrElse oGraph IsNot moPlacedAlertLine OrElse oGraph.IsEmpty Then Exit Sub
        moPlacedAlertLine = Nothing
        SetChartLineAlert(nWindowID, oGraph)
    End Sub

    ''' <summary>
    ''' Renders a chart window's surface (with its chart) nFrames times onto the window; the time it took.
    ''' </summary>
    Private Function RenderChartFrames(ByVal nWindowID As Short, ByVal nFrames As Integer) As Stopwatch
        Dim oWatch As New Stopwatch
        Dim oView As CChartView = Nothing
        If Not moChartViews.TryGetValue(nWindowID, oView) Then Return oWatch
        Using oGraphics As Graphics = oView.Window.CreateGraphics()
            oView.Picture.GraphicsObject = oGraphics
            oWatch.Start()
            For nFrame As Integer = 1 To nFrames
                CType(oView.Chart, INSChart).SetDirty("CheckSpeed")
                oView.Picture.Render()
            Next
            oWatch.Stop()
            oView.Picture.GraphicsObject = Nothing
        End Using
        Return oWatch
    End Function

    ''' <summary>
    ''' View > Reset View: each chart shows its last bars again, as many as a new chart does, and
    ''' scales itself.
    ''' </summary>
    Private Sub ResetChartViews()
        For Each oView As CChartView In moChartViews.Values
            Dim oDP As IOTDP = CType(oView.Chart, IOTGraph).DataObject
            oView.Chart.NumRec = If(mnChartBars > 0, mnChartBars, DEFAULT_CHART_BARS)
            oView.Chart.AutoScale = True
            If oDP IsNot Nothing AndAlso oDP.NumRec > 0 Then oView.Chart.RightDate = oDP.Date(oDP.NumRec - 1)
            oView.Window.Invalidate()
        Next
    End Sub

End Class
