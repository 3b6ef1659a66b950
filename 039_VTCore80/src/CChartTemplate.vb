''' <summary>
''' A chart template: the options a chart is drawn with (style, scales, grid, colours, fonts, what
''' the trades, targets and statistics show) and the plots (indicators, systems, stops) it carries,
''' with its colour chart rules. The chart options dialog edits it; Refresh tells the charts that
''' use it, and Save keeps it in the program's settings (CChartTemplateMgr).
''' </summary>
<ComClass(CChartTemplateClassID, CChartTemplateInterfaceID, CChartTemplateEventID)>
Public Class CChartTemplate

    ''' <summary>
    ''' What a chart takes again from its template.
    ''' </summary>
    Public Enum enuTemplateUpdate
        enuAll = 0
        enuAllPlots = 1
        enuOptions = 2
    End Enum

    ''' <summary>
    ''' Two rules of an area swapped places (nRuleIndex and nNewRuleIndex are 0-based).
    ''' </summary>
    Public Event ColorChartPriorityChanged(ByVal oChartTemplate As CChartTemplate, ByVal nPaneIndex As Integer, ByVal nAreaIndex As Integer, ByVal nRuleIndex As Integer, ByVal nNewRuleIndex As Integer)

    ''' <summary>
    ''' A rule of an area was deleted; the ones after it moved up a priority.
    ''' </summary>
    Public Event ColorChartRuleDeleted(ByVal oChartTemplate As CChartTemplate, ByVal nPaneIndex As Integer, ByVal nAreaIndex As Integer, ByVal nRuleIndex As Integer, ByVal nOldPriority As Integer, ByVal sOldRule As String, ByVal nOldColor As Integer)

    ''' <summary>
    ''' The template changed: the charts that use it show it again.
    ''' </summary>
    Public Event Refreshed(ByVal oChartTemplate As CChartTemplate)

    Public Const NUM_RT_FIELDS As Integer = 14
    Public Const NUM_TARGETS As Integer = 3

    Private msName As String = "Default"
    Private mbCustom As Boolean
    Private mbStrategyTemplate As Boolean
    Private mbDirty As Boolean
    Private mbUnsaved As Boolean
    Private ReadOnly moSettings As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mcolPlots As New List(Of CTemplatePlot)
    Private ReadOnly moColorChart As CColorChart
    Private matFulcrumPlotInfo() As CPlottableBase.TypeFulcrumPlotInfo

    ' The colours a new template starts with (&HBBGGRR), by name.
    Private Shared ReadOnly mcolDefaultColors As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
        {"Background", &HFFFFFF}, {"BackgroundStatistics", &HF0F0F0}, {"Text", &H0}, {"TitleText", &H0},
        {"Grid", &HE0E0E0}, {"Divider", &H808080}, {"PriceUpBar", &H8000&}, {"PriceDownBar", &HFF&},
        {"BarEdgeUp", &H8000&}, {"BarEdgeDown", &HFF&}, {"VolumeUp", &H8000&}, {"VolumeDown", &HFF&},
        {"BTMarks", &HFF0000}, {"DataValuesBackground", &HE1FFFF}, {"DataValuesText", &H0},
        {"RTStatsText", &H0}, {"TPMarkersStrategies", &HFF8000}, {"TPMarkersBrokerage", &H8000FF},
        {"GainCurve", &H8000&}, {"LossCurve", &HFF&}, {"BreakevenCurve", &H808080},
        {"MultiPriceUpBar", &HC0FFC0}, {"MultiPriceDownBar", &HC0C0FF}, {"MultiBarEdgeUp", &H8000&}, {"MultiBarEdgeDown", &HFF&}}

    Public Sub New()
        moColorChart = New CColorChart(Me)
    End Sub

    Public Sub New(ByVal sName As String)
        Me.New()
        msName = sName
    End Sub

#Region "Identity"

    Public Property Name() As String
        Get
            Return msName
        End Get
        Set(ByVal Value As String)
            msName = Value
            Touch()
        End Set
    End Property

    ''' <summary>
    ''' A chart's own copy of a template, changed without changing the template it came from.
    ''' </summary>
    Public ReadOnly Property Custom() As Boolean
        Get
            Return mbCustom
        End Get
    End Property

    ''' <summary>
    ''' The template a strategy keeps for its symbol and time frame.
    ''' </summary>
    Public Property StrategyTemplate() As Boolean
        Get
            Return mbStrategyTemplate
        End Get
        Set(ByVal Value As Boolean)
            mbStrategyTemplate = Value
        End Set
    End Property

    ''' <summary>
    ''' True when something changed since the charts were last told (Refresh).
    ''' </summary>
    Public ReadOnly Property Dirty() As Boolean
        Get
            Return mbDirty
        End Get
    End Property

    ''' <summary>
    ''' True when something changed since the template was last saved.
    ''' </summary>
    Public ReadOnly Property Unsaved() As Boolean
        Get
            Return mbUnsaved
        End Get
    End Property

    Private Sub Touch()
        mbDirty = True
        mbUnsaved = True
    End Sub

    ''' <summary>
    ''' The charts that use the template show it as it is now.
    ''' </summary>
    Public Sub Refresh()
        mbDirty = False
        RaiseEvent Refreshed(Me)
    End Sub

    ''' <summary>
    ''' Keeps the template in the program's settings.
    ''' </summary>
    Public Sub Save()
        goChartTemplateMgr.SaveTemplate(Me)
        mbUnsaved = False
    End Sub

    ''' <summary>
    ''' A copy with its own settings, plots and colour rules.
    ''' </summary>
    Public Function Clone() As CChartTemplate
        Dim oClone As New CChartTemplate(msName)
        oClone.CopyFrom(Me)
        Return oClone
    End Function

    ''' <summary>
    ''' Takes every setting, plot and rule of another template (but not its name).
    ''' </summary>
    Friend Sub CopyFrom(ByVal oSource As CChartTemplate)
        moSettings.Clear()
        For Each oPair As KeyValuePair(Of String, Object) In oSource.moSettings
            moSettings(oPair.Key) = oPair.Value
        Next
        mcolPlots.Clear()
        For Each oPlot As CTemplatePlot In oSource.mcolPlots
            mcolPlots.Add(oPlot.Clone())
        Next
        moColorChart.CopyFrom(oSource.moColorChart)
        mbCustom = oSource.mbCustom
        mbStrategyTemplate = oSource.mbStrategyTemplate
        Touch()
    End Sub

    ''' <summary>
    ''' Makes the template a chart's custom one.
    ''' </summary>
    Public Sub SetToCustom()
        mbCustom = True
        msName = CChartTemplateMgr.CUSTOM_TEMPLATE
        Touch()
    End Sub

#End Region

#Region "Settings"

    Private Function GetSetting(ByVal sKey As String, ByVal oDefault As Object) As Object
        Dim oValue As Object = Nothing
        If moSettings.TryGetValue(sKey, oValue) Then Return oValue
        Return oDefault
    End Function

    Private Sub SetSetting(ByVal sKey As String, ByVal oValue As Object)
        Dim oOld As Object = Nothing
        If moSettings.TryGetValue(sKey, oOld) AndAlso Object.Equals(oOld, oValue) Then Exit Sub
        moSettings(sKey) = oValue
        Touch()
    End Sub

    Public Property ChartType() As enuChartType
        Get
            Return CType(GetSetting("ChartType", CInt(enuChartType.enuChartTypeBar)), enuChartType)
        End Get
        Set(ByVal Value As enuChartType)
            SetSetting("ChartType", CInt(Value))
        End Set
    End Property

    Public Property LogScale() As Boolean
        Get
            Return CBool(GetSetting("LogScale", False))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("LogScale", Value)
        End Set
    End Property

    Public Property PriceScaleLeft() As Boolean
        Get
            Return CBool(GetSetting("PriceScaleLeft", False))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("PriceScaleLeft", Value)
        End Set
    End Property

    Public Property DisplayGrid() As Boolean
        Get
            Return CBool(GetSetting("DisplayGrid", True))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("DisplayGrid", Value)
        End Set
    End Property

    Public Property ShowVolume() As Boolean
        Get
            Return CBool(GetSetting("ShowVolume", True))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("ShowVolume", Value)
        End Set
    End Property

    Public Property MarkBacktest() As Boolean
        Get
            Return CBool(GetSetting("MarkBacktest", False))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("MarkBacktest", Value)
        End Set
    End Property

    Public Property MarkForwardTest() As Boolean
        Get
            Return CBool(GetSetting("MarkForwardTest", False))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("MarkForwardTest", Value)
        End Set
    End Property

    ''' <summary>
    ''' The custom chart margin: pixels left empty right of the last bar.
    ''' </summary>
    Public Property DateScaleOffset() As Integer
        Get
            Return CInt(GetSetting("DateScaleOffset", 0))
        End Get
        Set(ByVal Value As Integer)
            SetSetting("DateScaleOffset", Value)
        End Set
    End Property

    Public Property Font() As Font
        Get
            Return FontFromText(CStr(GetSetting("Font", "Arial;8.25;0")))
        End Get
        Set(ByVal Value As Font)
            SetSetting("Font", FontToText(Value))
        End Set
    End Property

    Public Property ChevronFont() As Font
        Get
            Return FontFromText(CStr(GetSetting("ChevronFont", "Arial;8.25;1")))
        End Get
        Set(ByVal Value As Font)
            SetSetting("ChevronFont", FontToText(Value))
        End Set
    End Property

    Private Shared Function FontToText(ByVal oFont As Font) As String
        Return oFont.Name & ";" & oFont.Size.ToString(Globalization.CultureInfo.InvariantCulture) & ";" & CInt(oFont.Style)
    End Function

    Private Shared Function FontFromText(ByVal sFont As String) As Font
        Dim asPart() As String = sFont.Split(";"c)
        Return New Font(asPart(0), Single.Parse(asPart(1), Globalization.CultureInfo.InvariantCulture), CType(CInt(asPart(2)), FontStyle))
    End Function

    ''' <summary>
    ''' A colour of the chart (&amp;HBBGGRR) by its name: Background, BackgroundStatistics, Text,
    ''' TitleText, Grid, Divider, PriceUpBar, PriceDownBar, BarEdgeUp, BarEdgeDown, VolumeUp,
    ''' VolumeDown, BTMarks, DataValuesBackground, DataValuesText, RTStatsText, TPMarkersStrategies,
    ''' TPMarkersBrokerage, GainCurve, LossCurve, BreakevenCurve and the Multi* bar colours.
    ''' </summary>
    Public Property Color(ByVal sName As String) As Integer
        Get
            Return CInt(GetSetting("Color" & sName, mcolDefaultColors(sName)))
        End Get
        Set(ByVal Value As Integer)
            If Not mcolDefaultColors.ContainsKey(sName) Then Throw New ArgumentException("No chart colour named " & sName)
            SetSetting("Color" & sName, Value)
        End Set
    End Property

    Public Shared ReadOnly Property ColorNames() As String()
        Get
            Return mcolDefaultColors.Keys.ToArray()
        End Get
    End Property

    Private Shared ReadOnly mtDarkScheme As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
        {"Background", &H0}, {"BackgroundStatistics", &H202020}, {"Text", &HFFFFFF}, {"TitleText", &HFFFFFF}, {"Grid", &H404040},
        {"Divider", &H808080}, {"PriceUpBar", &HFF00&}, {"PriceDownBar", &HFF&}, {"BarEdgeUp", &HFF00&}, {"BarEdgeDown", &HFF&},
        {"VolumeUp", &H8000&}, {"VolumeDown", &H80&}, {"DataValuesBackground", &H404040}, {"DataValuesText", &HFFFFFF}, {"RTStatsText", &HFFFFFF}}

    ''' <summary>
    ''' The colours of a scheme of Chart Options: Light the defaults, Dark (bDark) light on black.
    ''' </summary>
    Public Sub ApplyColorScheme(ByVal bDark As Boolean)
        For Each sName As String In ColorNames
            Color(sName) = If(bDark AndAlso mtDarkScheme.ContainsKey(sName), mtDarkScheme(sName), mcolDefaultColors(sName))
        Next
    End Sub

    ''' <summary>
    ''' The real-time statistic shown in slot n (0 to 13) of the statistics row.
    ''' </summary>
    Public Property RTField(ByVal nIndex As Integer) As enuChartField
        Get
            Return CType(GetSetting("RTField" & nIndex, CInt(IIf(nIndex < 4, nIndex, enuChartField.enuChartFieldNone))), enuChartField)
        End Get
        Set(ByVal Value As enuChartField)
            SetSetting("RTField" & nIndex, CInt(Value))
        End Set
    End Property

#End Region

#Region "Trades, targets and trade scope"

    Public Property PlotVotedSignals() As Boolean
        Get
            Return CBool(GetSetting("PlotVotedSignals", True))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("PlotVotedSignals", Value)
        End Set
    End Property

    Public Property ShowReinforcedSignals() As Boolean
        Get
            Return CBool(GetSetting("ShowReinforcedSignals", False))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("ShowReinforcedSignals", Value)
        End Set
    End Property

    Public Property ShowEntryDelays() As Boolean
        Get
            Return CBool(GetSetting("ShowEntryDelays", False))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("ShowEntryDelays", Value)
        End Set
    End Property

    Public Property ShowExitDelays() As Boolean
        Get
            Return CBool(GetSetting("ShowExitDelays", False))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("ShowExitDelays", Value)
        End Set
    End Property

    Public Property ShowExitCodes() As Boolean
        Get
            Return CBool(GetSetting("ShowExitCodes", False))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("ShowExitCodes", Value)
        End Set
    End Property

    Public Property ShowStops() As Boolean
        Get
            Return CBool(GetSetting("ShowStops", False))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("ShowStops", Value)
        End Set
    End Property

    ''' <summary>
    ''' The dynamic target: none, automatic, short or long.
    ''' </summary>
    Public Property TargetMode() As enuTargetMode
        Get
            Return CType(GetSetting("TargetMode", CInt(enuTargetMode.enuNone)), enuTargetMode)
        End Get
        Set(ByVal Value As enuTargetMode)
            SetSetting("TargetMode", CInt(Value))
        End Set
    End Property

    Public Property TargetMethod() As Integer
        Get
            Return CInt(GetSetting("TargetMethod", 0))
        End Get
        Set(ByVal Value As Integer)
            SetSetting("TargetMethod", Value)
        End Set
    End Property

    ''' <summary>
    ''' Target n (1 to 3) shows at TargetPercent(n) of the move.
    ''' </summary>
    Public Property Target(ByVal nTarget As Integer) As Boolean
        Get
            Return CBool(GetSetting("Target" & nTarget, nTarget = 1))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("Target" & nTarget, Value)
        End Set
    End Property

    Public Property TargetPercent(ByVal nTarget As Integer) As Single
        Get
            Return CSng(GetSetting("TargetPercent" & nTarget, CSng(Choose(nTarget, 50, 100, 150))))
        End Get
        Set(ByVal Value As Single)
            SetSetting("TargetPercent" & nTarget, Value)
        End Set
    End Property

    ''' <summary>
    ''' Percent of the price range the scale is opened by above and below while a target shows.
    ''' </summary>
    Public Property VerticalProjection() As Single
        Get
            Return CSng(GetSetting("VerticalProjection", 10.0F))
        End Get
        Set(ByVal Value As Single)
            SetSetting("VerticalProjection", Value)
        End Set
    End Property

    Public Property HorizontalProjection() As Single
        Get
            Return CSng(GetSetting("HorizontalProjection", 10.0F))
        End Get
        Set(ByVal Value As Single)
            SetSetting("HorizontalProjection", Value)
        End Set
    End Property

    Public Property PlotCycles() As Boolean
        Get
            Return CBool(GetSetting("PlotCycles", False))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("PlotCycles", Value)
        End Set
    End Property

    Public Property PlotCycleProjection() As Boolean
        Get
            Return CBool(GetSetting("PlotCycleProjection", False))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("PlotCycleProjection", Value)
        End Set
    End Property

    ''' <summary>
    ''' True for all cycles, False for the directional ones only.
    ''' </summary>
    Public Property AllCycles() As Boolean
        Get
            Return CBool(GetSetting("AllCycles", True))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("AllCycles", Value)
        End Set
    End Property

    Public Property PlotRuleOfEights() As Boolean
        Get
            Return CBool(GetSetting("PlotRuleOfEights", False))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("PlotRuleOfEights", Value)
        End Set
    End Property

    Public Property PlotWithStopLevels() As Boolean
        Get
            Return CBool(GetSetting("PlotWithStopLevels", False))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("PlotWithStopLevels", Value)
        End Set
    End Property

    Public Property ShowTimeProjection() As Boolean
        Get
            Return CBool(GetSetting("ShowTimeProjection", False))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("ShowTimeProjection", Value)
        End Set
    End Property

    Public Property Cycles() As Integer
        Get
            Return CInt(GetSetting("Cycles", 3))
        End Get
        Set(ByVal Value As Integer)
            SetSetting("Cycles", Value)
        End Set
    End Property

    Public Property ATRPeriods() As Integer
        Get
            Return CInt(GetSetting("ATRPeriods", 14))
        End Get
        Set(ByVal Value As Integer)
            SetSetting("ATRPeriods", Value)
        End Set
    End Property

    Public Property PivotSensitivity() As Single
        Get
            Return CSng(GetSetting("PivotSensitivity", 3.0F))
        End Get
        Set(ByVal Value As Single)
            SetSetting("PivotSensitivity", Value)
        End Set
    End Property

    ''' <summary>
    ''' The stop loss ratio LossNumerator : LossDenominator of the targets.
    ''' </summary>
    Public Property LossNumerator() As Integer
        Get
            Return CInt(GetSetting("LossNumerator", 1))
        End Get
        Set(ByVal Value As Integer)
            SetSetting("LossNumerator", Value)
        End Set
    End Property

    Public Property LossDenominator() As Integer
        Get
            Return CInt(GetSetting("LossDenominator", 3))
        End Get
        Set(ByVal Value As Integer)
            SetSetting("LossDenominator", Value)
        End Set
    End Property

    Public Property TradeScope() As Boolean
        Get
            Return CBool(GetSetting("TradeScope", False))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("TradeScope", Value)
        End Set
    End Property

    Public Property SymbolTradeScope() As Boolean
        Get
            Return CBool(GetSetting("SymbolTradeScope", False))
        End Get
        Set(ByVal Value As Boolean)
            SetSetting("SymbolTradeScope", Value)
        End Set
    End Property

    Public Property TradeScopeLowColor() As Integer
        Get
            Return CInt(GetSetting("TradeScopeLowColor", &HE0E0FF))
        End Get
        Set(ByVal Value As Integer)
            SetSetting("TradeScopeLowColor", Value)
        End Set
    End Property

    Public Property TradeScopeMiddleColor() As Integer
        Get
            Return CInt(GetSetting("TradeScopeMiddleColor", &HF0F0F0))
        End Get
        Set(ByVal Value As Integer)
            SetSetting("TradeScopeMiddleColor", Value)
        End Set
    End Property

    Public Property TradeScopeHighColor() As Integer
        Get
            Return CInt(GetSetting("TradeScopeHighColor", &HE0FFE0))
        End Get
        Set(ByVal Value As Integer)
            SetSetting("TradeScopeHighColor", Value)
        End Set
    End Property

    ''' <summary>
    ''' The widths of the trade scope's bands in percent of the last close.
    ''' </summary>
    Public Property TradeScopeLowColorValue() As Single
        Get
            Return CSng(GetSetting("TradeScopeLowColorValue", 2.0F))
        End Get
        Set(ByVal Value As Single)
            SetSetting("TradeScopeLowColorValue", Value)
        End Set
    End Property

    Public Property TradeScopeMiddleColorValue() As Single
        Get
            Return CSng(GetSetting("TradeScopeMiddleColorValue", 1.0F))
        End Get
        Set(ByVal Value As Single)
            SetSetting("TradeScopeMiddleColorValue", Value)
        End Set
    End Property

    Public Property TradeScopeHighColorValue() As Single
        Get
            Return CSng(GetSetting("TradeScopeHighColorValue", 2.0F))
        End Get
        Set(ByVal Value As Single)
            SetSetting("TradeScopeHighColorValue", Value)
        End Set
    End Property

#End Region

#Region "Plots"

    Public ReadOnly Property NumPlots() As Integer
        Get
            Return mcolPlots.Count
        End Get
    End Property

    Public ReadOnly Property Plot(ByVal nIndex As Integer) As CTemplatePlot
        Get
            Return mcolPlots(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' A new plot of the plottable with this ProgID (an indicator class such as
    ''' VTIndi80.CExpMovAvg), on and with its parameters' defaults.
    ''' </summary>
    Public Function AddPlot(ByVal sProgID As String, ByVal nPlotType As enuPlotType) As CTemplatePlot
        Dim oPlottable As CPlottableBase = CTemplatePlot.CreatePlottable(sProgID)
        Dim oPlot As New CTemplatePlot With {.ProgID = sProgID, .PlotType = nPlotType, .Enabled = True}
        oPlot.TakeFrom(oPlottable)
        mcolPlots.Add(oPlot)
        Touch()
        Return oPlot
    End Function

    ''' <summary>
    ''' A copy of a plot, after it in the list.
    ''' </summary>
    Public Function DuplicatePlot(ByVal nIndex As Integer) As CTemplatePlot
        Dim oCopy As CTemplatePlot = mcolPlots(nIndex).Clone()
        mcolPlots.Insert(nIndex + 1, oCopy)
        Touch()
        Return oCopy
    End Function

    ''' <summary>
    ''' Turns a plot on or off.
    ''' </summary>
    Public Sub EnablePlot(ByVal nIndex As Integer, ByVal bEnabled As Boolean)
        If mcolPlots(nIndex).Enabled = bEnabled Then Exit Sub
        mcolPlots(nIndex).Enabled = bEnabled
        Touch()
    End Sub

    ''' <summary>
    ''' A plot takes the parameters and line styles of a plottable.
    ''' </summary>
    Public Sub UpdatePlot(ByVal nIndex As Integer, ByVal oPlottable As CPlottableBase)
        mcolPlots(nIndex).TakeFrom(oPlottable)
        Touch()
    End Sub

    Public Sub DeletePlot(ByVal nIndex As Integer)
        mcolPlots.RemoveAt(nIndex)
        Touch()
    End Sub

    ''' <summary>
    ''' Takes a chart's plot out of the template (the plot of the same plottable and parameters).
    ''' </summary>
    Public Sub RemovePlot(ByVal oPlot As IOTSystemPlotEx, ByRef bRemoved As Boolean)
        bRemoved = False
        Dim oPlottable As CPlottableBase = TryCast(oPlot.GetChild(), CPlottableBase)
        For i As Integer = 0 To mcolPlots.Count - 1
            If String.Equals(mcolPlots(i).ProgID, oPlot.ProgID, StringComparison.OrdinalIgnoreCase) AndAlso (oPlottable Is Nothing OrElse mcolPlots(i).SameParameters(oPlottable)) Then
                mcolPlots.RemoveAt(i)
                Touch()
                bRemoved = True
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gives a plottable the parameters and line styles the template keeps for its ProgID.
    ''' </summary>
    Public Sub LoadPlottable(ByVal oPlottable As CPlottableBase)
        Dim oPlot As CTemplatePlot = FindPlot(oPlottable)
        If oPlot IsNot Nothing Then oPlot.GiveTo(oPlottable)
    End Sub

    ''' <summary>
    ''' Keeps a plottable's parameters and line styles: in the template's plot of the same
    ''' plottable, or (bAdd) in a new plot. A stop (bStop) is kept with its styles only.
    ''' </summary>
    Public Sub SavePlottable(ByVal oPlottable As CPlottableBase, ByVal bAdd As Boolean, ByVal bStop As Boolean)
        Dim oPlot As CTemplatePlot = CType(IIf(bAdd, Nothing, FindPlot(oPlottable)), CTemplatePlot)
        If oPlot Is Nothing Then
            oPlot = New CTemplatePlot With {.ProgID = oPlottable.GetType().FullName, .PlotType = CType(IIf(bStop, enuPlotType.enuPlotTypeStops, enuPlotType.enuPlotTypeIndicator), enuPlotType), .Enabled = Not bStop}
            mcolPlots.Add(oPlot)
        End If
        oPlot.TakeFrom(oPlottable)
        Touch()
    End Sub

    Private Function FindPlot(ByVal oPlottable As CPlottableBase) As CTemplatePlot
        Dim sProgID As String = oPlottable.GetType().FullName
        For Each oPlot As CTemplatePlot In mcolPlots
            If String.Equals(oPlot.ProgID, sProgID, StringComparison.OrdinalIgnoreCase) Then Return oPlot
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The colours, widths and styles of the fulcrum plot's lines.
    ''' </summary>
    Public Sub LoadFulcrumPlotInfo(ByRef atInfo() As CPlottableBase.TypeFulcrumPlotInfo)
        If matFulcrumPlotInfo Is Nothing Then
            matFulcrumPlotInfo = New CPlottableBase.TypeFulcrumPlotInfo() {
                New CPlottableBase.TypeFulcrumPlotInfo With {.sName = "Fulcrum", .nColor = &HFF0000, .nWidth = 1, .nStyle = enuLineStyle.enuLineStyleSolid},
                New CPlottableBase.TypeFulcrumPlotInfo With {.sName = "Fulcrum Stop", .nColor = &HFF, .nWidth = 1, .nStyle = enuLineStyle.enuLineStyleDash}}
        End If
        atInfo = CType(matFulcrumPlotInfo.Clone(), CPlottableBase.TypeFulcrumPlotInfo())
    End Sub

    Public Sub SaveFulcrumPlotInfo(ByVal atInfo() As CPlottableBase.TypeFulcrumPlotInfo)
        matFulcrumPlotInfo = CType(atInfo.Clone(), CPlottableBase.TypeFulcrumPlotInfo())
        Touch()
    End Sub

    ''' <summary>
    ''' A new plottable of the ProgID with the parameters and line styles of another.
    ''' </summary>
    Public Shared Function ClonePlottable(ByVal oPlottable As CPlottableBase, ByVal sProgId As String) As CPlottableBase
        Dim oCopy As CPlottableBase = CTemplatePlot.CreatePlottable(sProgId)
        Dim oPlot As New CTemplatePlot With {.ProgID = sProgId}
        oPlot.TakeFrom(oPlottable)
        oPlot.GiveTo(oCopy)
        Return oCopy
    End Function

#End Region

#Region "Colour charts"

    ''' <summary>
    ''' The colour chart rules, pane by pane.
    ''' </summary>
    Public ReadOnly Property ColorChart() As CColorChart
        Get
            Return moColorChart
        End Get
    End Property

    Friend Sub OnColorChartRuleDeleted(ByVal nPaneIndex As Integer, ByVal nAreaIndex As Integer, ByVal nRuleIndex As Integer, ByVal nOldPriority As Integer, ByVal sOldRule As String, ByVal nOldColor As Integer)
        Touch()
        RaiseEvent ColorChartRuleDeleted(Me, nPaneIndex, nAreaIndex, nRuleIndex, nOldPriority, sOldRule, nOldColor)
    End Sub

    Friend Sub OnColorChartPriorityChanged(ByVal nPaneIndex As Integer, ByVal nAreaIndex As Integer, ByVal nRuleIndex As Integer, ByVal nNewRuleIndex As Integer)
        Touch()
        RaiseEvent ColorChartPriorityChanged(Me, nPaneIndex, nAreaIndex, nRuleIndex, nNewRuleIndex)
    End Sub

    Friend Sub OnColorChartChanged()
        Touch()
    End Sub

#End Region

#Region "Keeping"

    ''' <summary>
    ''' Writes the template into a section of the settings.
    ''' </summary>
    Friend Sub SaveTo(ByVal oIni As VCheck.CIni, ByVal sSection As String)
        oIni.DeleteSection(sSection)
        oIni.SaveData(sSection, "Custom", mbCustom)
        oIni.SaveData(sSection, "StrategyTemplate", mbStrategyTemplate)
        For Each oPair As KeyValuePair(Of String, Object) In moSettings
            oIni.SaveData(sSection, "Setting." & oPair.Key, Convert.ToString(oPair.Value, Globalization.CultureInfo.InvariantCulture) & "|" & oPair.Value.GetType().Name)
        Next
        oIni.SaveData(sSection, "NumPlots", mcolPlots.Count)
        For i As Integer = 0 To mcolPlots.Count - 1
            oIni.SaveData(sSection, "Plot" & i, mcolPlots(i).ToText())
        Next
        moColorChart.SaveTo(oIni, sSection)
    End Sub

    ''' <summary>
    ''' Reads the template from a section of the settings.
    ''' </summary>
    Friend Sub LoadFrom(ByVal oIni As VCheck.CIni, ByVal sSection As String)
        Dim oItems As SortedList = Nothing
        moSettings.Clear()
        mbCustom = oIni.LoadData(sSection, "Custom", False)
        mbStrategyTemplate = oIni.LoadData(sSection, "StrategyTemplate", False)
        If oIni.GetItemListInSection(sSection, oItems) Then
            For Each oEntry As DictionaryEntry In oItems
                Dim sItem As String = CStr(oEntry.Key)
                If Not sItem.StartsWith("Setting.", StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim sText As String = oIni.LoadData(sSection, sItem, "")
                Dim nBar As Integer = sText.LastIndexOf("|"c)
                If nBar < 0 Then Continue For
                Dim sValue As String = sText.Substring(0, nBar)
                Dim oValue As Object
                Select Case sText.Substring(nBar + 1)
                    Case "Boolean" : oValue = Boolean.Parse(sValue)
                    Case "Int32" : oValue = Integer.Parse(sValue, Globalization.CultureInfo.InvariantCulture)
                    Case "Single" : oValue = Single.Parse(sValue, Globalization.CultureInfo.InvariantCulture)
                    Case Else : oValue = sValue
                End Select
                moSettings(sItem.Substring("Setting.".Length)) = oValue
            Next
        End If
        mcolPlots.Clear()
        For i As Integer = 0 To oIni.LoadData(sSection, "NumPlots", 0) - 1
            mcolPlots.Add(CTemplatePlot.FromText(oIni.LoadData(sSection, "Plot" & i, "")))
        Next
        moColorChart.LoadFrom(oIni, sSection)
        mbDirty = False
        mbUnsaved = False
    End Sub

#End Region

End Class

''' <summary>
''' One plot of a template: the plottable (by ProgID), whether it shows, its parameters and the
''' colour, style and width of its line.
''' </summary>
Public Class CTemplatePlot

    Public Property ProgID() As String = String.Empty
    Public Property PlotType() As enuPlotType = enuPlotType.enuPlotTypeIndicator
    Public Property Enabled() As Boolean = True
    Public Property Name() As String = String.Empty
    Public Property ParameterValues() As Single() = New Single() {}
    Public Property ParameterStrings() As String() = New String() {}
    Public Property LineColor() As Integer = &HC00000
    Public Property LineStyle() As enuLineStyle = enuLineStyle.enuLineStyleSolid
    Public Property LineWidth() As Short = 1

    ''' <summary>
    ''' The plottable of a ProgID, made by the voting engine (a script's class or the program's own
    ''' class of that name).
    ''' </summary>
    Public Shared Function CreatePlottable(ByVal sProgID As String) As CPlottableBase
        Return VTVotingEngine80.CVotingEngineLib.CreatePlottableObject(sProgID)
    End Function

    ''' <summary>
    ''' The caption of the plot: its plottable's name and parameters, as in "ExpMovAvg(14)".
    ''' </summary>
    Public ReadOnly Property Caption() As String
        Get
            Dim asParams As New List(Of String)
            For i As Integer = 0 To ParameterValues.Length - 1
                If i < ParameterStrings.Length AndAlso ParameterStrings(i).Length > 0 Then
                    asParams.Add(ParameterStrings(i))
                Else
                    asParams.Add(ParameterValues(i).ToString(Globalization.CultureInfo.InvariantCulture))
                End If
            Next
            Return Name & "(" & String.Join(",", asParams) & ")"
        End Get
    End Property

    Friend Sub TakeFrom(ByVal oPlottable As CPlottableBase)
        Name = oPlottable.Name
        Dim nParams As Integer = oPlottable.NumParameters
        Dim afValues(nParams - 1) As Single
        Dim asStrings(nParams - 1) As String
        For i As Integer = 0 To nParams - 1
            afValues(i) = oPlottable.ParameterValue(i)
            asStrings(i) = If(oPlottable.ParameterType(i) = enuParamType.enuParamTypeString, oPlottable.ParameterValueString(i), String.Empty)
        Next
        ParameterValues = afValues
        ParameterStrings = asStrings
        If oPlottable.NumLines > 0 Then
            LineColor = ColorTranslator.ToOle(oPlottable.LineColor(0))
            LineStyle = oPlottable.LineStyle(0)
            LineWidth = oPlottable.LineWidth(0)
        End If
    End Sub

    Friend Sub GiveTo(ByVal oPlottable As CPlottableBase)
        For i As Integer = 0 To Math.Min(oPlottable.NumParameters, ParameterValues.Length) - 1
            oPlottable.ParameterValue(i) = ParameterValues(i)
            If i < ParameterStrings.Length AndAlso ParameterStrings(i).Length > 0 Then oPlottable.ParameterValueString(i) = ParameterStrings(i)
        Next
        If oPlottable.NumLines > 0 Then
            oPlottable.LineColor(0) = ColorTranslator.FromOle(LineColor)
            oPlottable.LineStyle(0) = LineStyle
            oPlottable.LineWidth(0) = LineWidth
        End If
    End Sub

    Friend Function SameParameters(ByVal oPlottable As CPlottableBase) As Boolean
        If oPlottable.NumParameters <> ParameterValues.Length Then Return False
        For i As Integer = 0 To ParameterValues.Length - 1
            If oPlottable.ParameterValue(i) <> ParameterValues(i) Then Return False
        Next
        Return True
    End Function

    Friend Function Clone() As CTemplatePlot
        Dim oClone As CTemplatePlot = CType(MemberwiseClone(), CTemplatePlot)
        oClone.ParameterValues = CType(ParameterValues.Clone(), Single())
        oClone.ParameterStrings = CType(ParameterStrings.Clone(), String())
        Return oClone
    End Function

    ''' <summary>
    ''' The plot as one line of text: ProgID, type, on, name, colour, style, width, then the
    ''' parameters (value=text), fields separated by tabs.
    ''' </summary>
    Friend Function ToText() As String
        Dim oText As New Text.StringBuilder
        oText.Append(ProgID).Append(vbTab).Append(CInt(PlotType)).Append(vbTab).Append(Enabled).Append(vbTab).Append(Name)
        oText.Append(vbTab).Append(LineColor).Append(vbTab).Append(CInt(LineStyle)).Append(vbTab).Append(LineWidth)
        For i As Integer = 0 To ParameterValues.Length - 1
            oText.Append(vbTab).Append(ParameterValues(i).ToString(Globalization.CultureInfo.InvariantCulture)).Append("=").Append(If(i < ParameterStrings.Length, ParameterStrings(i), ""))
        Next
        Return oText.ToString()
    End Function

    Friend Shared Function FromText(ByVal sText As String) As CTemplatePlot
        Dim asField() As String = sText.Split(CChar(vbTab))
        Dim oPlot As New CTemplatePlot With {.ProgID = asField(0), .PlotType = CType(CInt(asField(1)), enuPlotType), .Enabled = Boolean.Parse(asField(2)), .Name = asField(3),
            .LineColor = CInt(asField(4)), .LineStyle = CType(CInt(asField(5)), enuLineStyle), .LineWidth = CShort(asField(6))}
        Dim nParams As Integer = asField.Length - 7
        Dim afValues(nParams - 1) As Single
        Dim asStrings(nParams - 1) As String
        For i As Integer = 0 To nParams - 1
            Dim nEqual As Integer = asField(7 + i).IndexOf("="c)
            afValues(i) = Single.Parse(asField(7 + i).Substring(0, nEqual), Globalization.CultureInfo.InvariantCulture)
            asStrings(i) = asField(7 + i).Substring(nEqual + 1)
        Next
        oPlot.ParameterValues = afValues
        oPlot.ParameterStrings = asStrings
        Return oPlot
    End Function

End Class
