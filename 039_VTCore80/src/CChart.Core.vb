''' <summary>
''' The chart's own types and state: its areas (each with a device and a user scale in matScales),
''' the panes of its full plots, the buffers it draws into on the picture (010 CGDIPlus), the
''' settings its template (CChartTemplate) gives it, and the data it shows.
''' </summary>
Partial Public Class CChart

#Region "Types"

    ''' <summary>
    ''' The areas of a chart. Each indexes matScales and matPlotInfo. The price, volume and stops
    ''' areas, the full plots (Plot1 to Plot16) and their scales have the numbers of the same zones
    ''' of enuPCDChartZone, so a zone converts to its area by its number.
    ''' </summary>
    Public Enum enuChartArea
        enuChartAreaZMin = 0
        enuChartAreaPrice = 1
        enuChartAreaPriceScale = 2
        enuChartAreaVolume = 3
        enuChartAreaVolumeScale = 4
        enuChartAreaStops = 5
        enuChartAreaDates = 6
        enuChartAreaSignals = 7
        enuChartAreaTitle = 8
        enuChartAreaTitlePure = 9
        enuChartAreaChevron = 10
        enuChartAreaInformationLink = 11
        enuChartAreaFibST = 12
        enuChartAreaFibMT = 13
        enuChartAreaFibLT = 14
        enuChartAreaFullPlotScale = 15
        enuChartAreaFullPlot1 = 17
        enuChartAreaFullPlot2
        enuChartAreaFullPlot3
        enuChartAreaFullPlot4
        enuChartAreaFullPlot5
        enuChartAreaFullPlot6
        enuChartAreaFullPlot7
        enuChartAreaFullPlot8
        enuChartAreaFullPlot9
        enuChartAreaFullPlot10
        enuChartAreaFullPlot11
        enuChartAreaFullPlot12
        enuChartAreaFullPlot13
        enuChartAreaFullPlot14
        enuChartAreaFullPlot15
        enuChartAreaFullPlot16
        enuChartAreaFullPlot1Scale = 33
        enuChartAreaFullPlot16Scale = 48
        enuChartAreaFullPlot = 49
        enuChartAreaControlsMinimize
        enuChartAreaControlsRestore
        enuChartAreaControlsMaximize
        enuChartAreaControlsClose
        enuChartAreaTemplate
        enuChartAreaBidAsk
        enuChartAreaLockZoom
        enuChartAreaLockSymbol
        enuChartAreaLockSynchronization
        enuChartAreaLockTimeFrame
        enuChartAreaLockAutoScale
        enuChartAreaLockGroup
        enuChartAreaLockTrade
        enuChartAreaRTStats
        enuChartAreaIndicatorsRemove
        enuChartAreaNumAreas
        ' The first pane a plot is given.
        enuChartAreaPlot1 = enuChartAreaFullPlot1
    End Enum

    ''' <summary>
    ''' How the chart's symbol is held: free (Unlock), kept to its history, or held to the current
    ''' symbol; Group follows the focus list's group.
    ''' </summary>
    Public Enum enuLockType
        Unlock = 0
        HardHistorical
        HardCurrent20min
        HardCurrentKill
        HardCurrentLock
        HardLock
        enuLockTypeGroup
    End Enum

    ''' <summary>
    ''' The flags of IOTPicture.Line: a plain line, a frame or a filled box.
    ''' </summary>
    Friend Enum enuBoxType As Short
        enuBoxLine = 0
        enuBoxBox = enuLineFlags.RectFrame
        enuBoxSolidBox = enuLineFlags.FillRect
    End Enum

    Friend Enum enuHorizontalJustifyConstants
        enuHorizontal_Justify_Left = 0
        enuHorizontal_Justify_Right = 1
        enuHorizontal_Justify_Center = 2
    End Enum

    ''' <summary>
    ''' The fill colours of the buttons' small drop-down triangles.
    ''' </summary>
    Friend Enum enuColorFillTypeContansts
        enuColorFillSolid = 0
    End Enum

    ''' <summary>
    ''' The corner of the price area the data values window sits in.
    ''' </summary>
    Public Enum enuDataValuesWinPos
        enuTopLeftWin = 0
        enuTopRightWin
        enuBottomLeftWin
        enuBottomRightWin
    End Enum

    ''' <summary>
    ''' One pane of the chart: how many plots it holds, whether it shows, its share of the usable
    ''' height and the height in pixels that share came to, and the plottables drawn in it.
    ''' </summary>
    Friend Structure TypePlotInfo
        Dim nNumPlots As Integer
        Dim bVisible As Boolean
        Dim fHeightPercent As Single
        Dim nHeight As Integer
        Dim colPlottable As List(Of INSPlottable)
    End Structure

    ''' <summary>
    ''' The symbol the chart shows.
    ''' </summary>
    Public Structure TypeSymbolInfo
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As enuSymbolType
    End Structure

#End Region

#Region "Constants"

    Private Const INI_SECT_DEF_GRAPH_SETTINGS As String = "Default Graph Settings"
    Private Const ERROR_NOTIMPL As Integer = &H80004001
    Private Const FLT_CEIL As Single = Single.MaxValue
    Private Const FLT_FLOOR As Single = Single.MinValue

    ' Signal colours (&HBBGGRR).
    Private Const mlLONGCOLOR As Integer = &HC000&
    Private Const mlSHORTCOLOR As Integer = &HFF&
    Private Const mlEXITCOLOR As Integer = &H0&

    ' The exit bits of a signal (exit, stop, target, reversal).
    Private Const SIG_TYPE_MASK_INI As Integer = &H1F8
    Private Const PENDING_SIGNAL_TYPE_NULL As Integer = 0

    Private Const mnFIBAREAWIDTHPX As Integer = 12
    Private Const mnCHEVRONWIDTHPX As Integer = 40
    Private Const mnMINVOLUMEPIXELS As Integer = 20
    ' The volume and flat price ranges are opened this much above their top.
    Private Const mfVOLUMESLACK As Single = 1.05F

#End Region

#Region "State"

    ' Picture (010 CGDIPlus) and its buffers
    Private moPicture As IOTPicture
    Private moGraphManager As IOTGraphManager
    Private mlBackBuffer As Integer
    Private mlFrontBuffer As Integer
    Private mlBarBuffer As Integer
    Private mlBarBuffer2 As Integer
    Private mlVolumeBuffer As Integer
    Private mlVolumeBuffer2 As Integer
    Private mlPriceGridBuffer As Integer
    Private mlPriceScaleBuffer As Integer
    Private mlPriceScaleBuffer2 As Integer
    Private mlLocksBuffer As Integer
    Private mlBidAskBuffer As Integer
    Private mlDataValuesBuffer As Integer
    Private mlGraphBuffer As Integer
    Private mlFibonacciBuffer As Integer
    Private mlTradeScopeBuffer As Integer
    Private mlInformationLinkBuffer As Integer
    Private mlSignalsBuffer As Integer
    Private mlTexture As Integer

    ' The picture's scales of the areas
    Private mlBarScale As Integer
    Private mlVolumeScale As Integer
    Private mlPriceScale As Integer
    Private mlPriceGridScale As Integer
    Private mlSignalsScale As Integer
    Private mlPlotScale As Integer

    ' Areas
    Private matScales() As TypeUserScale
    Private matPlotInfo() As TypePlotInfo
    Private mnNumFullPlots As Integer
    Private mfTotalUsableHeight As Single
    Private mfOnePixelSizeX As Single = 1
    Private mfOnePixelSizeY As Single = 1
    Private mfLeftMargin As Single
    Private mfRightMargin As Single
    Private mnMinPriceAreaPixelOffset As Integer
    Private mnUserPriceAreaPixelOffset As Integer
    Private mnPriceAreaPixelOffset As Integer
    Private mlDrawScale As enuChartArea
    Private mnWindowState As FormWindowState = FormWindowState.Normal

    ' Drawing state
    Private mbDirty As Boolean = True
    Private mbDirtyScale As Boolean = True
    Private mbDirtyGraphs As Boolean
    Private mbRender As Boolean
    Private mbDebug As Boolean
    Private mnLineWidth As Short = 1
    Private mnLineStyle As enuLineStyle = enuLineStyle.eSolid
    Private mlVertexBar() As Integer
    Private mlNumLines() As Integer
    Private mlNumArcsBar() As Integer
    Private malSignalVertices() As Integer
    Private malSignalLines() As Integer
    Private mfLastBarWidth As Single
    Private mbShortButtons As Boolean

    ' What the chart shows
    Private moDP As COTDPBase
    Private moRTData As VTProcess80.CRTData
    Private moAnalyze As VTProcess80.CAnalyze
    Private mtSymbolInfo As TypeSymbolInfo
    Private mnPeriodicity As enuPeriodicity = enuPeriodicity.Daily
    Private mnCompression As Short = 1
    Private mnMultiTimeframe As Integer
    Private msChartID As String = Guid.NewGuid().ToString()
    ' The plot the brokerage draws the trade plans of the chart's symbol into.
    Private moTradePlanPlot As CSystemPlot
    Private msRecentDate As Date
    Private mdRightDate As Date
    Private mlNumRec As Integer = 150
    Private mlTBOLeftDate As Integer
    Private mlTBORightDate As Integer
    Private mfLowPrice As Single
    Private mfClosingPrice As Single
    Private mfVolume As Single
    Private mfAdjustDateOffset As Single
    Private mfAdjustDateOffsetLabmode As Single
    Private mfAdjustDateScale As Single
    Private mfAdjustPriceOffset As Single
    Private mfAdjustPriceScale As Single
    ' The device Y where a drag on the price scale was last taken (NaN while none goes on).
    Private mfScaleDragY As Single = Single.NaN

    ' Settings from the template
    Private moTemplate As CChartTemplate
    Private moFont As Font = New Font("Arial", 8.25F)
    Private moGraphFont As stdole.Font
    Private mnChartType As enuChartType = enuChartType.enuChartTypeBar
    Private mbLogScale As Boolean
    Private mbScaleAtLeft As Boolean
    Private mbVolumeVisible As Boolean = True
    Private mbShowVolumeData As Boolean = True
    Private mbDisplayGrid As Boolean = True
    Private mbSignalsVisible As Boolean
    Private mbTitlebarVisible As Boolean = True
    Private mbTemplateDropdownVisible As Boolean = True
    Private mbShowBidAsk As Boolean = True
    Private mbShowEntryDelays As Boolean
    Private mbShowExitDelays As Boolean
    Private mbBacktestMarksVisible As Boolean
    Private mbForwardTestMarksVisible As Boolean
    Private mdBacktestStart As Date
    Private mdBacktestEnd As Date
    Private mdForwardTestStart As Date
    Private mdForwardTestEnd As Date
    Private mlColorBackground As Integer = &HFFFFFF
    Private mlColorText As Integer = &H0
    Private mlColorTitle As Integer = &H0
    Private mlColorGrid As Integer = &HE0E0E0
    Private mlColorDivider As Integer = &H808080
    Private mlColorPriceUpBar As Integer = &H8000&
    Private mlColorPriceDownBar As Integer = &HFF&
    Private mlColorBarEdgeUp As Integer = &H8000&
    Private mlColorBarEdgeDown As Integer = &HFF&
    Private mlColorVolumeUp As Integer = &H8000&
    Private mlColorVolumeDown As Integer = &HFF&
    Private mlColorBTMarks As Integer = &HFF0000
    Private mlColorDataValuesBackground As Integer = &HE1FFFF
    Private mlColorDataValuesText As Integer = &H0
    Private mlColorRTStatsBackground As Integer = &HF0F0F0
    Private mlColorRTStatsText As Integer = &H0

    ' Lock buttons
    Private mnLockType As enuLockType = enuLockType.Unlock
    Private mbLockAutoScale As Boolean
    Private mbLockSymbol As Boolean
    Private mbLockTimeFrame As Boolean
    Private mbLockAutoScaleVisible As Boolean = True
    Private mbLockGroupVisible As Boolean
    Private mbLockSymbolVisible As Boolean = True
    Private mbLockSynchVisible As Boolean
    Private mbLockTimeframeVisible As Boolean = True
    Private mbLockTradeVisible As Boolean
    Private mbLockZoomVisible As Boolean

    ' Real-time statistics shown in the bid/ask row
    Private mnNumRTFields As Integer
    Private manRTFields() As enuChartField = New enuChartField() {}

    ' Graphs (trendlines, text, alerts) and plots (indicators, systems) on the chart
    Private mcolGraphs As New List(Of IOTGraph)
    Private mcolPlots As New List(Of IOTSystemPlotEx)
    Private moActiveGraph As IOTGraph
    Private mnGraphMode As enuPCDGraphMode
    Private mbWasDeleteGraph As Boolean
    Private mbWasRightClicked As Boolean
    Private moMenuEvent As INSChartMenuEvents
    Private mnGraphNotifyTag As Integer
    Private mnGraphScale As Integer
    Private mbSelected As Boolean
    Private moTag As Object

    ' Cross-hairs and the data values window
    Private mbCrosshairs As Boolean
    Private mbCrosshairsPrevVisible As Boolean
    Private mfCrosshairsX As Single
    Private mfCrosshairsY As Single
    Private mnCrossHairRec As Integer = -1
    Private mnUseDataValuesWinPos As enuDataValuesWinPos = enuDataValuesWinPos.enuTopLeftWin

#End Region

#Region "Construction"

    Public Sub New()
        ReDim matScales(enuChartArea.enuChartAreaNumAreas - 1)
        ReDim matPlotInfo(enuChartArea.enuChartAreaNumAreas - 1)
        For i As Integer = 0 To matPlotInfo.Length - 1
            matPlotInfo(i).colPlottable = New List(Of INSPlottable)
        Next
        ' Price and volume share the height until full plots are added.
        matPlotInfo(enuChartArea.enuChartAreaPrice).fHeightPercent = 0.8F
        matPlotInfo(enuChartArea.enuChartAreaPrice).bVisible = True
        matPlotInfo(enuChartArea.enuChartAreaVolume).fHeightPercent = 0.2F
        matPlotInfo(enuChartArea.enuChartAreaVolume).bVisible = True
    End Sub

    ''' <summary>
    ''' Lets go of the picture's buffers and scales, the plots and the graphs.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim sNativeInfo As String = String.Empty
        Try
            IOTGraph_Terminate()
            If moFont IsNot Nothing Then moFont.Dispose()
            moFont = Nothing
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#End Region

End Class
