''' <summary>
''' The program's test runs (the Test menu): data sets of bars made here (a rising, a falling, a
''' wave and random-walk series, with or without a zigzag) on a test data pack and a test chart
''' (a CChart on its own surface, not shown), and the runs over them: charting, sizing, paging,
''' graphical objects, indicators, measurements, transforms, exchange information and the data
''' store. RunTests runs those that Tests names (all when empty) and tells the failures.
''' </summary>
<ComClass(CTestingClassId, CTestingInterfaceId)>
Public Class CTesting
    Implements IOTTesting

    Private Const DEFAULT_BARS As Integer = 300
    Private Const CHART_BARS As Integer = 100
    Private Const MIN_BARS As Integer = 50
    Private Const FOCUS_LIST_TABLE As String = "FocusList"

    ''' <summary>
    ''' The runs RunTests makes, by name (comma separated; "Measurements:ProgID" runs one
    ''' measurement); empty for all.
    ''' </summary>
    Public Property Tests() As String = String.Empty
    ''' <summary>
    ''' A full run takes every data set, with and without a zigzag, short and long.
    ''' </summary>
    Public Property FullRun() As Boolean
    ''' <summary>
    ''' The program's core, whose File menu and symbol list make a standard profile.
    ''' </summary>
    Public Property Core() As IVTMDIMain
    ''' <summary>
    ''' The seed of the random symbols (FLRandomSymbol).
    ''' </summary>
    Public Property Seed() As Integer

    Private Shared ReadOnly masAllTests() As String = {"Charting", "Sizing", "PageUpDown", "GraphicalObjects", "Indicators", "Measurements", "Transforms", "ExchangeInfo", "DataFeeds"}

    Private moDP As IOTDP
    Private moSurface As Panel
    Private moPicture As CGDIPlus
    Private moChart As CChart
    Private moRandom As Random

#Region "Data sets"

    ''' <summary>
    ''' Data set nDataSet of nNumRec bars into oDP, up to today's bar of the time frame: 0 rises a
    ''' point a bar, 1 falls, 2 waves (10 points around 100), others walk at random (the data set
    ''' is the seed); bZZ adds a zigzag of 2 points. Each bar opens at the last close, its high and
    ''' low a point beyond; symbol TEST&lt;nDataSet&gt; of NYSE.
    ''' </summary>
    Public Sub CreateDataSet(ByVal nDataSet As Integer, ByVal oDP As IOTDP, ByVal nNumRec As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bZZ As Boolean) Implements IOTTesting.CreateDataSet
        Dim oTP As INSTradePeriodPC = goTradePeriodMgr.DefaultTP(nPeriodicity, nCompression)
        Dim oWalk As New Random(nDataSet)
        Dim adDate(nNumRec - 1) As Date, afOpen(nNumRec - 1) As Single, afHigh(nNumRec - 1) As Single, afLow(nNumRec - 1) As Single
        Dim afClose(nNumRec - 1) As Single, afVolume(nNumRec - 1) As Single, afOpenInt(nNumRec - 1) As Single
        Dim nLast As Integer = oTP.ConvertDateToTBO(Today)
        Dim fWalk As Single = 100
        For i As Integer = 0 To nNumRec - 1
            adDate(i) = oTP.ConvertTBOToDate(nLast - nNumRec + 1 + i)
            Select Case nDataSet
                Case 0 : afClose(i) = 100 + i
                Case 1 : afClose(i) = 100 + nNumRec - i
                Case 2 : afClose(i) = CSng(100 + 10 * Math.Sin(i / 5))
                Case Else
                    fWalk = Math.Max(5, fWalk + CSng(oWalk.NextDouble() * 4 - 2))
                    afClose(i) = fWalk
            End Select
            If bZZ Then afClose(i) += CSng(If(i Mod 2 = 0, 2, -2))
            afOpen(i) = If(i = 0, afClose(i), afClose(i - 1))
            afHigh(i) = Math.Max(afOpen(i), afClose(i)) + 1
            afLow(i) = Math.Min(afOpen(i), afClose(i)) - 1
            afVolume(i) = 1000 + 10 * i
        Next
        oDP.Initialize("TEST" & nDataSet, "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, New CPeriod(nPeriodicity, nCompression), oTP, Nothing, Nothing, Nothing)
        oDP.SetPriceArr(nNumRec, afOpen, afHigh, afLow, afClose, afVolume, adDate, afOpenInt)
        If TypeOf oDP Is COTDPBase Then CType(oDP, COTDPBase).ProcessDP(True, False, 0, False)
    End Sub

    ''' <summary>
    ''' The test data pack: data set 0, daily.
    ''' </summary>
    Public ReadOnly Property GetDP() As IOTDP Implements IOTTesting.GetDP
        Get
            If moDP Is Nothing Then
                moDP = New VTVotingEngine80.CDP
                CreateDataSet(0, moDP, DEFAULT_BARS, enuPeriodicity.Daily, 1, False)
            End If
            Return moDP
        End Get
    End Property

    ''' <summary>
    ''' The data pack's bars into the program's data store (goLoadSave) as symbol sSymbol, where
    ''' the charts and the data server find them.
    ''' </summary>
    Public Sub DumpData(ByVal oDP As IOTDP, ByVal sSymbol As String) Implements IOTTesting.DumpData
        goGlobals.goLoadSave.SaveData(sSymbol, oDP.Country, oDP.Exchange, oDP.SymbolType, sSymbol, "", enuProfileMode.enuEOD, oDP.Periodicity, oDP.Compression, False, oDP.NumRec,
                                      oDP.ArrDate, oDP.ArrOpen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, oDP.ArrOpenInt, 0)
    End Sub

    ''' <summary>
    ''' The data packs of the open profile's symbols, from the program's data store; those without
    ''' bars are left out.
    ''' </summary>
    Public Sub GetFocusListData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef aoDP() As IOTDP, ByRef nNumSymbols As Integer) Implements IOTTesting.GetFocusListData
        Dim colDP As New List(Of IOTDP)
        For Each tSymbol As tSymbol In FocusList()
            Dim adDate() As Date = Nothing, afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing
            Dim afClose() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing
            Dim dUpdated As Date
            Dim nNumRec As Integer = goGlobals.goLoadSave.LoadData(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nSymbolType, "", enuProfileMode.enuEOD, 0, Date.MaxValue, nPeriodicity, nCompression, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, dUpdated)
            If nNumRec <= 0 Then Continue For
            Dim oDP As IOTDP = New VTVotingEngine80.CDP
            oDP.Initialize(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nSymbolType, 0.01, New CPeriod(nPeriodicity, nCompression), goTradePeriodMgr.DefaultTP(nPeriodicity, nCompression), Nothing, Nothing, Nothing)
            oDP.SetPriceArr(nNumRec, afOpen, afHigh, afLow, afClose, afVolume, adDate, afOpenInt)
            CType(oDP, COTDPBase).ProcessDP(True, False, 0, False)
            colDP.Add(oDP)
        Next
        aoDP = colDP.ToArray()
        nNumSymbols = colDP.Count
    End Sub

    ''' <summary>
    ''' A new profile sProfileName (through the core's File menu) of the symbols of sImportList
    ''' (comma separated; TEST0 to TEST3 when empty), futures of CME or stocks of NYSE, each with
    ''' nNumBarsToLoad daily bars of its data set in the program's data store.
    ''' </summary>
    Public Sub CreateStandardProfile(ByVal sProfileName As String, ByVal bFutures As Boolean, ByVal sImportList As String, ByVal nNumBarsToLoad As Integer) Implements IOTTesting.CreateStandardProfile
        Dim asSymbols() As String = If(sImportList.Length > 0, sImportList.Split(","c), {"TEST0", "TEST1", "TEST2", "TEST3"})
        Core.mnuFileNewClick(IO.Path.Combine(IO.Path.Combine(gsAppPath, "PROFILES"), sProfileName & ".vtp"))
        For nDataSet As Integer = 0 To asSymbols.Length - 1
            Dim oDP As IOTDP = New VTVotingEngine80.CDP
            CreateDataSet(nDataSet, oDP, nNumBarsToLoad, enuPeriodicity.Daily, 1, False)
            oDP.SetSymbol(asSymbols(nDataSet).Trim(), "US", If(bFutures, "CME", "NYSE"), If(bFutures, enuSymbolType.enuSymbolTypeFuture, enuSymbolType.enuSymbolTypeStock))
            DumpData(oDP, oDP.Symbol)
            CType(Core, IOTSignalWatch).AddSymbol(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
        Next
    End Sub

    ''' <summary>
    ''' True when the test data pack has nNumBars bars at least; otherwise sError says so.
    ''' </summary>
    Public Function CheckMinBars(ByVal nNumBars As Integer, ByRef sError As String) As Boolean Implements IOTTesting.CheckMinBars
        If GetDP.NumRec >= nNumBars Then Return True
        sError = TL("The data set has %1 bars; %2 are needed.", GetDP.NumRec, nNumBars)
        Return False
    End Function

    ''' <summary>
    ''' A symbol of the open profile's list picked at random (Seed); False when the list is empty.
    ''' </summary>
    Public Function FLRandomSymbol(ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nType As enuSymbolType) As Boolean Implements IOTTesting.FLRandomSymbol
        Dim colSymbols As List(Of tSymbol) = FocusList()
        If colSymbols.Count = 0 Then Return False
        If moRandom Is Nothing Then moRandom = New Random(Seed)
        Dim tSymbol As tSymbol = colSymbols(moRandom.Next(colSymbols.Count))
        sSymbol = tSymbol.sSymbol
        sCountry = tSymbol.sCountry
        sExchange = tSymbol.sExchange
        nType = tSymbol.nSymbolType
        Return True
    End Function

    Private Shared Function FocusList() As List(Of tSymbol)
        Dim colSymbols As New List(Of tSymbol)
        If goGlobals.gdbProfile Is Nothing Then Return colSymbols
        Dim rs As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset(FOCUS_LIST_TABLE)
        Do While Not rs.EOF
            colSymbols.Add(New tSymbol With {.sSymbol = CStr(rs.Fields("Symbol").Value), .sCountry = CStr(rs.Fields("Country").Value), .sExchange = CStr(rs.Fields("ExchangeName").Value), .nSymbolType = CType(CInt(rs.Fields("Type").Value), enuSymbolType)})
            rs.MoveNext()
        Loop
        rs.Close()
        Return colSymbols
    End Function

    ''' <summary>
    ''' While True the libraries ask nothing (goGlobals.AutoTesting).
    ''' </summary>
    Public Property Testing() As Boolean Implements IOTTesting.Testing
        Get
            Return goGlobals.AutoTesting
        End Get
        Set(ByVal Value As Boolean)
            goGlobals.AutoTesting = Value
        End Set
    End Property

#End Region

#Region "Test chart"

    ''' <summary>
    ''' The test chart (on the default template, 400 x 300) showing the test data pack.
    ''' </summary>
    Public ReadOnly Property GetGraphManager() As IOTGraphManager Implements IOTTesting.GetGraphManager
        Get
            CreateChart()
            Return moChart
        End Get
    End Property

    Private Sub CreateChart()
        If moChart IsNot Nothing Then Exit Sub
        moSurface = New Panel With {.Size = New Size(400, 300)}
        moPicture = New CGDIPlus
        moPicture.Initialize(moSurface)
        moChart = New CChart
        CType(moPicture, IOTGraphManager).AddGraph(moChart, enuPCDChartZone.enuChartZoneNone)
        Dim oTemplates As New CChartTemplateMgr
        moChart.Template = oTemplates.GetTemplateEx(oTemplates.GetDefaultTemplate(), True)
        ShowData(GetDP)
    End Sub

    ''' <summary>
    ''' A plot of the indicator or measurement sPlotName (its class's full name) on oDP, made by
    ''' the graph manager (a chart computes and draws it).
    ''' </summary>
    Public Function CreatePlot(ByVal sPlotName As String, ByVal oDP As IOTDP, ByVal oGraphMgr As IOTGraphManager) As IOTSystemPlotEx Implements IOTTesting.CreatePlot
        Dim oPlottable As CPlottableBase = CTemplatePlot.CreatePlottable(sPlotName)
        Dim nType As enuPlotType = If(TypeOf oPlottable Is CMeasurementBase, enuPlotType.enuPlotTypeMeasurement, enuPlotType.enuPlotTypeIndicator)
        Return oGraphMgr.CreateSystemPlot(oDP, oDP.Periodicity, oDP.Compression, sPlotName, sPlotName, nType, sPlotName, oPlottable)
    End Function

    ''' <summary>
    ''' The test chart shows all the bars of oDP, up to its last.
    ''' </summary>
    Private Sub ShowData(ByVal oDP As IOTDP)
        CType(moChart, IOTGraph).DataObject = oDP
        moChart.NumRec = Math.Min(oDP.NumRec, CHART_BARS)
        moChart.AutoScale = True
        moChart.RightDate = oDP.Date(oDP.NumRec - 1)
    End Sub

    ''' <summary>
    ''' The test chart as it draws itself.
    ''' </summary>
    Private Function RenderChart() As Bitmap
        Dim oImage As New Bitmap(moSurface.Width, moSurface.Height)
        Using oGraphics As Graphics = Graphics.FromImage(oImage)
            moPicture.GraphicsObject = oGraphics
            moChart.SetDirty("Testing")
            moPicture.Render()
            moPicture.GraphicsObject = Nothing
        End Using
        Return oImage
    End Function

    ''' <summary>
    ''' The pixels of a colour (OLE, as the template keeps it) in columns nFrom to nTo of the image.
    ''' </summary>
    Private Shared Function CountColor(ByVal oImage As Bitmap, ByVal lOleColor As Integer, ByVal nFrom As Integer, ByVal nTo As Integer) As Integer
        Dim nArgb As Integer = ColorTranslator.FromOle(lOleColor).ToArgb()
        Dim nCount As Integer
        For x As Integer = Math.Max(0, nFrom) To Math.Min(nTo, oImage.Width - 1)
            For y As Integer = 0 To oImage.Height - 1
                If oImage.GetPixel(x, y).ToArgb() = nArgb Then nCount += 1
            Next
        Next
        Return nCount
    End Function

#End Region

#Region "Runs"

    ''' <summary>
    ''' The runs Tests names, each a failure list; sResults gets the failures (or how many runs
    ''' passed), nFailedTests their count. A run that throws fails with its error, which is logged.
    ''' </summary>
    Public Function RunTests(ByRef sResults As String, ByRef nFailedTests As Integer) As Boolean Implements IOTTesting.RunTests
        Dim colFailed As New List(Of String)
        Dim asTests() As String = If(Tests.Length = 0, masAllTests, Tests.Split(","c))
        Dim bTesting As Boolean = Testing
        Testing = True
        CreateChart()
        For Each sTest As String In asTests
            Dim asTest() As String = sTest.Split(":"c)
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case asTest(0)
                    Case "Charting" : TestCharting(colFailed)
                    Case "Sizing" : TestSizing(colFailed)
                    Case "PageUpDown" : TestPageUpDown(colFailed)
                    Case "GraphicalObjects" : TestGraphicalObjects(colFailed)
                    Case "Indicators" : TestPlottables(GetType(CIndicatorBase), "", colFailed)
                    Case "Measurements" : TestPlottables(GetType(CMeasurementBase), If(asTest.Length > 1, asTest(1), ""), colFailed)
                    Case "Transforms" : TestTransforms(colFailed)
                    Case "ExchangeInfo" : TestExchangeInfo(colFailed)
                    Case "DataFeeds" : TestDataStore(colFailed)
                    Case Else : colFailed.Add(TL("%1: no such test", sTest))
                End Select
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                colFailed.Add(TL("%1: %2", sTest, ex.Message))
            End Try
        Next
        ShowData(GetDP)
        Testing = bTesting
        nFailedTests = colFailed.Count
        sResults = If(nFailedTests = 0, TL("%1 tests passed.", asTests.Length), String.Join(vbCrLf, colFailed))
        Return nFailedTests = 0
    End Function

    ''' <summary>
    ''' The data sets of a run: the first three (short run), or all four with and without a
    ''' zigzag, of 60 and 300 bars (full run).
    ''' </summary>
    Private Iterator Function DataSets() As IEnumerable(Of IOTDP)
        For Each nNumRec As Integer In If(FullRun, {60, DEFAULT_BARS}, {DEFAULT_BARS})
            For Each bZZ As Boolean In If(FullRun, {False, True}, {False})
                For nDataSet As Integer = 0 To If(FullRun, 3, 2)
                    Dim oDP As IOTDP = New VTVotingEngine80.CDP
                    CreateDataSet(nDataSet, oDP, nNumRec, enuPeriodicity.Daily, 1, bZZ)
                    Yield oDP
                Next
            Next
        Next
    End Function

    ''' <summary>
    ''' Charting: the chart names the data set's symbol and draws its bars in the template's up
    ''' colour where it rises and its down colour where it falls (mostly the one or the other for
    ''' the rising and the falling data set).
    ''' </summary>
    Private Sub TestCharting(ByVal colFailed As List(Of String))
        For nDataSet As Integer = 0 To 2
            Dim oDP As IOTDP = New VTVotingEngine80.CDP
            CreateDataSet(nDataSet, oDP, DEFAULT_BARS, enuPeriodicity.Daily, 1, False)
            ShowData(oDP)
            Dim oImage As Bitmap = RenderChart()
            Dim nUp As Integer = CountColor(oImage, moChart.Template.Color("PriceUpBar"), 0, oImage.Width)
            Dim nDown As Integer = CountColor(oImage, moChart.Template.Color("PriceDownBar"), 0, oImage.Width)
            If Not moChart.TitleText().Contains(oDP.Symbol) Then colFailed.Add(TL("Charting %1: the title is %2", oDP.Symbol, moChart.TitleText()))
            If (nDataSet <> 1 AndAlso nUp = 0) OrElse (nDataSet <> 0 AndAlso nDown = 0) OrElse (nDataSet = 0 AndAlso nDown >= nUp) OrElse (nDataSet = 1 AndAlso nUp >= nDown) Then
                colFailed.Add(TL("Charting %1: %2 up and %3 down pixels", oDP.Symbol, nUp, nDown))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sizing: at each size the chart draws the rising data set's bars across its width.
    ''' </summary>
    Private Sub TestSizing(ByVal colFailed As List(Of String))
        Dim oSize As Size = moSurface.Size
        For Each oNewSize As Size In {New Size(160, 120), New Size(640, 480), New Size(1000, 300)}
            moSurface.Size = oNewSize
            moPicture.Resize()
            ShowData(GetDP)
            Dim oImage As Bitmap = RenderChart()
            Dim lUp As Integer = moChart.Template.Color("PriceUpBar")
            If CountColor(oImage, lUp, 0, oImage.Width \ 3) = 0 OrElse CountColor(oImage, lUp, oImage.Width \ 3, oImage.Width * 2 \ 3) = 0 Then
                colFailed.Add(TL("Sizing %1 x %2: the bars do not span the chart", oNewSize.Width, oNewSize.Height))
            End If
        Next
        moSurface.Size = oSize
        moPicture.Resize()
    End Sub

    ''' <summary>
    ''' Page Up/Down: from the last bar each Page Up shows the screen of bars before, down to the
    ''' first screen; each Page Down the screen after, up to the last bar.
    ''' </summary>
    Private Sub TestPageUpDown(ByVal colFailed As List(Of String))
        Dim oDP As IOTDP = GetDP
        ShowData(oDP)
        Dim nLast As Integer = oDP.NumRec - 1
        Dim nFirstScreen As Integer = CHART_BARS - 1
        Dim anExpected() As Integer = {nLast - CHART_BARS, nLast - 2 * CHART_BARS, Math.Max(nFirstScreen, nLast - 3 * CHART_BARS), nFirstScreen}
        Dim nStep As Integer
        For Each nRec As Integer In anExpected
            CType(moChart, IOTGraph).KeyDown(CShort(Keys.PageUp), 0)
            If moChart.RightDate <> oDP.Date(nRec) Then colFailed.Add(TL("Page Up %1: the chart ends on %2, not %3", nStep + 1, moChart.RightDate, oDP.Date(nRec)))
            nStep += 1
        Next
        For nPage As Integer = 1 To 4
            CType(moChart, IOTGraph).KeyDown(CShort(Keys.PageDown), 0)
        Next
        If moChart.RightDate <> oDP.Date(nLast) Then colFailed.Add(TL("Page Down: the chart ends on %1, not on the last bar", moChart.RightDate))
    End Sub

    ''' <summary>
    ''' Graphical objects: a trend line placed by a drag across the chart is drawn, a second one
    ''' takes its settings, the chart keeps both (GraphData), and once deleted none is drawn.
    ''' </summary>
    Private Sub TestGraphicalObjects(ByVal colFailed As List(Of String))
        ShowData(GetDP)
        Dim oGraphs As IOTGraphManager = moChart
        Dim abBefore() As Byte = CType(moChart, IOTGraphNotify).GraphData()
        Dim nBefore As Integer = CountColor(RenderChart(), &HFF0000, 0, moSurface.Width)
        Dim oLine As New VTGraphs80.CDrawTrendline With {.LineType = enuGraphType.enuGraphTypeSegment}
        oGraphs.AddGraph(oLine, enuPCDChartZone.enuChartZonePrices)
        moPicture.MouseDown(enuMouseButtons.enuLeftButton, 0, 60, 200)
        moPicture.MouseMove(enuMouseButtons.enuLeftButton, 0, 200, 100)
        moPicture.MouseUp(enuMouseButtons.enuLeftButton, 0, 200, 100)
        Dim oCopy As New VTGraphs80.CDrawTrendline
        oGraphs.AddGraph(oCopy, enuPCDChartZone.enuChartZonePrices)
        CType(oCopy, IOTGraph).SetSettings(CType(oLine, IOTGraph).GetSettings())
        If Not CType(CType(oCopy, IOTGraph).GetSettings(), Byte()).SequenceEqual(CType(CType(oLine, IOTGraph).GetSettings(), Byte())) Then colFailed.Add(TL("Graphical objects: a trend line's settings do not carry over"))
        If CountColor(RenderChart(), &HFF0000, 0, moSurface.Width) <= nBefore Then colFailed.Add(TL("Graphical objects: the trend line is not drawn"))
        If CType(moChart, IOTGraphNotify).GraphData().Length <= abBefore.Length Then colFailed.Add(TL("Graphical objects: the chart does not keep its trend lines"))
        oGraphs.DeleteGraph(Nothing)
        If CountColor(RenderChart(), &HFF0000, 0, moSurface.Width) <> nBefore Then colFailed.Add(TL("Graphical objects: deleted trend lines are still drawn"))
    End Sub

    ''' <summary>
    ''' Indicators or measurements (all that the program holds, or the one sOnly names): on each
    ''' data set each computes a value for every bar, finite on the last bar, and its plot goes on
    ''' the chart and off again. One that needs data the bars don't give (COT, market breadth)
    ''' says it can't be computed, which is logged.
    ''' </summary>
    Private Sub TestPlottables(ByVal oBaseType As Type, ByVal sOnly As String, ByVal colFailed As List(Of String))
        Dim sError As String = String.Empty
        If Not CheckMinBars(MIN_BARS, sError) Then
            colFailed.Add(sError)
            Exit Sub
        End If
        Dim asNames As List(Of String) = PlottableNames(oBaseType).Where(Function(s) sOnly.Length = 0 OrElse s = sOnly OrElse s.EndsWith("." & sOnly)).ToList()
        If asNames.Count = 0 Then colFailed.Add(TL("%1: none found", If(sOnly.Length > 0, sOnly, oBaseType.Name)))
        For Each oDP As IOTDP In DataSets()
            ShowData(oDP)
            For Each sName As String In asNames
                Dim sNativeInfo As String = String.Empty
                Try
                    Dim oPlot As IOTSystemPlotEx = CreatePlot(sName, oDP, moChart)
                    Dim afLong() As Single = Nothing, afShort() As Single = Nothing
                    Dim bSeparate As Boolean
                    Dim bDone As Boolean = CType(oPlot.GetChild(), Object).GetEntryFilterData(CType(oDP, CNSDPBase), New VTIndi80.CIndicatorLib, afLong, afShort, bSeparate)
                    RenderChart()
                    CType(moChart, IOTGraphManager).DeleteSystemPlot(oPlot)
                    If Not bDone Then
                        Log("[Info] Test: {0} can't be computed on {1} alone", sName, oDP.Symbol)
                    ElseIf afLong Is Nothing OrElse afLong.Length < oDP.NumRec Then
                        colFailed.Add(TL("%1 on %2 (%3 bars): not computed", sName, oDP.Symbol, oDP.NumRec))
                    ElseIf Single.IsNaN(afLong(oDP.NumRec - 1)) OrElse Single.IsInfinity(afLong(oDP.NumRec - 1)) Then
                        colFailed.Add(TL("%1 on %2 (%3 bars): the last value is %4", sName, oDP.Symbol, oDP.NumRec, afLong(oDP.NumRec - 1)))
                    End If
                Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                    LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                    colFailed.Add(TL("%1 on %2 (%3 bars): %4", sName, oDP.Symbol, oDP.NumRec, ex.Message))
                End Try
            Next
        Next
    End Sub

    ''' <summary>
    ''' The full names of the plottables of a kind in the program's parts (as the chart menu
    ''' offers them), but those that take another symbol (a text parameter), which a data set
    ''' alone can't give.
    ''' </summary>
    Private Shared Function PlottableNames(ByVal oBaseType As Type) As List(Of String)
        Dim colNames As New SortedSet(Of String)(frmChartOptions.FindPlottables(oBaseType).Values.Cast(Of String).Where(Function(sName) Not TakesSymbol(sName)), StringComparer.OrdinalIgnoreCase)
        Return colNames.ToList()
    End Function

    Private Shared Function TakesSymbol(ByVal sName As String) As Boolean
        Dim oPlottable As CPlottableBase = CTemplatePlot.CreatePlottable(sName)
        Return Enumerable.Range(0, oPlottable.NumParameters).Any(Function(i) oPlottable.ParameterType(i) = enuParamType.enuParamTypeString)
    End Function

    ''' <summary>
    ''' Transforms: a transform's multipliers changed make it dirty, set back make it clean again.
    ''' </summary>
    Private Sub TestTransforms(ByVal colFailed As List(Of String))
        Dim oTransform As New CTransformMultiplier
        oTransform.Initialize("Test", 1, 2, 3, 4)
        If oTransform.Dirty OrElse oTransform.ToString() <> "Test" Then colFailed.Add(TL("Transforms: a new transform is changed"))
        For Each sProperty As String In {"Height", "Radius", "BodyColor", "RoofColor"}
            Dim fValue As Single = CSng(CallByName(oTransform, sProperty, CallType.Get))
            CallByName(oTransform, sProperty, CallType.Let, fValue * 2)
            If Not oTransform.Dirty OrElse CSng(CallByName(oTransform, sProperty, CallType.Get)) <> fValue * 2 Then colFailed.Add(TL("Transforms: %1 does not change", sProperty))
            CallByName(oTransform, sProperty, CallType.Let, fValue)
            If oTransform.Dirty Then colFailed.Add(TL("Transforms: %1 set back stays changed", sProperty))
        Next
    End Sub

    ''' <summary>
    ''' Exchange information: an exchange kept in the program's settings (a session of 09:30 to
    ''' 16:00 on weekdays and a holiday on a bar of the data set) reads back so: each bar's day
    ''' trades but the holiday, 10:00 is in the session and 17:00 not. It is removed again.
    ''' </summary>
    Private Sub TestExchangeInfo(ByVal colFailed As List(Of String))
        Const EXCHANGE As String = "TESTX"
        Dim oDP As IOTDP = GetDP
        Dim dHoliday As Date = oDP.Date(oDP.NumRec - 10).Date
        Dim oMgr As New VTExchangeMgr80.CExchangeMgr(goGlobals.ConfigDatabasePath)
        oMgr.Remove(EXCHANGE)
        Dim oExchange As VTExchangeMgr80.CExchange = oMgr.Add(EXCHANGE)
        oExchange.Country = "US"
        oExchange.SessionOpen = New TimeSpan(9, 30, 0)
        oExchange.SessionClose = New TimeSpan(16, 0, 0)
        oExchange.AddHoliday(dHoliday, "Test")
        oMgr.Save()
        Try
            Dim oRead As New VTExchangeMgr80.CExchangeMgr(goGlobals.ConfigDatabasePath)
            If oRead(EXCHANGE) Is Nothing Then
                colFailed.Add(TL("Exchange info: %1 is not kept", EXCHANGE))
                Exit Sub
            End If
            For nRec As Integer = 0 To oDP.NumRec - 1
                Dim dDay As Date = oDP.Date(nRec).Date
                If oRead(EXCHANGE).IsTradeDate(dDay) <> (dDay <> dHoliday) Then colFailed.Add(TL("Exchange info: %1 is taken for a %2", dDay.ToShortDateString(), If(dDay = dHoliday, "trade date", "holiday")))
                If dDay <> dHoliday AndAlso (Not oRead.InSession(EXCHANGE, dDay.AddHours(10)) OrElse oRead.InSession(EXCHANGE, dDay.AddHours(17))) Then colFailed.Add(TL("Exchange info: the session of %1 is wrong", dDay.ToShortDateString()))
            Next
        Finally
            oMgr.Remove(EXCHANGE)
            oMgr.Save()
        End Try
    End Sub

    ''' <summary>
    ''' Data feeds: each data set that a feed would save into the program's data store comes back
    ''' from it bar for bar; the symbols are deleted again.
    ''' </summary>
    Private Sub TestDataStore(ByVal colFailed As List(Of String))
        For Each oDP As IOTDP In DataSets()
            Dim sSymbol As String = oDP.Symbol & "FEED"
            DumpData(oDP, sSymbol)
            Dim adDate() As Date = Nothing, afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing
            Dim afClose() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing
            Dim dUpdated As Date
            Dim nNumRec As Integer = goGlobals.goLoadSave.LoadData(sSymbol, oDP.Country, oDP.Exchange, oDP.SymbolType, "", enuProfileMode.enuEOD, 0, Date.MaxValue, oDP.Periodicity, oDP.Compression, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, dUpdated)
            goGlobals.goLoadSave.DeleteSymbol(sSymbol, oDP.Country, oDP.Exchange, oDP.SymbolType, "", enuProfileMode.enuEOD, oDP.Periodicity, oDP.Compression, False)
            If nNumRec <> oDP.NumRec Then
                colFailed.Add(TL("Data feeds %1: %2 bars saved, %3 read", oDP.Symbol, oDP.NumRec, nNumRec))
                Continue For
            End If
            For nRec As Integer = 0 To nNumRec - 1
                If adDate(nRec) <> oDP.Date(nRec) OrElse Math.Abs(afClose(nRec) - oDP.Close(nRec)) > 0.001 OrElse Math.Abs(afHigh(nRec) - oDP.High(nRec)) > 0.001 OrElse afVolume(nRec) <> oDP.Volume(nRec) Then
                    colFailed.Add(TL("Data feeds %1: bar %2 reads back wrong", oDP.Symbol, nRec))
                    Exit For
                End If
            Next
        Next
    End Sub

#End Region

End Class
