Partial Friend Class frmChartOptions
    Inherits VTBase80.frmBase

#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChartOptions))
        Me.cmdClose = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tabsMain = New System.Windows.Forms.TabControl
        Me.tabChart = New System.Windows.Forms.TabPage
        Me.chkShowVolume = New System.Windows.Forms.CheckBox
        Me.chkLogScale = New System.Windows.Forms.CheckBox
        Me.cmdChevronFont = New System.Windows.Forms.Button
        Me.lblChevronFontDisplay = New System.Windows.Forms.Label
        Me.lblChevronFont = New System.Windows.Forms.Label
        Me.cmbDateScaleOffset = New System.Windows.Forms.ComboBox
        Me.lblDatePixelOffset = New System.Windows.Forms.Label
        Me.chkMarkForwardTest = New System.Windows.Forms.CheckBox
        Me.cmdFont = New System.Windows.Forms.Button
        Me.lblFontDisplay = New System.Windows.Forms.Label
        Me.lblFont = New System.Windows.Forms.Label
        Me.chkDisplayGrid = New System.Windows.Forms.CheckBox
        Me.chkPriceScalePosition = New System.Windows.Forms.CheckBox
        Me.chkMarkBacktest = New System.Windows.Forms.CheckBox
        Me.chkDefaultTemplate = New System.Windows.Forms.CheckBox
        Me.cmbChartStyle = New System.Windows.Forms.ComboBox
        Me.lblChartStyle = New System.Windows.Forms.Label
        Me.tabColors = New System.Windows.Forms.TabPage
        Me.pnlColors = New System.Windows.Forms.Panel
        Me.fraMultiTimeFrameCandles = New System.Windows.Forms.GroupBox
        Me.cmdMultiColorBarEdgeDown = New System.Windows.Forms.Button
        Me.lblMultiColorBarEdgeDown = New System.Windows.Forms.Label
        Me.lblMultiBarEdgeDown = New System.Windows.Forms.Label
        Me.cmdMultiColorBarEdgeUp = New System.Windows.Forms.Button
        Me.cmdMultiColorPriceDownBar = New System.Windows.Forms.Button
        Me.cmdMultiColorPriceUpBar = New System.Windows.Forms.Button
        Me.lblMultiColorBarEdgeUp = New System.Windows.Forms.Label
        Me.lblMultiColorPriceDownBar = New System.Windows.Forms.Label
        Me.lblMultiColorPriceUpBar = New System.Windows.Forms.Label
        Me.lblMultiPriceUpBar = New System.Windows.Forms.Label
        Me.lblMultiPriceDownBar = New System.Windows.Forms.Label
        Me.lblMultiBarEdgeUp = New System.Windows.Forms.Label
        Me.fraOptionCurves = New System.Windows.Forms.GroupBox
        Me.lblGainCurve = New System.Windows.Forms.Label
        Me.cmdColorLossCurve = New System.Windows.Forms.Button
        Me.cmdColorBreakevenCurve = New System.Windows.Forms.Button
        Me.cmdColorGainCurve = New System.Windows.Forms.Button
        Me.lblColorLossCurve = New System.Windows.Forms.Label
        Me.lblColorBreakevenCurve = New System.Windows.Forms.Label
        Me.lblColorGainCurve = New System.Windows.Forms.Label
        Me.lblBreakevenCurve = New System.Windows.Forms.Label
        Me.lblLossCurve = New System.Windows.Forms.Label
        Me.fraColors = New System.Windows.Forms.GroupBox
        Me.cmdColorTitleText = New System.Windows.Forms.Button
        Me.lblColorTitleText = New System.Windows.Forms.Label
        Me.lblTitleText = New System.Windows.Forms.Label
        Me.lblTPMarkersBrokerage = New System.Windows.Forms.Label
        Me.cmdColorTPMarkersBrokerage = New System.Windows.Forms.Button
        Me.lblColorTPMarkersBrokerage = New System.Windows.Forms.Label
        Me.cmdColorTPMarkersStrategies = New System.Windows.Forms.Button
        Me.lblColorTPMarkersStrategies = New System.Windows.Forms.Label
        Me.lblTPMarkersStrategies = New System.Windows.Forms.Label
        Me.cmdColorVolumeDown = New System.Windows.Forms.Button
        Me.lblColorVolumeDown = New System.Windows.Forms.Label
        Me.lblVolumeDown = New System.Windows.Forms.Label
        Me.cmdColorBarEdgeDown = New System.Windows.Forms.Button
        Me.lblColorBarEdgeDown = New System.Windows.Forms.Label
        Me.lblBarEdgeDown = New System.Windows.Forms.Label
        Me.cmdColorBTMarks = New System.Windows.Forms.Button
        Me.cmdColorDivider = New System.Windows.Forms.Button
        Me.cmdColorGrid = New System.Windows.Forms.Button
        Me.cmdColorVolumeUp = New System.Windows.Forms.Button
        Me.cmdColorBarEdgeUp = New System.Windows.Forms.Button
        Me.cmdColorPriceDownBar = New System.Windows.Forms.Button
        Me.cmdColorPriceUpBar = New System.Windows.Forms.Button
        Me.cmdColorDataValuesText = New System.Windows.Forms.Button
        Me.cmdColorRTStatsText = New System.Windows.Forms.Button
        Me.cmdColorText = New System.Windows.Forms.Button
        Me.cmdColorDataValuesBackground = New System.Windows.Forms.Button
        Me.lblColorBTMarks = New System.Windows.Forms.Label
        Me.lblColorDivider = New System.Windows.Forms.Label
        Me.lblColorGrid = New System.Windows.Forms.Label
        Me.lblColorVolumeUp = New System.Windows.Forms.Label
        Me.lblColorBarEdgeUp = New System.Windows.Forms.Label
        Me.lblColorPriceDownBar = New System.Windows.Forms.Label
        Me.lblColorPriceUpBar = New System.Windows.Forms.Label
        Me.lblColorDataValuesText = New System.Windows.Forms.Label
        Me.lblColorRTStatsText = New System.Windows.Forms.Label
        Me.lblColorDataValuesBackground = New System.Windows.Forms.Label
        Me.lblColorText = New System.Windows.Forms.Label
        Me.lblDataValuesBackground = New System.Windows.Forms.Label
        Me.lblText = New System.Windows.Forms.Label
        Me.lblRTStatsText = New System.Windows.Forms.Label
        Me.lblDataValuesText = New System.Windows.Forms.Label
        Me.lblPriceUpBar = New System.Windows.Forms.Label
        Me.lblPriceDownBar = New System.Windows.Forms.Label
        Me.lblBarEdgeUp = New System.Windows.Forms.Label
        Me.lblVolumeUp = New System.Windows.Forms.Label
        Me.lblGrid = New System.Windows.Forms.Label
        Me.lblBTMarks = New System.Windows.Forms.Label
        Me.lblDivider = New System.Windows.Forms.Label
        Me.cmdColorBackgroundStatistics = New System.Windows.Forms.Button
        Me.lblColorBackgroundStatistics = New System.Windows.Forms.Label
        Me.lblBackgroundStatistics = New System.Windows.Forms.Label
        Me.cmdColorBackground = New System.Windows.Forms.Button
        Me.lblColorBackground = New System.Windows.Forms.Label
        Me.lblBackground = New System.Windows.Forms.Label
        Me.cmdCopyToCustom = New System.Windows.Forms.Button
        Me.cmbColorScheme = New System.Windows.Forms.ComboBox
        Me.lblColorScheme = New System.Windows.Forms.Label
        Me.tabColorCharts = New System.Windows.Forms.TabPage
        Me.ctlLibrary = New VTUtility80.ctlDropDownButton
        Me.mnuLibrary = New System.Windows.Forms.ContextMenu
        Me.tdbPanes = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.mnuColorCharts = New System.Windows.Forms.ContextMenu
        Me.muiAddColorChartRule = New System.Windows.Forms.MenuItem
        Me.muiEditColorChartRule = New System.Windows.Forms.MenuItem
        Me.muiDeleteColorChartRule = New System.Windows.Forms.MenuItem
        Me.muiColorChartRuleSeperator = New System.Windows.Forms.MenuItem
        Me.muiMoveUpColorChartRule = New System.Windows.Forms.MenuItem
        Me.muiMoveDownColorChartRule = New System.Windows.Forms.MenuItem
        Me.cmdPaneMoveUpRule = New System.Windows.Forms.Button
        Me.cmdPaneMoveDownRule = New System.Windows.Forms.Button
        Me.cmdPaneDeleteRule = New System.Windows.Forms.Button
        Me.cmdPaneAddRule = New System.Windows.Forms.Button
        Me.cmdPaneEditRule = New System.Windows.Forms.Button
        Me.tabIndicators = New System.Windows.Forms.TabPage
        Me.cmdDuplicateIndicator = New System.Windows.Forms.Button
        Me.cmdAllIndicatorsOff = New System.Windows.Forms.Button
        Me.cmdEditIndicator = New System.Windows.Forms.Button
        Me.tdbIndicators = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.tabSystems = New System.Windows.Forms.TabPage
        Me.cmdDuplicateSystem = New System.Windows.Forms.Button
        Me.cmdAllSystemsOff = New System.Windows.Forms.Button
        Me.cmdEditSystem = New System.Windows.Forms.Button
        Me.tdbSystems = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.tabTrades = New System.Windows.Forms.TabPage
        Me.chkPlotVotedSignals = New System.Windows.Forms.CheckBox
        Me.fraStopLineStyles = New System.Windows.Forms.GroupBox
        Me.lblPlotFulcrums = New System.Windows.Forms.Label
        Me.cmdEditFulcrum = New System.Windows.Forms.Button
        Me.tdbStops = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.cmdEditStop = New System.Windows.Forms.Button
        Me.chkShowAllReinforcedSignals = New System.Windows.Forms.CheckBox
        Me.chkShowExitDelays = New System.Windows.Forms.CheckBox
        Me.chkShowEntryDelays = New System.Windows.Forms.CheckBox
        Me.chkShowExitCodes = New System.Windows.Forms.CheckBox
        Me.chkShowStops = New System.Windows.Forms.CheckBox
        Me.tabStatistics = New System.Windows.Forms.TabPage
        Me.cmbField14 = New System.Windows.Forms.ComboBox
        Me.lblRTStat14 = New System.Windows.Forms.Label
        Me.cmbField13 = New System.Windows.Forms.ComboBox
        Me.lblRTStat13 = New System.Windows.Forms.Label
        Me.cmbField11 = New System.Windows.Forms.ComboBox
        Me.cmbField12 = New System.Windows.Forms.ComboBox
        Me.lblRTStat12 = New System.Windows.Forms.Label
        Me.lblRTStat11 = New System.Windows.Forms.Label
        Me.cmbField10 = New System.Windows.Forms.ComboBox
        Me.lblRTStat10 = New System.Windows.Forms.Label
        Me.cmbField09 = New System.Windows.Forms.ComboBox
        Me.lblRTStat9 = New System.Windows.Forms.Label
        Me.cmbField08 = New System.Windows.Forms.ComboBox
        Me.lblRTStat8 = New System.Windows.Forms.Label
        Me.cmbField07 = New System.Windows.Forms.ComboBox
        Me.lblRTStat7 = New System.Windows.Forms.Label
        Me.cmbField05 = New System.Windows.Forms.ComboBox
        Me.cmbField06 = New System.Windows.Forms.ComboBox
        Me.lblRTStat6 = New System.Windows.Forms.Label
        Me.lblRTStat5 = New System.Windows.Forms.Label
        Me.cmbField04 = New System.Windows.Forms.ComboBox
        Me.lblRTStat4 = New System.Windows.Forms.Label
        Me.cmbField03 = New System.Windows.Forms.ComboBox
        Me.lblRTStat3 = New System.Windows.Forms.Label
        Me.cmbField02 = New System.Windows.Forms.ComboBox
        Me.lblRTStat2 = New System.Windows.Forms.Label
        Me.cmbField01 = New System.Windows.Forms.ComboBox
        Me.lblRTStat1 = New System.Windows.Forms.Label
        Me.tabTargets = New System.Windows.Forms.TabPage
        Me.fraDynamicTarget = New System.Windows.Forms.GroupBox
        Me.optDTNone = New System.Windows.Forms.RadioButton
        Me.optDTAuto = New System.Windows.Forms.RadioButton
        Me.optDTShort = New System.Windows.Forms.RadioButton
        Me.optDTLong = New System.Windows.Forms.RadioButton
        Me.fraDisplaySettings = New System.Windows.Forms.GroupBox
        Me.lblVertical = New System.Windows.Forms.Label
        Me.lblHorizontal = New System.Windows.Forms.Label
        Me.txtVerticalProjection = New System.Windows.Forms.TextBox
        Me.txtHorizontalProjection = New System.Windows.Forms.TextBox
        Me.fraCycleSettings = New System.Windows.Forms.GroupBox
        Me.lblCycles = New System.Windows.Forms.Label
        Me.lblATRPeriods = New System.Windows.Forms.Label
        Me.lblPivotSensitivity = New System.Windows.Forms.Label
        Me.txtCycles = New System.Windows.Forms.TextBox
        Me.txtATRPeriods = New System.Windows.Forms.TextBox
        Me.txtPivotSensitivity = New System.Windows.Forms.TextBox
        Me.lblAnalysis = New System.Windows.Forms.Label
        Me.optDirectionalCycles = New System.Windows.Forms.RadioButton
        Me.optAllCycles = New System.Windows.Forms.RadioButton
        Me.chkPlotRuleOfEigths = New System.Windows.Forms.CheckBox
        Me.chkPlotCycleProjection = New System.Windows.Forms.CheckBox
        Me.chkPlotCycles = New System.Windows.Forms.CheckBox
        Me.fraTargetSettings = New System.Windows.Forms.GroupBox
        Me.txtTarget3 = New System.Windows.Forms.TextBox
        Me.txtTarget2 = New System.Windows.Forms.TextBox
        Me.txtTarget1 = New System.Windows.Forms.TextBox
        Me.lblPercent3 = New System.Windows.Forms.Label
        Me.lblPercent2 = New System.Windows.Forms.Label
        Me.lblPercent1 = New System.Windows.Forms.Label
        Me.chkTarget3 = New System.Windows.Forms.CheckBox
        Me.chkTarget2 = New System.Windows.Forms.CheckBox
        Me.chkTarget1 = New System.Windows.Forms.CheckBox
        Me.lblTargets = New System.Windows.Forms.Label
        Me.lblColon = New System.Windows.Forms.Label
        Me.lblStopLossRatio = New System.Windows.Forms.Label
        Me.txtLossDenominator = New System.Windows.Forms.TextBox
        Me.txtLossNumerator = New System.Windows.Forms.TextBox
        Me.cmbTargetMethod = New System.Windows.Forms.ComboBox
        Me.lblTargetMethod = New System.Windows.Forms.Label
        Me.chkShowTimeProjection = New System.Windows.Forms.CheckBox
        Me.chkPlotWithStopLevels = New System.Windows.Forms.CheckBox
        Me.tabTradeScopes = New System.Windows.Forms.TabPage
        Me.lblctlTradeScopeSettings = New System.Windows.Forms.Label
        Me.cmdSaveAs = New System.Windows.Forms.Button
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.FontDialog1 = New System.Windows.Forms.FontDialog
        Me.imglstTemplatesTree = New System.Windows.Forms.ImageList(Me.components)
        Me.cmbTemplates = New VTCore80.Controls.ComboBoxTree
        Me.tabsMain.SuspendLayout()
        Me.tabChart.SuspendLayout()
        Me.tabColors.SuspendLayout()
        Me.pnlColors.SuspendLayout()
        Me.fraMultiTimeFrameCandles.SuspendLayout()
        Me.fraOptionCurves.SuspendLayout()
        Me.fraColors.SuspendLayout()
        Me.tabColorCharts.SuspendLayout()
        CType(Me.tdbPanes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabIndicators.SuspendLayout()
        CType(Me.tdbIndicators, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSystems.SuspendLayout()
        CType(Me.tdbSystems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabTrades.SuspendLayout()
        Me.fraStopLineStyles.SuspendLayout()
        CType(Me.tdbStops, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabStatistics.SuspendLayout()
        Me.tabTargets.SuspendLayout()
        Me.fraDynamicTarget.SuspendLayout()
        Me.fraDisplaySettings.SuspendLayout()
        Me.fraCycleSettings.SuspendLayout()
        Me.fraTargetSettings.SuspendLayout()
        Me.tabTradeScopes.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdClose.Location = New System.Drawing.Point(352, 576)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(64, 24)
        Me.cmdClose.TabIndex = 4
        Me.cmdClose.Text = "&Close"
        '
        'tabsMain
        '
        Me.tabsMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabsMain.Controls.Add(Me.tabChart)
        Me.tabsMain.Controls.Add(Me.tabColors)
        Me.tabsMain.Controls.Add(Me.tabColorCharts)
        Me.tabsMain.Controls.Add(Me.tabIndicators)
        Me.tabsMain.Controls.Add(Me.tabSystems)
        Me.tabsMain.Controls.Add(Me.tabTrades)
        Me.tabsMain.Controls.Add(Me.tabStatistics)
        Me.tabsMain.Controls.Add(Me.tabTargets)
        Me.tabsMain.Controls.Add(Me.tabTradeScopes)
        Me.tabsMain.Location = New System.Drawing.Point(4, 36)
        Me.tabsMain.Name = "tabsMain"
        Me.tabsMain.SelectedIndex = 0
        Me.tabsMain.Size = New System.Drawing.Size(412, 539)
        Me.tabsMain.TabIndex = 1
        '
        'tabChart
        '
        Me.tabChart.Controls.Add(Me.chkShowVolume)
        Me.tabChart.Controls.Add(Me.chkLogScale)
        Me.tabChart.Controls.Add(Me.cmdChevronFont)
        Me.tabChart.Controls.Add(Me.lblChevronFontDisplay)
        Me.tabChart.Controls.Add(Me.lblChevronFont)
        Me.tabChart.Controls.Add(Me.cmbDateScaleOffset)
        Me.tabChart.Controls.Add(Me.lblDatePixelOffset)
        Me.tabChart.Controls.Add(Me.chkMarkForwardTest)
        Me.tabChart.Controls.Add(Me.cmdFont)
        Me.tabChart.Controls.Add(Me.lblFontDisplay)
        Me.tabChart.Controls.Add(Me.lblFont)
        Me.tabChart.Controls.Add(Me.chkDisplayGrid)
        Me.tabChart.Controls.Add(Me.chkPriceScalePosition)
        Me.tabChart.Controls.Add(Me.chkMarkBacktest)
        Me.tabChart.Controls.Add(Me.chkDefaultTemplate)
        Me.tabChart.Controls.Add(Me.cmbChartStyle)
        Me.tabChart.Controls.Add(Me.lblChartStyle)
        Me.tabChart.Location = New System.Drawing.Point(4, 22)
        Me.tabChart.Name = "tabChart"
        Me.tabChart.Size = New System.Drawing.Size(404, 513)
        Me.tabChart.TabIndex = 0
        Me.tabChart.Text = "Chart"
        Me.tabChart.UseVisualStyleBackColor = True
        '
        'chkShowVolume
        '
        Me.chkShowVolume.Location = New System.Drawing.Point(8, 184)
        Me.chkShowVolume.Margin = New System.Windows.Forms.Padding(0)
        Me.chkShowVolume.Name = "chkShowVolume"
        Me.chkShowVolume.Size = New System.Drawing.Size(185, 20)
        Me.chkShowVolume.TabIndex = 17
        Me.chkShowVolume.Text = "Show Volume Data"
        '
        'chkLogScale
        '
        Me.chkLogScale.Location = New System.Drawing.Point(8, 104)
        Me.chkLogScale.Margin = New System.Windows.Forms.Padding(0)
        Me.chkLogScale.Name = "chkLogScale"
        Me.chkLogScale.Size = New System.Drawing.Size(185, 20)
        Me.chkLogScale.TabIndex = 16
        Me.chkLogScale.Text = "Logarithmic Price Scale"
        '
        'cmdChevronFont
        '
        Me.cmdChevronFont.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdChevronFont.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdChevronFont.Location = New System.Drawing.Point(376, 56)
        Me.cmdChevronFont.Name = "cmdChevronFont"
        Me.cmdChevronFont.Size = New System.Drawing.Size(22, 22)
        Me.cmdChevronFont.TabIndex = 15
        Me.cmdChevronFont.Text = "..."
        '
        'lblChevronFontDisplay
        '
        Me.lblChevronFontDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblChevronFontDisplay.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblChevronFontDisplay.Location = New System.Drawing.Point(124, 56)
        Me.lblChevronFontDisplay.Name = "lblChevronFontDisplay"
        Me.lblChevronFontDisplay.Size = New System.Drawing.Size(244, 22)
        Me.lblChevronFontDisplay.TabIndex = 14
        Me.lblChevronFontDisplay.Text = "Font"
        Me.lblChevronFontDisplay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblChevronFont
        '
        Me.lblChevronFont.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblChevronFont.Location = New System.Drawing.Point(5, 60)
        Me.lblChevronFont.Name = "lblChevronFont"
        Me.lblChevronFont.Size = New System.Drawing.Size(148, 16)
        Me.lblChevronFont.TabIndex = 13
        Me.lblChevronFont.Text = "Chevron Price Font"
        '
        'cmbDateScaleOffset
        '
        Me.cmbDateScaleOffset.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDateScaleOffset.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDateScaleOffset.Items.AddRange(New Object() {"0 pixels", "25 pixels", "50 pixels", "100 pixels", "150 pixels", "200 pixels", "250 pixels", "300 pixels", "350 pixels", "400 pixels", "450 pixels", "500 pixels"})
        Me.cmbDateScaleOffset.Location = New System.Drawing.Point(205, 210)
        Me.cmbDateScaleOffset.Name = "cmbDateScaleOffset"
        Me.cmbDateScaleOffset.Size = New System.Drawing.Size(192, 21)
        Me.cmbDateScaleOffset.TabIndex = 12
        '
        'lblDatePixelOffset
        '
        Me.lblDatePixelOffset.Location = New System.Drawing.Point(5, 212)
        Me.lblDatePixelOffset.Name = "lblDatePixelOffset"
        Me.lblDatePixelOffset.Size = New System.Drawing.Size(188, 16)
        Me.lblDatePixelOffset.TabIndex = 11
        Me.lblDatePixelOffset.Text = "Custom chart margin:"
        '
        'chkMarkForwardTest
        '
        Me.chkMarkForwardTest.Location = New System.Drawing.Point(8, 164)
        Me.chkMarkForwardTest.Margin = New System.Windows.Forms.Padding(0)
        Me.chkMarkForwardTest.Name = "chkMarkForwardTest"
        Me.chkMarkForwardTest.Size = New System.Drawing.Size(185, 20)
        Me.chkMarkForwardTest.TabIndex = 8
        Me.chkMarkForwardTest.Text = "Mark the Forward Test Period"
        '
        'cmdFont
        '
        Me.cmdFont.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFont.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFont.Location = New System.Drawing.Point(376, 32)
        Me.cmdFont.Name = "cmdFont"
        Me.cmdFont.Size = New System.Drawing.Size(22, 22)
        Me.cmdFont.TabIndex = 4
        Me.cmdFont.Text = "..."
        '
        'lblFontDisplay
        '
        Me.lblFontDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFontDisplay.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFontDisplay.Location = New System.Drawing.Point(124, 32)
        Me.lblFontDisplay.Name = "lblFontDisplay"
        Me.lblFontDisplay.Size = New System.Drawing.Size(244, 22)
        Me.lblFontDisplay.TabIndex = 3
        Me.lblFontDisplay.Text = "Font"
        Me.lblFontDisplay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFont
        '
        Me.lblFont.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFont.Location = New System.Drawing.Point(5, 37)
        Me.lblFont.Name = "lblFont"
        Me.lblFont.Size = New System.Drawing.Size(149, 16)
        Me.lblFont.TabIndex = 2
        Me.lblFont.Text = "Font"
        '
        'chkDisplayGrid
        '
        Me.chkDisplayGrid.Location = New System.Drawing.Point(8, 124)
        Me.chkDisplayGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.chkDisplayGrid.Name = "chkDisplayGrid"
        Me.chkDisplayGrid.Size = New System.Drawing.Size(185, 20)
        Me.chkDisplayGrid.TabIndex = 6
        Me.chkDisplayGrid.Text = "Display Grid"
        '
        'chkPriceScalePosition
        '
        Me.chkPriceScalePosition.Location = New System.Drawing.Point(8, 84)
        Me.chkPriceScalePosition.Margin = New System.Windows.Forms.Padding(0)
        Me.chkPriceScalePosition.Name = "chkPriceScalePosition"
        Me.chkPriceScalePosition.Size = New System.Drawing.Size(185, 20)
        Me.chkPriceScalePosition.TabIndex = 5
        Me.chkPriceScalePosition.Text = "Price Scale Left"
        '
        'chkMarkBacktest
        '
        Me.chkMarkBacktest.Location = New System.Drawing.Point(8, 144)
        Me.chkMarkBacktest.Margin = New System.Windows.Forms.Padding(0)
        Me.chkMarkBacktest.Name = "chkMarkBacktest"
        Me.chkMarkBacktest.Size = New System.Drawing.Size(185, 20)
        Me.chkMarkBacktest.TabIndex = 7
        Me.chkMarkBacktest.Text = "Mark the Backtest Period"
        '
        'chkDefaultTemplate
        '
        Me.chkDefaultTemplate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkDefaultTemplate.Enabled = False
        Me.chkDefaultTemplate.Location = New System.Drawing.Point(0, 472)
        Me.chkDefaultTemplate.Name = "chkDefaultTemplate"
        Me.chkDefaultTemplate.Size = New System.Drawing.Size(392, 16)
        Me.chkDefaultTemplate.TabIndex = 9
        Me.chkDefaultTemplate.Text = "Use this template for all new charts"
        '
        'cmbChartStyle
        '
        Me.cmbChartStyle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbChartStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbChartStyle.Location = New System.Drawing.Point(124, 8)
        Me.cmbChartStyle.Name = "cmbChartStyle"
        Me.cmbChartStyle.Size = New System.Drawing.Size(274, 21)
        Me.cmbChartStyle.Sorted = True
        Me.cmbChartStyle.TabIndex = 1
        '
        'lblChartStyle
        '
        Me.lblChartStyle.Location = New System.Drawing.Point(4, 11)
        Me.lblChartStyle.Name = "lblChartStyle"
        Me.lblChartStyle.Size = New System.Drawing.Size(108, 16)
        Me.lblChartStyle.TabIndex = 0
        Me.lblChartStyle.Text = "Chart Style:"
        '
        'tabColors
        '
        Me.tabColors.Controls.Add(Me.pnlColors)
        Me.tabColors.Controls.Add(Me.cmdCopyToCustom)
        Me.tabColors.Controls.Add(Me.cmbColorScheme)
        Me.tabColors.Controls.Add(Me.lblColorScheme)
        Me.tabColors.Location = New System.Drawing.Point(4, 22)
        Me.tabColors.Name = "tabColors"
        Me.tabColors.Size = New System.Drawing.Size(404, 513)
        Me.tabColors.TabIndex = 1
        Me.tabColors.Text = "Colors"
        Me.tabColors.UseVisualStyleBackColor = True
        '
        'pnlColors
        '
        Me.pnlColors.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlColors.AutoScroll = True
        Me.pnlColors.Controls.Add(Me.fraMultiTimeFrameCandles)
        Me.pnlColors.Controls.Add(Me.fraOptionCurves)
        Me.pnlColors.Controls.Add(Me.fraColors)
        Me.pnlColors.Location = New System.Drawing.Point(0, 28)
        Me.pnlColors.Name = "pnlColors"
        Me.pnlColors.Size = New System.Drawing.Size(402, 462)
        Me.pnlColors.TabIndex = 5
        '
        'fraMultiTimeFrameCandles
        '
        Me.fraMultiTimeFrameCandles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraMultiTimeFrameCandles.Controls.Add(Me.cmdMultiColorBarEdgeDown)
        Me.fraMultiTimeFrameCandles.Controls.Add(Me.lblMultiColorBarEdgeDown)
        Me.fraMultiTimeFrameCandles.Controls.Add(Me.lblMultiBarEdgeDown)
        Me.fraMultiTimeFrameCandles.Controls.Add(Me.cmdMultiColorBarEdgeUp)
        Me.fraMultiTimeFrameCandles.Controls.Add(Me.cmdMultiColorPriceDownBar)
        Me.fraMultiTimeFrameCandles.Controls.Add(Me.cmdMultiColorPriceUpBar)
        Me.fraMultiTimeFrameCandles.Controls.Add(Me.lblMultiColorBarEdgeUp)
        Me.fraMultiTimeFrameCandles.Controls.Add(Me.lblMultiColorPriceDownBar)
        Me.fraMultiTimeFrameCandles.Controls.Add(Me.lblMultiColorPriceUpBar)
        Me.fraMultiTimeFrameCandles.Controls.Add(Me.lblMultiPriceUpBar)
        Me.fraMultiTimeFrameCandles.Controls.Add(Me.lblMultiPriceDownBar)
        Me.fraMultiTimeFrameCandles.Controls.Add(Me.lblMultiBarEdgeUp)
        Me.fraMultiTimeFrameCandles.Location = New System.Drawing.Point(4, 452)
        Me.fraMultiTimeFrameCandles.MinimumSize = New System.Drawing.Size(376, 110)
        Me.fraMultiTimeFrameCandles.Name = "fraMultiTimeFrameCandles"
        Me.fraMultiTimeFrameCandles.Size = New System.Drawing.Size(376, 110)
        Me.fraMultiTimeFrameCandles.TabIndex = 3
        Me.fraMultiTimeFrameCandles.TabStop = False
        Me.fraMultiTimeFrameCandles.Text = "Multi Timeframe Candles"
        '
        'cmdMultiColorBarEdgeDown
        '
        Me.cmdMultiColorBarEdgeDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMultiColorBarEdgeDown.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMultiColorBarEdgeDown.Location = New System.Drawing.Point(348, 84)
        Me.cmdMultiColorBarEdgeDown.Name = "cmdMultiColorBarEdgeDown"
        Me.cmdMultiColorBarEdgeDown.Size = New System.Drawing.Size(22, 22)
        Me.cmdMultiColorBarEdgeDown.TabIndex = 108
        Me.cmdMultiColorBarEdgeDown.Text = "..."
        '
        'lblMultiColorBarEdgeDown
        '
        Me.lblMultiColorBarEdgeDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMultiColorBarEdgeDown.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMultiColorBarEdgeDown.Location = New System.Drawing.Point(260, 84)
        Me.lblMultiColorBarEdgeDown.Name = "lblMultiColorBarEdgeDown"
        Me.lblMultiColorBarEdgeDown.Size = New System.Drawing.Size(84, 22)
        Me.lblMultiColorBarEdgeDown.TabIndex = 107
        Me.lblMultiColorBarEdgeDown.Text = "Color"
        '
        'lblMultiBarEdgeDown
        '
        Me.lblMultiBarEdgeDown.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMultiBarEdgeDown.Location = New System.Drawing.Point(7, 87)
        Me.lblMultiBarEdgeDown.Name = "lblMultiBarEdgeDown"
        Me.lblMultiBarEdgeDown.Size = New System.Drawing.Size(246, 16)
        Me.lblMultiBarEdgeDown.TabIndex = 109
        Me.lblMultiBarEdgeDown.Text = "Bar Edge Down"
        '
        'cmdMultiColorBarEdgeUp
        '
        Me.cmdMultiColorBarEdgeUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMultiColorBarEdgeUp.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMultiColorBarEdgeUp.Location = New System.Drawing.Point(348, 60)
        Me.cmdMultiColorBarEdgeUp.Name = "cmdMultiColorBarEdgeUp"
        Me.cmdMultiColorBarEdgeUp.Size = New System.Drawing.Size(22, 22)
        Me.cmdMultiColorBarEdgeUp.TabIndex = 106
        Me.cmdMultiColorBarEdgeUp.Text = "..."
        '
        'cmdMultiColorPriceDownBar
        '
        Me.cmdMultiColorPriceDownBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMultiColorPriceDownBar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMultiColorPriceDownBar.Location = New System.Drawing.Point(348, 36)
        Me.cmdMultiColorPriceDownBar.Name = "cmdMultiColorPriceDownBar"
        Me.cmdMultiColorPriceDownBar.Size = New System.Drawing.Size(22, 22)
        Me.cmdMultiColorPriceDownBar.TabIndex = 103
        Me.cmdMultiColorPriceDownBar.Text = "..."
        '
        'cmdMultiColorPriceUpBar
        '
        Me.cmdMultiColorPriceUpBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMultiColorPriceUpBar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMultiColorPriceUpBar.Location = New System.Drawing.Point(348, 12)
        Me.cmdMultiColorPriceUpBar.Name = "cmdMultiColorPriceUpBar"
        Me.cmdMultiColorPriceUpBar.Size = New System.Drawing.Size(22, 22)
        Me.cmdMultiColorPriceUpBar.TabIndex = 100
        Me.cmdMultiColorPriceUpBar.Text = "..."
        '
        'lblMultiColorBarEdgeUp
        '
        Me.lblMultiColorBarEdgeUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMultiColorBarEdgeUp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMultiColorBarEdgeUp.Location = New System.Drawing.Point(260, 60)
        Me.lblMultiColorBarEdgeUp.Name = "lblMultiColorBarEdgeUp"
        Me.lblMultiColorBarEdgeUp.Size = New System.Drawing.Size(84, 22)
        Me.lblMultiColorBarEdgeUp.TabIndex = 105
        Me.lblMultiColorBarEdgeUp.Text = "Color"
        '
        'lblMultiColorPriceDownBar
        '
        Me.lblMultiColorPriceDownBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMultiColorPriceDownBar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMultiColorPriceDownBar.Location = New System.Drawing.Point(260, 36)
        Me.lblMultiColorPriceDownBar.Name = "lblMultiColorPriceDownBar"
        Me.lblMultiColorPriceDownBar.Size = New System.Drawing.Size(84, 22)
        Me.lblMultiColorPriceDownBar.TabIndex = 102
        Me.lblMultiColorPriceDownBar.Text = "Color"
        '
        'lblMultiColorPriceUpBar
        '
        Me.lblMultiColorPriceUpBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMultiColorPriceUpBar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMultiColorPriceUpBar.Location = New System.Drawing.Point(260, 12)
        Me.lblMultiColorPriceUpBar.Name = "lblMultiColorPriceUpBar"
        Me.lblMultiColorPriceUpBar.Size = New System.Drawing.Size(84, 22)
        Me.lblMultiColorPriceUpBar.TabIndex = 99
        Me.lblMultiColorPriceUpBar.Text = "Color"
        '
        'lblMultiPriceUpBar
        '
        Me.lblMultiPriceUpBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMultiPriceUpBar.Location = New System.Drawing.Point(7, 15)
        Me.lblMultiPriceUpBar.Name = "lblMultiPriceUpBar"
        Me.lblMultiPriceUpBar.Size = New System.Drawing.Size(246, 16)
        Me.lblMultiPriceUpBar.TabIndex = 98
        Me.lblMultiPriceUpBar.Text = "Bar Up"
        '
        'lblMultiPriceDownBar
        '
        Me.lblMultiPriceDownBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMultiPriceDownBar.Location = New System.Drawing.Point(7, 39)
        Me.lblMultiPriceDownBar.Name = "lblMultiPriceDownBar"
        Me.lblMultiPriceDownBar.Size = New System.Drawing.Size(246, 16)
        Me.lblMultiPriceDownBar.TabIndex = 101
        Me.lblMultiPriceDownBar.Text = "Bar Down"
        '
        'lblMultiBarEdgeUp
        '
        Me.lblMultiBarEdgeUp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMultiBarEdgeUp.Location = New System.Drawing.Point(7, 63)
        Me.lblMultiBarEdgeUp.Name = "lblMultiBarEdgeUp"
        Me.lblMultiBarEdgeUp.Size = New System.Drawing.Size(246, 16)
        Me.lblMultiBarEdgeUp.TabIndex = 104
        Me.lblMultiBarEdgeUp.Text = "Bar Edge Up"
        '
        'fraOptionCurves
        '
        Me.fraOptionCurves.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraOptionCurves.Controls.Add(Me.lblGainCurve)
        Me.fraOptionCurves.Controls.Add(Me.cmdColorLossCurve)
        Me.fraOptionCurves.Controls.Add(Me.cmdColorBreakevenCurve)
        Me.fraOptionCurves.Controls.Add(Me.cmdColorGainCurve)
        Me.fraOptionCurves.Controls.Add(Me.lblColorLossCurve)
        Me.fraOptionCurves.Controls.Add(Me.lblColorBreakevenCurve)
        Me.fraOptionCurves.Controls.Add(Me.lblColorGainCurve)
        Me.fraOptionCurves.Controls.Add(Me.lblBreakevenCurve)
        Me.fraOptionCurves.Controls.Add(Me.lblLossCurve)
        Me.fraOptionCurves.Location = New System.Drawing.Point(4, 563)
        Me.fraOptionCurves.MinimumSize = New System.Drawing.Size(376, 92)
        Me.fraOptionCurves.Name = "fraOptionCurves"
        Me.fraOptionCurves.Size = New System.Drawing.Size(376, 92)
        Me.fraOptionCurves.TabIndex = 4
        Me.fraOptionCurves.TabStop = False
        Me.fraOptionCurves.Text = "Option Profit Curves"
        '
        'lblGainCurve
        '
        Me.lblGainCurve.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblGainCurve.Location = New System.Drawing.Point(7, 17)
        Me.lblGainCurve.Name = "lblGainCurve"
        Me.lblGainCurve.Size = New System.Drawing.Size(246, 16)
        Me.lblGainCurve.TabIndex = 116
        Me.lblGainCurve.Text = "Gain Curve"
        '
        'cmdColorLossCurve
        '
        Me.cmdColorLossCurve.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorLossCurve.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorLossCurve.Location = New System.Drawing.Point(348, 63)
        Me.cmdColorLossCurve.Name = "cmdColorLossCurve"
        Me.cmdColorLossCurve.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorLossCurve.TabIndex = 115
        Me.cmdColorLossCurve.Text = "..."
        '
        'cmdColorBreakevenCurve
        '
        Me.cmdColorBreakevenCurve.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorBreakevenCurve.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorBreakevenCurve.Location = New System.Drawing.Point(348, 39)
        Me.cmdColorBreakevenCurve.Name = "cmdColorBreakevenCurve"
        Me.cmdColorBreakevenCurve.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorBreakevenCurve.TabIndex = 112
        Me.cmdColorBreakevenCurve.Text = "..."
        '
        'cmdColorGainCurve
        '
        Me.cmdColorGainCurve.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorGainCurve.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorGainCurve.Location = New System.Drawing.Point(348, 15)
        Me.cmdColorGainCurve.Name = "cmdColorGainCurve"
        Me.cmdColorGainCurve.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorGainCurve.TabIndex = 109
        Me.cmdColorGainCurve.Text = "..."
        '
        'lblColorLossCurve
        '
        Me.lblColorLossCurve.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorLossCurve.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorLossCurve.Location = New System.Drawing.Point(260, 63)
        Me.lblColorLossCurve.Name = "lblColorLossCurve"
        Me.lblColorLossCurve.Size = New System.Drawing.Size(84, 22)
        Me.lblColorLossCurve.TabIndex = 114
        Me.lblColorLossCurve.Text = "Color"
        '
        'lblColorBreakevenCurve
        '
        Me.lblColorBreakevenCurve.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorBreakevenCurve.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorBreakevenCurve.Location = New System.Drawing.Point(260, 39)
        Me.lblColorBreakevenCurve.Name = "lblColorBreakevenCurve"
        Me.lblColorBreakevenCurve.Size = New System.Drawing.Size(84, 22)
        Me.lblColorBreakevenCurve.TabIndex = 111
        Me.lblColorBreakevenCurve.Text = "Color"
        '
        'lblColorGainCurve
        '
        Me.lblColorGainCurve.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorGainCurve.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorGainCurve.Location = New System.Drawing.Point(260, 15)
        Me.lblColorGainCurve.Name = "lblColorGainCurve"
        Me.lblColorGainCurve.Size = New System.Drawing.Size(84, 22)
        Me.lblColorGainCurve.TabIndex = 108
        Me.lblColorGainCurve.Text = "Color"
        '
        'lblBreakevenCurve
        '
        Me.lblBreakevenCurve.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBreakevenCurve.Location = New System.Drawing.Point(6, 41)
        Me.lblBreakevenCurve.Name = "lblBreakevenCurve"
        Me.lblBreakevenCurve.Size = New System.Drawing.Size(246, 16)
        Me.lblBreakevenCurve.TabIndex = 110
        Me.lblBreakevenCurve.Text = "Breakeven Curve"
        '
        'lblLossCurve
        '
        Me.lblLossCurve.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLossCurve.Location = New System.Drawing.Point(6, 66)
        Me.lblLossCurve.Name = "lblLossCurve"
        Me.lblLossCurve.Size = New System.Drawing.Size(246, 16)
        Me.lblLossCurve.TabIndex = 113
        Me.lblLossCurve.Text = "Loss Curve"
        '
        'fraColors
        '
        Me.fraColors.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraColors.Controls.Add(Me.cmdColorTitleText)
        Me.fraColors.Controls.Add(Me.lblColorTitleText)
        Me.fraColors.Controls.Add(Me.lblTitleText)
        Me.fraColors.Controls.Add(Me.lblTPMarkersBrokerage)
        Me.fraColors.Controls.Add(Me.cmdColorTPMarkersBrokerage)
        Me.fraColors.Controls.Add(Me.lblColorTPMarkersBrokerage)
        Me.fraColors.Controls.Add(Me.cmdColorTPMarkersStrategies)
        Me.fraColors.Controls.Add(Me.lblColorTPMarkersStrategies)
        Me.fraColors.Controls.Add(Me.lblTPMarkersStrategies)
        Me.fraColors.Controls.Add(Me.cmdColorVolumeDown)
        Me.fraColors.Controls.Add(Me.lblColorVolumeDown)
        Me.fraColors.Controls.Add(Me.lblVolumeDown)
        Me.fraColors.Controls.Add(Me.cmdColorBarEdgeDown)
        Me.fraColors.Controls.Add(Me.lblColorBarEdgeDown)
        Me.fraColors.Controls.Add(Me.lblBarEdgeDown)
        Me.fraColors.Controls.Add(Me.cmdColorBTMarks)
        Me.fraColors.Controls.Add(Me.cmdColorDivider)
        Me.fraColors.Controls.Add(Me.cmdColorGrid)
        Me.fraColors.Controls.Add(Me.cmdColorVolumeUp)
        Me.fraColors.Controls.Add(Me.cmdColorBarEdgeUp)
        Me.fraColors.Controls.Add(Me.cmdColorPriceDownBar)
        Me.fraColors.Controls.Add(Me.cmdColorPriceUpBar)
        Me.fraColors.Controls.Add(Me.cmdColorDataValuesText)
        Me.fraColors.Controls.Add(Me.cmdColorRTStatsText)
        Me.fraColors.Controls.Add(Me.cmdColorText)
        Me.fraColors.Controls.Add(Me.cmdColorDataValuesBackground)
        Me.fraColors.Controls.Add(Me.lblColorBTMarks)
        Me.fraColors.Controls.Add(Me.lblColorDivider)
        Me.fraColors.Controls.Add(Me.lblColorGrid)
        Me.fraColors.Controls.Add(Me.lblColorVolumeUp)
        Me.fraColors.Controls.Add(Me.lblColorBarEdgeUp)
        Me.fraColors.Controls.Add(Me.lblColorPriceDownBar)
        Me.fraColors.Controls.Add(Me.lblColorPriceUpBar)
        Me.fraColors.Controls.Add(Me.lblColorDataValuesText)
        Me.fraColors.Controls.Add(Me.lblColorRTStatsText)
        Me.fraColors.Controls.Add(Me.lblColorDataValuesBackground)
        Me.fraColors.Controls.Add(Me.lblColorText)
        Me.fraColors.Controls.Add(Me.lblDataValuesBackground)
        Me.fraColors.Controls.Add(Me.lblText)
        Me.fraColors.Controls.Add(Me.lblRTStatsText)
        Me.fraColors.Controls.Add(Me.lblDataValuesText)
        Me.fraColors.Controls.Add(Me.lblPriceUpBar)
        Me.fraColors.Controls.Add(Me.lblPriceDownBar)
        Me.fraColors.Controls.Add(Me.lblBarEdgeUp)
        Me.fraColors.Controls.Add(Me.lblVolumeUp)
        Me.fraColors.Controls.Add(Me.lblGrid)
        Me.fraColors.Controls.Add(Me.lblBTMarks)
        Me.fraColors.Controls.Add(Me.lblDivider)
        Me.fraColors.Controls.Add(Me.cmdColorBackgroundStatistics)
        Me.fraColors.Controls.Add(Me.lblColorBackgroundStatistics)
        Me.fraColors.Controls.Add(Me.lblBackgroundStatistics)
        Me.fraColors.Controls.Add(Me.cmdColorBackground)
        Me.fraColors.Controls.Add(Me.lblColorBackground)
        Me.fraColors.Controls.Add(Me.lblBackground)
        Me.fraColors.Location = New System.Drawing.Point(4, 0)
        Me.fraColors.MinimumSize = New System.Drawing.Size(376, 431)
        Me.fraColors.Name = "fraColors"
        Me.fraColors.Size = New System.Drawing.Size(376, 451)
        Me.fraColors.TabIndex = 2
        Me.fraColors.TabStop = False
        Me.fraColors.Text = "Colors"
        '
        'cmdColorTitleText
        '
        Me.cmdColorTitleText.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorTitleText.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorTitleText.Location = New System.Drawing.Point(348, 424)
        Me.cmdColorTitleText.Name = "cmdColorTitleText"
        Me.cmdColorTitleText.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorTitleText.TabIndex = 106
        Me.cmdColorTitleText.Text = "..."
        '
        'lblColorTitleText
        '
        Me.lblColorTitleText.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorTitleText.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorTitleText.Location = New System.Drawing.Point(260, 424)
        Me.lblColorTitleText.Name = "lblColorTitleText"
        Me.lblColorTitleText.Size = New System.Drawing.Size(84, 22)
        Me.lblColorTitleText.TabIndex = 105
        Me.lblColorTitleText.Text = "Color"
        '
        'lblTitleText
        '
        Me.lblTitleText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitleText.Location = New System.Drawing.Point(8, 427)
        Me.lblTitleText.Name = "lblTitleText"
        Me.lblTitleText.Size = New System.Drawing.Size(246, 16)
        Me.lblTitleText.TabIndex = 104
        Me.lblTitleText.Text = "Title Text"
        '
        'lblTPMarkersBrokerage
        '
        Me.lblTPMarkersBrokerage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTPMarkersBrokerage.Location = New System.Drawing.Point(8, 403)
        Me.lblTPMarkersBrokerage.Name = "lblTPMarkersBrokerage"
        Me.lblTPMarkersBrokerage.Size = New System.Drawing.Size(246, 16)
        Me.lblTPMarkersBrokerage.TabIndex = 103
        Me.lblTPMarkersBrokerage.Text = "Trade Plan Markers in Brokerage"
        '
        'cmdColorTPMarkersBrokerage
        '
        Me.cmdColorTPMarkersBrokerage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorTPMarkersBrokerage.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorTPMarkersBrokerage.Location = New System.Drawing.Point(348, 400)
        Me.cmdColorTPMarkersBrokerage.Name = "cmdColorTPMarkersBrokerage"
        Me.cmdColorTPMarkersBrokerage.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorTPMarkersBrokerage.TabIndex = 102
        Me.cmdColorTPMarkersBrokerage.Text = "..."
        '
        'lblColorTPMarkersBrokerage
        '
        Me.lblColorTPMarkersBrokerage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorTPMarkersBrokerage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorTPMarkersBrokerage.Location = New System.Drawing.Point(260, 400)
        Me.lblColorTPMarkersBrokerage.Name = "lblColorTPMarkersBrokerage"
        Me.lblColorTPMarkersBrokerage.Size = New System.Drawing.Size(84, 22)
        Me.lblColorTPMarkersBrokerage.TabIndex = 101
        Me.lblColorTPMarkersBrokerage.Text = "Color"
        '
        'cmdColorTPMarkersStrategies
        '
        Me.cmdColorTPMarkersStrategies.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorTPMarkersStrategies.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorTPMarkersStrategies.Location = New System.Drawing.Point(348, 376)
        Me.cmdColorTPMarkersStrategies.Name = "cmdColorTPMarkersStrategies"
        Me.cmdColorTPMarkersStrategies.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorTPMarkersStrategies.TabIndex = 100
        Me.cmdColorTPMarkersStrategies.Text = "..."
        '
        'lblColorTPMarkersStrategies
        '
        Me.lblColorTPMarkersStrategies.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorTPMarkersStrategies.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorTPMarkersStrategies.Location = New System.Drawing.Point(260, 376)
        Me.lblColorTPMarkersStrategies.Name = "lblColorTPMarkersStrategies"
        Me.lblColorTPMarkersStrategies.Size = New System.Drawing.Size(84, 22)
        Me.lblColorTPMarkersStrategies.TabIndex = 99
        Me.lblColorTPMarkersStrategies.Text = "Color"
        '
        'lblTPMarkersStrategies
        '
        Me.lblTPMarkersStrategies.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTPMarkersStrategies.Location = New System.Drawing.Point(8, 379)
        Me.lblTPMarkersStrategies.Name = "lblTPMarkersStrategies"
        Me.lblTPMarkersStrategies.Size = New System.Drawing.Size(246, 16)
        Me.lblTPMarkersStrategies.TabIndex = 98
        Me.lblTPMarkersStrategies.Text = "Trade Plan Markers in Strategies"
        '
        'cmdColorVolumeDown
        '
        Me.cmdColorVolumeDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorVolumeDown.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorVolumeDown.Location = New System.Drawing.Point(348, 280)
        Me.cmdColorVolumeDown.Name = "cmdColorVolumeDown"
        Me.cmdColorVolumeDown.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorVolumeDown.TabIndex = 34
        Me.cmdColorVolumeDown.Text = "..."
        '
        'lblColorVolumeDown
        '
        Me.lblColorVolumeDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorVolumeDown.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorVolumeDown.Location = New System.Drawing.Point(260, 280)
        Me.lblColorVolumeDown.Name = "lblColorVolumeDown"
        Me.lblColorVolumeDown.Size = New System.Drawing.Size(84, 22)
        Me.lblColorVolumeDown.TabIndex = 33
        Me.lblColorVolumeDown.Text = "Color"
        '
        'lblVolumeDown
        '
        Me.lblVolumeDown.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblVolumeDown.Location = New System.Drawing.Point(8, 283)
        Me.lblVolumeDown.Name = "lblVolumeDown"
        Me.lblVolumeDown.Size = New System.Drawing.Size(246, 16)
        Me.lblVolumeDown.TabIndex = 32
        Me.lblVolumeDown.Text = "Volume Down"
        '
        'cmdColorBarEdgeDown
        '
        Me.cmdColorBarEdgeDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorBarEdgeDown.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorBarEdgeDown.Location = New System.Drawing.Point(348, 232)
        Me.cmdColorBarEdgeDown.Name = "cmdColorBarEdgeDown"
        Me.cmdColorBarEdgeDown.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorBarEdgeDown.TabIndex = 28
        Me.cmdColorBarEdgeDown.Text = "..."
        '
        'lblColorBarEdgeDown
        '
        Me.lblColorBarEdgeDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorBarEdgeDown.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorBarEdgeDown.Location = New System.Drawing.Point(260, 232)
        Me.lblColorBarEdgeDown.Name = "lblColorBarEdgeDown"
        Me.lblColorBarEdgeDown.Size = New System.Drawing.Size(84, 22)
        Me.lblColorBarEdgeDown.TabIndex = 27
        Me.lblColorBarEdgeDown.Text = "Color"
        '
        'lblBarEdgeDown
        '
        Me.lblBarEdgeDown.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBarEdgeDown.Location = New System.Drawing.Point(8, 235)
        Me.lblBarEdgeDown.Name = "lblBarEdgeDown"
        Me.lblBarEdgeDown.Size = New System.Drawing.Size(246, 16)
        Me.lblBarEdgeDown.TabIndex = 97
        Me.lblBarEdgeDown.Text = "Bar Edge Down"
        '
        'cmdColorBTMarks
        '
        Me.cmdColorBTMarks.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorBTMarks.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorBTMarks.Location = New System.Drawing.Point(348, 352)
        Me.cmdColorBTMarks.Name = "cmdColorBTMarks"
        Me.cmdColorBTMarks.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorBTMarks.TabIndex = 43
        Me.cmdColorBTMarks.Text = "..."
        '
        'cmdColorDivider
        '
        Me.cmdColorDivider.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorDivider.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorDivider.Location = New System.Drawing.Point(348, 328)
        Me.cmdColorDivider.Name = "cmdColorDivider"
        Me.cmdColorDivider.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorDivider.TabIndex = 40
        Me.cmdColorDivider.Text = "..."
        '
        'cmdColorGrid
        '
        Me.cmdColorGrid.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorGrid.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorGrid.Location = New System.Drawing.Point(348, 304)
        Me.cmdColorGrid.Name = "cmdColorGrid"
        Me.cmdColorGrid.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorGrid.TabIndex = 37
        Me.cmdColorGrid.Text = "..."
        '
        'cmdColorVolumeUp
        '
        Me.cmdColorVolumeUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorVolumeUp.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorVolumeUp.Location = New System.Drawing.Point(348, 256)
        Me.cmdColorVolumeUp.Name = "cmdColorVolumeUp"
        Me.cmdColorVolumeUp.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorVolumeUp.TabIndex = 31
        Me.cmdColorVolumeUp.Text = "..."
        '
        'cmdColorBarEdgeUp
        '
        Me.cmdColorBarEdgeUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorBarEdgeUp.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorBarEdgeUp.Location = New System.Drawing.Point(348, 208)
        Me.cmdColorBarEdgeUp.Name = "cmdColorBarEdgeUp"
        Me.cmdColorBarEdgeUp.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorBarEdgeUp.TabIndex = 26
        Me.cmdColorBarEdgeUp.Text = "..."
        '
        'cmdColorPriceDownBar
        '
        Me.cmdColorPriceDownBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorPriceDownBar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorPriceDownBar.Location = New System.Drawing.Point(348, 184)
        Me.cmdColorPriceDownBar.Name = "cmdColorPriceDownBar"
        Me.cmdColorPriceDownBar.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorPriceDownBar.TabIndex = 23
        Me.cmdColorPriceDownBar.Text = "..."
        '
        'cmdColorPriceUpBar
        '
        Me.cmdColorPriceUpBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorPriceUpBar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorPriceUpBar.Location = New System.Drawing.Point(348, 160)
        Me.cmdColorPriceUpBar.Name = "cmdColorPriceUpBar"
        Me.cmdColorPriceUpBar.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorPriceUpBar.TabIndex = 20
        Me.cmdColorPriceUpBar.Text = "..."
        '
        'cmdColorDataValuesText
        '
        Me.cmdColorDataValuesText.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorDataValuesText.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorDataValuesText.Location = New System.Drawing.Point(348, 136)
        Me.cmdColorDataValuesText.Name = "cmdColorDataValuesText"
        Me.cmdColorDataValuesText.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorDataValuesText.TabIndex = 17
        Me.cmdColorDataValuesText.Text = "..."
        '
        'cmdColorRTStatsText
        '
        Me.cmdColorRTStatsText.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorRTStatsText.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorRTStatsText.Location = New System.Drawing.Point(348, 112)
        Me.cmdColorRTStatsText.Name = "cmdColorRTStatsText"
        Me.cmdColorRTStatsText.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorRTStatsText.TabIndex = 14
        Me.cmdColorRTStatsText.Text = "..."
        '
        'cmdColorText
        '
        Me.cmdColorText.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorText.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorText.Location = New System.Drawing.Point(348, 88)
        Me.cmdColorText.Name = "cmdColorText"
        Me.cmdColorText.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorText.TabIndex = 11
        Me.cmdColorText.Text = "..."
        '
        'cmdColorDataValuesBackground
        '
        Me.cmdColorDataValuesBackground.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorDataValuesBackground.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorDataValuesBackground.Location = New System.Drawing.Point(348, 64)
        Me.cmdColorDataValuesBackground.Name = "cmdColorDataValuesBackground"
        Me.cmdColorDataValuesBackground.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorDataValuesBackground.TabIndex = 8
        Me.cmdColorDataValuesBackground.Text = "..."
        '
        'lblColorBTMarks
        '
        Me.lblColorBTMarks.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorBTMarks.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorBTMarks.Location = New System.Drawing.Point(260, 352)
        Me.lblColorBTMarks.Name = "lblColorBTMarks"
        Me.lblColorBTMarks.Size = New System.Drawing.Size(84, 22)
        Me.lblColorBTMarks.TabIndex = 42
        Me.lblColorBTMarks.Text = "Color"
        '
        'lblColorDivider
        '
        Me.lblColorDivider.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorDivider.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorDivider.Location = New System.Drawing.Point(260, 328)
        Me.lblColorDivider.Name = "lblColorDivider"
        Me.lblColorDivider.Size = New System.Drawing.Size(84, 22)
        Me.lblColorDivider.TabIndex = 39
        Me.lblColorDivider.Text = "Color"
        '
        'lblColorGrid
        '
        Me.lblColorGrid.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorGrid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorGrid.Location = New System.Drawing.Point(260, 304)
        Me.lblColorGrid.Name = "lblColorGrid"
        Me.lblColorGrid.Size = New System.Drawing.Size(84, 22)
        Me.lblColorGrid.TabIndex = 36
        Me.lblColorGrid.Text = "Color"
        '
        'lblColorVolumeUp
        '
        Me.lblColorVolumeUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorVolumeUp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorVolumeUp.Location = New System.Drawing.Point(260, 256)
        Me.lblColorVolumeUp.Name = "lblColorVolumeUp"
        Me.lblColorVolumeUp.Size = New System.Drawing.Size(84, 22)
        Me.lblColorVolumeUp.TabIndex = 30
        Me.lblColorVolumeUp.Text = "Color"
        '
        'lblColorBarEdgeUp
        '
        Me.lblColorBarEdgeUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorBarEdgeUp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorBarEdgeUp.Location = New System.Drawing.Point(260, 208)
        Me.lblColorBarEdgeUp.Name = "lblColorBarEdgeUp"
        Me.lblColorBarEdgeUp.Size = New System.Drawing.Size(84, 22)
        Me.lblColorBarEdgeUp.TabIndex = 25
        Me.lblColorBarEdgeUp.Text = "Color"
        '
        'lblColorPriceDownBar
        '
        Me.lblColorPriceDownBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorPriceDownBar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorPriceDownBar.Location = New System.Drawing.Point(260, 184)
        Me.lblColorPriceDownBar.Name = "lblColorPriceDownBar"
        Me.lblColorPriceDownBar.Size = New System.Drawing.Size(84, 22)
        Me.lblColorPriceDownBar.TabIndex = 22
        Me.lblColorPriceDownBar.Text = "Color"
        '
        'lblColorPriceUpBar
        '
        Me.lblColorPriceUpBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorPriceUpBar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorPriceUpBar.Location = New System.Drawing.Point(260, 160)
        Me.lblColorPriceUpBar.Name = "lblColorPriceUpBar"
        Me.lblColorPriceUpBar.Size = New System.Drawing.Size(84, 22)
        Me.lblColorPriceUpBar.TabIndex = 19
        Me.lblColorPriceUpBar.Text = "Color"
        '
        'lblColorDataValuesText
        '
        Me.lblColorDataValuesText.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorDataValuesText.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorDataValuesText.Location = New System.Drawing.Point(260, 136)
        Me.lblColorDataValuesText.Name = "lblColorDataValuesText"
        Me.lblColorDataValuesText.Size = New System.Drawing.Size(84, 22)
        Me.lblColorDataValuesText.TabIndex = 16
        Me.lblColorDataValuesText.Text = "Color"
        '
        'lblColorRTStatsText
        '
        Me.lblColorRTStatsText.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorRTStatsText.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorRTStatsText.Location = New System.Drawing.Point(260, 112)
        Me.lblColorRTStatsText.Name = "lblColorRTStatsText"
        Me.lblColorRTStatsText.Size = New System.Drawing.Size(84, 22)
        Me.lblColorRTStatsText.TabIndex = 13
        Me.lblColorRTStatsText.Text = "Color"
        '
        'lblColorDataValuesBackground
        '
        Me.lblColorDataValuesBackground.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorDataValuesBackground.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorDataValuesBackground.Location = New System.Drawing.Point(260, 64)
        Me.lblColorDataValuesBackground.Name = "lblColorDataValuesBackground"
        Me.lblColorDataValuesBackground.Size = New System.Drawing.Size(84, 22)
        Me.lblColorDataValuesBackground.TabIndex = 7
        Me.lblColorDataValuesBackground.Text = "Color"
        '
        'lblColorText
        '
        Me.lblColorText.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorText.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorText.Location = New System.Drawing.Point(260, 88)
        Me.lblColorText.Name = "lblColorText"
        Me.lblColorText.Size = New System.Drawing.Size(84, 22)
        Me.lblColorText.TabIndex = 10
        Me.lblColorText.Text = "Color"
        '
        'lblDataValuesBackground
        '
        Me.lblDataValuesBackground.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDataValuesBackground.Location = New System.Drawing.Point(8, 67)
        Me.lblDataValuesBackground.Name = "lblDataValuesBackground"
        Me.lblDataValuesBackground.Size = New System.Drawing.Size(246, 16)
        Me.lblDataValuesBackground.TabIndex = 6
        Me.lblDataValuesBackground.Text = "Background Datavalues Window"
        '
        'lblText
        '
        Me.lblText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblText.Location = New System.Drawing.Point(8, 91)
        Me.lblText.Name = "lblText"
        Me.lblText.Size = New System.Drawing.Size(246, 16)
        Me.lblText.TabIndex = 9
        Me.lblText.Text = "Text"
        '
        'lblRTStatsText
        '
        Me.lblRTStatsText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRTStatsText.Location = New System.Drawing.Point(8, 115)
        Me.lblRTStatsText.Name = "lblRTStatsText"
        Me.lblRTStatsText.Size = New System.Drawing.Size(246, 16)
        Me.lblRTStatsText.TabIndex = 12
        Me.lblRTStatsText.Text = "Text Statistic fields"
        '
        'lblDataValuesText
        '
        Me.lblDataValuesText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDataValuesText.Location = New System.Drawing.Point(8, 139)
        Me.lblDataValuesText.Name = "lblDataValuesText"
        Me.lblDataValuesText.Size = New System.Drawing.Size(246, 16)
        Me.lblDataValuesText.TabIndex = 15
        Me.lblDataValuesText.Text = "Text Data values window"
        '
        'lblPriceUpBar
        '
        Me.lblPriceUpBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPriceUpBar.Location = New System.Drawing.Point(8, 163)
        Me.lblPriceUpBar.Name = "lblPriceUpBar"
        Me.lblPriceUpBar.Size = New System.Drawing.Size(246, 16)
        Me.lblPriceUpBar.TabIndex = 18
        Me.lblPriceUpBar.Text = "Bar Up"
        '
        'lblPriceDownBar
        '
        Me.lblPriceDownBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPriceDownBar.Location = New System.Drawing.Point(8, 187)
        Me.lblPriceDownBar.Name = "lblPriceDownBar"
        Me.lblPriceDownBar.Size = New System.Drawing.Size(246, 16)
        Me.lblPriceDownBar.TabIndex = 21
        Me.lblPriceDownBar.Text = "Bar Down"
        '
        'lblBarEdgeUp
        '
        Me.lblBarEdgeUp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBarEdgeUp.Location = New System.Drawing.Point(8, 211)
        Me.lblBarEdgeUp.Name = "lblBarEdgeUp"
        Me.lblBarEdgeUp.Size = New System.Drawing.Size(246, 16)
        Me.lblBarEdgeUp.TabIndex = 24
        Me.lblBarEdgeUp.Text = "Bar Edge Up"
        '
        'lblVolumeUp
        '
        Me.lblVolumeUp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblVolumeUp.Location = New System.Drawing.Point(8, 259)
        Me.lblVolumeUp.Name = "lblVolumeUp"
        Me.lblVolumeUp.Size = New System.Drawing.Size(246, 16)
        Me.lblVolumeUp.TabIndex = 29
        Me.lblVolumeUp.Text = "Volume Up"
        '
        'lblGrid
        '
        Me.lblGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblGrid.Location = New System.Drawing.Point(8, 307)
        Me.lblGrid.Name = "lblGrid"
        Me.lblGrid.Size = New System.Drawing.Size(246, 16)
        Me.lblGrid.TabIndex = 35
        Me.lblGrid.Text = "Grid"
        '
        'lblBTMarks
        '
        Me.lblBTMarks.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBTMarks.Location = New System.Drawing.Point(8, 355)
        Me.lblBTMarks.Name = "lblBTMarks"
        Me.lblBTMarks.Size = New System.Drawing.Size(246, 16)
        Me.lblBTMarks.TabIndex = 41
        Me.lblBTMarks.Text = "Backtest Marks"
        '
        'lblDivider
        '
        Me.lblDivider.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDivider.Location = New System.Drawing.Point(8, 331)
        Me.lblDivider.Name = "lblDivider"
        Me.lblDivider.Size = New System.Drawing.Size(246, 16)
        Me.lblDivider.TabIndex = 38
        Me.lblDivider.Text = "Divider"
        '
        'cmdColorBackgroundStatistics
        '
        Me.cmdColorBackgroundStatistics.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorBackgroundStatistics.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorBackgroundStatistics.Location = New System.Drawing.Point(348, 40)
        Me.cmdColorBackgroundStatistics.Name = "cmdColorBackgroundStatistics"
        Me.cmdColorBackgroundStatistics.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorBackgroundStatistics.TabIndex = 5
        Me.cmdColorBackgroundStatistics.Text = "..."
        '
        'lblColorBackgroundStatistics
        '
        Me.lblColorBackgroundStatistics.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorBackgroundStatistics.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorBackgroundStatistics.Location = New System.Drawing.Point(260, 40)
        Me.lblColorBackgroundStatistics.Name = "lblColorBackgroundStatistics"
        Me.lblColorBackgroundStatistics.Size = New System.Drawing.Size(84, 22)
        Me.lblColorBackgroundStatistics.TabIndex = 4
        Me.lblColorBackgroundStatistics.Text = "Color"
        '
        'lblBackgroundStatistics
        '
        Me.lblBackgroundStatistics.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBackgroundStatistics.Location = New System.Drawing.Point(8, 43)
        Me.lblBackgroundStatistics.Name = "lblBackgroundStatistics"
        Me.lblBackgroundStatistics.Size = New System.Drawing.Size(246, 16)
        Me.lblBackgroundStatistics.TabIndex = 3
        Me.lblBackgroundStatistics.Text = "Background Statistics"
        '
        'cmdColorBackground
        '
        Me.cmdColorBackground.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdColorBackground.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorBackground.Location = New System.Drawing.Point(348, 16)
        Me.cmdColorBackground.Name = "cmdColorBackground"
        Me.cmdColorBackground.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorBackground.TabIndex = 2
        Me.cmdColorBackground.Text = "..."
        '
        'lblColorBackground
        '
        Me.lblColorBackground.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorBackground.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorBackground.Location = New System.Drawing.Point(260, 16)
        Me.lblColorBackground.Name = "lblColorBackground"
        Me.lblColorBackground.Size = New System.Drawing.Size(84, 22)
        Me.lblColorBackground.TabIndex = 1
        Me.lblColorBackground.Text = "Color"
        '
        'lblBackground
        '
        Me.lblBackground.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBackground.Location = New System.Drawing.Point(8, 19)
        Me.lblBackground.Name = "lblBackground"
        Me.lblBackground.Size = New System.Drawing.Size(246, 16)
        Me.lblBackground.TabIndex = 0
        Me.lblBackground.Text = "Background"
        '
        'cmdCopyToCustom
        '
        Me.cmdCopyToCustom.Location = New System.Drawing.Point(208, 3)
        Me.cmdCopyToCustom.Name = "cmdCopyToCustom"
        Me.cmdCopyToCustom.Size = New System.Drawing.Size(117, 22)
        Me.cmdCopyToCustom.TabIndex = 1
        Me.cmdCopyToCustom.Text = "Copy to Custom"
        Me.cmdCopyToCustom.UseVisualStyleBackColor = True
        '
        'cmbColorScheme
        '
        Me.cmbColorScheme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbColorScheme.Location = New System.Drawing.Point(85, 4)
        Me.cmbColorScheme.Name = "cmbColorScheme"
        Me.cmbColorScheme.Size = New System.Drawing.Size(116, 21)
        Me.cmbColorScheme.TabIndex = 0
        '
        'lblColorScheme
        '
        Me.lblColorScheme.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblColorScheme.Location = New System.Drawing.Point(4, 7)
        Me.lblColorScheme.Name = "lblColorScheme"
        Me.lblColorScheme.Size = New System.Drawing.Size(81, 18)
        Me.lblColorScheme.TabIndex = 0
        Me.lblColorScheme.Text = "Color Scheme:"
        '
        'tabColorCharts
        '
        Me.tabColorCharts.Controls.Add(Me.ctlLibrary)
        Me.tabColorCharts.Controls.Add(Me.tdbPanes)
        Me.tabColorCharts.Controls.Add(Me.cmdPaneMoveUpRule)
        Me.tabColorCharts.Controls.Add(Me.cmdPaneMoveDownRule)
        Me.tabColorCharts.Controls.Add(Me.cmdPaneDeleteRule)
        Me.tabColorCharts.Controls.Add(Me.cmdPaneAddRule)
        Me.tabColorCharts.Controls.Add(Me.cmdPaneEditRule)
        Me.tabColorCharts.Location = New System.Drawing.Point(4, 22)
        Me.tabColorCharts.Name = "tabColorCharts"
        Me.tabColorCharts.Size = New System.Drawing.Size(404, 513)
        Me.tabColorCharts.TabIndex = 7
        Me.tabColorCharts.Text = "Color Charts"
        Me.tabColorCharts.UseVisualStyleBackColor = True
        '
        'ctlLibrary
        '
        Me.ctlLibrary.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlLibrary.ButtonText = "&Library"
        Me.ctlLibrary.ContextMenu = Me.mnuLibrary
        Me.ctlLibrary.Location = New System.Drawing.Point(340, 448)
        Me.ctlLibrary.Name = "ctlLibrary"
        Me.ctlLibrary.Size = New System.Drawing.Size(64, 24)
        Me.ctlLibrary.TabIndex = 29
        Me.ctlLibrary.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tdbPanes
        '
        Me.tdbPanes.AllowColSelect = False
        Me.tdbPanes.AllowSort = False
        Me.tdbPanes.AllowUpdate = False
        Me.tdbPanes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbPanes.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbPanes.ContextMenu = Me.mnuColorCharts
        Me.tdbPanes.Cursor = System.Windows.Forms.Cursors.Default
        Me.tdbPanes.ExtendRightColumn = True
        Me.tdbPanes.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Off
        Me.tdbPanes.GroupByAreaVisible = False
        Me.tdbPanes.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbPanes.Images.Add(CType(resources.GetObject("tdbPanes.Images"), System.Drawing.Image))
        Me.tdbPanes.Location = New System.Drawing.Point(4, 4)
        Me.tdbPanes.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbPanes.Name = "tdbPanes"
        Me.tdbPanes.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbPanes.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbPanes.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbPanes.PrintInfo.PageSettings = CType(resources.GetObject("tdbPanes.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbPanes.RecordSelectors = False
        Me.tdbPanes.RowDivider.Color = System.Drawing.Color.DarkGray
        Me.tdbPanes.RowDivider.Style = C1.Win.C1TrueDBGrid.LineStyleEnum.None
        Me.tdbPanes.Size = New System.Drawing.Size(332, 468)
        Me.tdbPanes.TabIndex = 1
        Me.tdbPanes.Text = "C1TrueDBGrid1"
        Me.tdbPanes.PropBag = resources.GetString("tdbPanes.PropBag")
        '
        'mnuColorCharts
        '
        Me.mnuColorCharts.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.muiAddColorChartRule, Me.muiEditColorChartRule, Me.muiDeleteColorChartRule, Me.muiColorChartRuleSeperator, Me.muiMoveUpColorChartRule, Me.muiMoveDownColorChartRule})
        '
        'muiAddColorChartRule
        '
        Me.muiAddColorChartRule.Index = 0
        Me.muiAddColorChartRule.Text = "Add"
        '
        'muiEditColorChartRule
        '
        Me.muiEditColorChartRule.Index = 1
        Me.muiEditColorChartRule.Text = "Edit"
        '
        'muiDeleteColorChartRule
        '
        Me.muiDeleteColorChartRule.Index = 2
        Me.muiDeleteColorChartRule.Text = "Delete"
        '
        'muiColorChartRuleSeperator
        '
        Me.muiColorChartRuleSeperator.Index = 3
        Me.muiColorChartRuleSeperator.Text = "-"
        '
        'muiMoveUpColorChartRule
        '
        Me.muiMoveUpColorChartRule.Index = 4
        Me.muiMoveUpColorChartRule.Text = "Move Up"
        '
        'muiMoveDownColorChartRule
        '
        Me.muiMoveDownColorChartRule.Index = 5
        Me.muiMoveDownColorChartRule.Text = "Move Down"
        '
        'cmdPaneMoveUpRule
        '
        Me.cmdPaneMoveUpRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPaneMoveUpRule.Enabled = False
        Me.cmdPaneMoveUpRule.Location = New System.Drawing.Point(340, 112)
        Me.cmdPaneMoveUpRule.Name = "cmdPaneMoveUpRule"
        Me.cmdPaneMoveUpRule.Size = New System.Drawing.Size(64, 24)
        Me.cmdPaneMoveUpRule.TabIndex = 6
        Me.cmdPaneMoveUpRule.Text = "&Up"
        '
        'cmdPaneMoveDownRule
        '
        Me.cmdPaneMoveDownRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPaneMoveDownRule.ContextMenu = Me.mnuColorCharts
        Me.cmdPaneMoveDownRule.Enabled = False
        Me.cmdPaneMoveDownRule.Location = New System.Drawing.Point(340, 140)
        Me.cmdPaneMoveDownRule.Name = "cmdPaneMoveDownRule"
        Me.cmdPaneMoveDownRule.Size = New System.Drawing.Size(64, 24)
        Me.cmdPaneMoveDownRule.TabIndex = 5
        Me.cmdPaneMoveDownRule.Text = "Do&wn"
        '
        'cmdPaneDeleteRule
        '
        Me.cmdPaneDeleteRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPaneDeleteRule.Enabled = False
        Me.cmdPaneDeleteRule.Location = New System.Drawing.Point(340, 60)
        Me.cmdPaneDeleteRule.Name = "cmdPaneDeleteRule"
        Me.cmdPaneDeleteRule.Size = New System.Drawing.Size(64, 24)
        Me.cmdPaneDeleteRule.TabIndex = 4
        Me.cmdPaneDeleteRule.Text = "&Delete"
        '
        'cmdPaneAddRule
        '
        Me.cmdPaneAddRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPaneAddRule.Location = New System.Drawing.Point(340, 4)
        Me.cmdPaneAddRule.Name = "cmdPaneAddRule"
        Me.cmdPaneAddRule.Size = New System.Drawing.Size(64, 24)
        Me.cmdPaneAddRule.TabIndex = 3
        Me.cmdPaneAddRule.Text = "&Add"
        '
        'cmdPaneEditRule
        '
        Me.cmdPaneEditRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPaneEditRule.Enabled = False
        Me.cmdPaneEditRule.Location = New System.Drawing.Point(340, 32)
        Me.cmdPaneEditRule.Name = "cmdPaneEditRule"
        Me.cmdPaneEditRule.Size = New System.Drawing.Size(64, 24)
        Me.cmdPaneEditRule.TabIndex = 2
        Me.cmdPaneEditRule.Text = "&Edit"
        '
        'tabIndicators
        '
        Me.tabIndicators.Controls.Add(Me.cmdDuplicateIndicator)
        Me.tabIndicators.Controls.Add(Me.cmdAllIndicatorsOff)
        Me.tabIndicators.Controls.Add(Me.cmdEditIndicator)
        Me.tabIndicators.Controls.Add(Me.tdbIndicators)
        Me.tabIndicators.Location = New System.Drawing.Point(4, 22)
        Me.tabIndicators.Name = "tabIndicators"
        Me.tabIndicators.Size = New System.Drawing.Size(404, 513)
        Me.tabIndicators.TabIndex = 2
        Me.tabIndicators.Text = "Indicators"
        Me.tabIndicators.UseVisualStyleBackColor = True
        '
        'cmdDuplicateIndicator
        '
        Me.cmdDuplicateIndicator.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDuplicateIndicator.Location = New System.Drawing.Point(340, 32)
        Me.cmdDuplicateIndicator.Name = "cmdDuplicateIndicator"
        Me.cmdDuplicateIndicator.Size = New System.Drawing.Size(64, 24)
        Me.cmdDuplicateIndicator.TabIndex = 3
        Me.cmdDuplicateIndicator.Text = "&Duplicate"
        '
        'cmdAllIndicatorsOff
        '
        Me.cmdAllIndicatorsOff.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAllIndicatorsOff.Location = New System.Drawing.Point(340, 448)
        Me.cmdAllIndicatorsOff.Name = "cmdAllIndicatorsOff"
        Me.cmdAllIndicatorsOff.Size = New System.Drawing.Size(64, 24)
        Me.cmdAllIndicatorsOff.TabIndex = 2
        Me.cmdAllIndicatorsOff.Text = "&All Off"
        '
        'cmdEditIndicator
        '
        Me.cmdEditIndicator.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEditIndicator.Location = New System.Drawing.Point(340, 4)
        Me.cmdEditIndicator.Name = "cmdEditIndicator"
        Me.cmdEditIndicator.Size = New System.Drawing.Size(64, 24)
        Me.cmdEditIndicator.TabIndex = 1
        Me.cmdEditIndicator.Text = "&Edit"
        '
        'tdbIndicators
        '
        Me.tdbIndicators.AllowColMove = False
        Me.tdbIndicators.AllowRowSelect = False
        Me.tdbIndicators.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbIndicators.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbIndicators.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Off
        Me.tdbIndicators.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbIndicators.Images.Add(CType(resources.GetObject("tdbIndicators.Images"), System.Drawing.Image))
        Me.tdbIndicators.Location = New System.Drawing.Point(4, 4)
        Me.tdbIndicators.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbIndicators.Name = "tdbIndicators"
        Me.tdbIndicators.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbIndicators.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbIndicators.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbIndicators.PrintInfo.PageSettings = CType(resources.GetObject("tdbIndicators.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbIndicators.RecordSelectors = False
        Me.tdbIndicators.Size = New System.Drawing.Size(332, 468)
        Me.tdbIndicators.TabIndex = 0
        Me.tdbIndicators.Text = "C1TrueDBGrid1"
        Me.tdbIndicators.PropBag = resources.GetString("tdbIndicators.PropBag")
        '
        'tabSystems
        '
        Me.tabSystems.Controls.Add(Me.cmdDuplicateSystem)
        Me.tabSystems.Controls.Add(Me.cmdAllSystemsOff)
        Me.tabSystems.Controls.Add(Me.cmdEditSystem)
        Me.tabSystems.Controls.Add(Me.tdbSystems)
        Me.tabSystems.Location = New System.Drawing.Point(4, 22)
        Me.tabSystems.Name = "tabSystems"
        Me.tabSystems.Size = New System.Drawing.Size(404, 513)
        Me.tabSystems.TabIndex = 3
        Me.tabSystems.Text = "Systems"
        Me.tabSystems.UseVisualStyleBackColor = True
        '
        'cmdDuplicateSystem
        '
        Me.cmdDuplicateSystem.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDuplicateSystem.Location = New System.Drawing.Point(340, 32)
        Me.cmdDuplicateSystem.Name = "cmdDuplicateSystem"
        Me.cmdDuplicateSystem.Size = New System.Drawing.Size(64, 24)
        Me.cmdDuplicateSystem.TabIndex = 4
        Me.cmdDuplicateSystem.Text = "&Duplicate"
        '
        'cmdAllSystemsOff
        '
        Me.cmdAllSystemsOff.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAllSystemsOff.Location = New System.Drawing.Point(340, 448)
        Me.cmdAllSystemsOff.Name = "cmdAllSystemsOff"
        Me.cmdAllSystemsOff.Size = New System.Drawing.Size(64, 24)
        Me.cmdAllSystemsOff.TabIndex = 3
        Me.cmdAllSystemsOff.Text = "&All Off"
        '
        'cmdEditSystem
        '
        Me.cmdEditSystem.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEditSystem.Location = New System.Drawing.Point(340, 4)
        Me.cmdEditSystem.Name = "cmdEditSystem"
        Me.cmdEditSystem.Size = New System.Drawing.Size(64, 24)
        Me.cmdEditSystem.TabIndex = 1
        Me.cmdEditSystem.Text = "&Edit"
        '
        'tdbSystems
        '
        Me.tdbSystems.AllowRowSelect = False
        Me.tdbSystems.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbSystems.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbSystems.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Off
        Me.tdbSystems.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbSystems.Images.Add(CType(resources.GetObject("tdbSystems.Images"), System.Drawing.Image))
        Me.tdbSystems.Location = New System.Drawing.Point(4, 4)
        Me.tdbSystems.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbSystems.Name = "tdbSystems"
        Me.tdbSystems.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbSystems.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbSystems.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbSystems.PrintInfo.PageSettings = CType(resources.GetObject("tdbSystems.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbSystems.RecordSelectors = False
        Me.tdbSystems.Size = New System.Drawing.Size(332, 468)
        Me.tdbSystems.TabIndex = 0
        Me.tdbSystems.Text = "C1TrueDBGrid1"
        Me.tdbSystems.PropBag = resources.GetString("tdbSystems.PropBag")
        '
        'tabTrades
        '
        Me.tabTrades.Controls.Add(Me.chkPlotVotedSignals)
        Me.tabTrades.Controls.Add(Me.fraStopLineStyles)
        Me.tabTrades.Controls.Add(Me.chkShowAllReinforcedSignals)
        Me.tabTrades.Controls.Add(Me.chkShowExitDelays)
        Me.tabTrades.Controls.Add(Me.chkShowEntryDelays)
        Me.tabTrades.Controls.Add(Me.chkShowExitCodes)
        Me.tabTrades.Controls.Add(Me.chkShowStops)
        Me.tabTrades.Location = New System.Drawing.Point(4, 22)
        Me.tabTrades.Name = "tabTrades"
        Me.tabTrades.Size = New System.Drawing.Size(404, 513)
        Me.tabTrades.TabIndex = 5
        Me.tabTrades.Text = "Trades"
        Me.tabTrades.UseVisualStyleBackColor = True
        '
        'chkPlotVotedSignals
        '
        Me.chkPlotVotedSignals.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkPlotVotedSignals.Location = New System.Drawing.Point(8, 6)
        Me.chkPlotVotedSignals.Name = "chkPlotVotedSignals"
        Me.chkPlotVotedSignals.Size = New System.Drawing.Size(392, 20)
        Me.chkPlotVotedSignals.TabIndex = 8
        Me.chkPlotVotedSignals.Text = "Plot Voted Signals in Chart"
        Me.chkPlotVotedSignals.UseVisualStyleBackColor = True
        '
        'fraStopLineStyles
        '
        Me.fraStopLineStyles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraStopLineStyles.Controls.Add(Me.lblPlotFulcrums)
        Me.fraStopLineStyles.Controls.Add(Me.cmdEditFulcrum)
        Me.fraStopLineStyles.Controls.Add(Me.tdbStops)
        Me.fraStopLineStyles.Controls.Add(Me.cmdEditStop)
        Me.fraStopLineStyles.Location = New System.Drawing.Point(4, 126)
        Me.fraStopLineStyles.Name = "fraStopLineStyles"
        Me.fraStopLineStyles.Size = New System.Drawing.Size(396, 349)
        Me.fraStopLineStyles.TabIndex = 7
        Me.fraStopLineStyles.TabStop = False
        Me.fraStopLineStyles.Text = "Plot Properties for Stops"
        '
        'lblPlotFulcrums
        '
        Me.lblPlotFulcrums.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPlotFulcrums.Location = New System.Drawing.Point(4, 324)
        Me.lblPlotFulcrums.Name = "lblPlotFulcrums"
        Me.lblPlotFulcrums.Size = New System.Drawing.Size(264, 16)
        Me.lblPlotFulcrums.TabIndex = 10
        Me.lblPlotFulcrums.Text = "Plot Fulcrums on Chart"
        '
        'cmdEditFulcrum
        '
        Me.cmdEditFulcrum.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEditFulcrum.Location = New System.Drawing.Point(334, 320)
        Me.cmdEditFulcrum.Name = "cmdEditFulcrum"
        Me.cmdEditFulcrum.Size = New System.Drawing.Size(58, 24)
        Me.cmdEditFulcrum.TabIndex = 7
        Me.cmdEditFulcrum.Text = "&Edit"
        '
        'tdbStops
        '
        Me.tdbStops.AllowRowSelect = False
        Me.tdbStops.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbStops.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbStops.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Off
        Me.tdbStops.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbStops.Images.Add(CType(resources.GetObject("tdbStops.Images"), System.Drawing.Image))
        Me.tdbStops.Location = New System.Drawing.Point(4, 16)
        Me.tdbStops.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbStops.Name = "tdbStops"
        Me.tdbStops.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbStops.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbStops.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbStops.PrintInfo.PageSettings = CType(resources.GetObject("tdbStops.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbStops.RecordSelectors = False
        Me.tdbStops.Size = New System.Drawing.Size(326, 300)
        Me.tdbStops.TabIndex = 8
        Me.tdbStops.Text = "C1TrueDBGrid1"
        Me.tdbStops.PropBag = resources.GetString("tdbStops.PropBag")
        '
        'cmdEditStop
        '
        Me.cmdEditStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEditStop.Location = New System.Drawing.Point(334, 16)
        Me.cmdEditStop.Name = "cmdEditStop"
        Me.cmdEditStop.Size = New System.Drawing.Size(58, 24)
        Me.cmdEditStop.TabIndex = 7
        Me.cmdEditStop.Text = "&Edit"
        '
        'chkShowAllReinforcedSignals
        '
        Me.chkShowAllReinforcedSignals.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkShowAllReinforcedSignals.Location = New System.Drawing.Point(8, 26)
        Me.chkShowAllReinforcedSignals.Name = "chkShowAllReinforcedSignals"
        Me.chkShowAllReinforcedSignals.Size = New System.Drawing.Size(392, 20)
        Me.chkShowAllReinforcedSignals.TabIndex = 0
        Me.chkShowAllReinforcedSignals.Text = "Show All Reinforced Signals"
        '
        'chkShowExitDelays
        '
        Me.chkShowExitDelays.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkShowExitDelays.Location = New System.Drawing.Point(8, 66)
        Me.chkShowExitDelays.Name = "chkShowExitDelays"
        Me.chkShowExitDelays.Size = New System.Drawing.Size(392, 20)
        Me.chkShowExitDelays.TabIndex = 2
        Me.chkShowExitDelays.Text = "Show Exit Delays"
        '
        'chkShowEntryDelays
        '
        Me.chkShowEntryDelays.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkShowEntryDelays.Location = New System.Drawing.Point(8, 46)
        Me.chkShowEntryDelays.Name = "chkShowEntryDelays"
        Me.chkShowEntryDelays.Size = New System.Drawing.Size(392, 20)
        Me.chkShowEntryDelays.TabIndex = 1
        Me.chkShowEntryDelays.Text = "Show Entry Delays"
        '
        'chkShowExitCodes
        '
        Me.chkShowExitCodes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkShowExitCodes.Location = New System.Drawing.Point(8, 86)
        Me.chkShowExitCodes.Name = "chkShowExitCodes"
        Me.chkShowExitCodes.Size = New System.Drawing.Size(392, 20)
        Me.chkShowExitCodes.TabIndex = 3
        Me.chkShowExitCodes.Text = "Show Exit Codes"
        '
        'chkShowStops
        '
        Me.chkShowStops.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkShowStops.Location = New System.Drawing.Point(8, 106)
        Me.chkShowStops.Name = "chkShowStops"
        Me.chkShowStops.Size = New System.Drawing.Size(392, 20)
        Me.chkShowStops.TabIndex = 4
        Me.chkShowStops.Text = "Plot Stops on Chart"
        '
        'tabStatistics
        '
        Me.tabStatistics.Controls.Add(Me.cmbField14)
        Me.tabStatistics.Controls.Add(Me.lblRTStat14)
        Me.tabStatistics.Controls.Add(Me.cmbField13)
        Me.tabStatistics.Controls.Add(Me.lblRTStat13)
        Me.tabStatistics.Controls.Add(Me.cmbField11)
        Me.tabStatistics.Controls.Add(Me.cmbField12)
        Me.tabStatistics.Controls.Add(Me.lblRTStat12)
        Me.tabStatistics.Controls.Add(Me.lblRTStat11)
        Me.tabStatistics.Controls.Add(Me.cmbField10)
        Me.tabStatistics.Controls.Add(Me.lblRTStat10)
        Me.tabStatistics.Controls.Add(Me.cmbField09)
        Me.tabStatistics.Controls.Add(Me.lblRTStat9)
        Me.tabStatistics.Controls.Add(Me.cmbField08)
        Me.tabStatistics.Controls.Add(Me.lblRTStat8)
        Me.tabStatistics.Controls.Add(Me.cmbField07)
        Me.tabStatistics.Controls.Add(Me.lblRTStat7)
        Me.tabStatistics.Controls.Add(Me.cmbField05)
        Me.tabStatistics.Controls.Add(Me.cmbField06)
        Me.tabStatistics.Controls.Add(Me.lblRTStat6)
        Me.tabStatistics.Controls.Add(Me.lblRTStat5)
        Me.tabStatistics.Controls.Add(Me.cmbField04)
        Me.tabStatistics.Controls.Add(Me.lblRTStat4)
        Me.tabStatistics.Controls.Add(Me.cmbField03)
        Me.tabStatistics.Controls.Add(Me.lblRTStat3)
        Me.tabStatistics.Controls.Add(Me.cmbField02)
        Me.tabStatistics.Controls.Add(Me.lblRTStat2)
        Me.tabStatistics.Controls.Add(Me.cmbField01)
        Me.tabStatistics.Controls.Add(Me.lblRTStat1)
        Me.tabStatistics.Location = New System.Drawing.Point(4, 22)
        Me.tabStatistics.Name = "tabStatistics"
        Me.tabStatistics.Size = New System.Drawing.Size(404, 513)
        Me.tabStatistics.TabIndex = 6
        Me.tabStatistics.Text = "Statistics"
        Me.tabStatistics.UseVisualStyleBackColor = True
        '
        'cmbField14
        '
        Me.cmbField14.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbField14.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField14.Location = New System.Drawing.Point(152, 320)
        Me.cmbField14.Name = "cmbField14"
        Me.cmbField14.Size = New System.Drawing.Size(248, 21)
        Me.cmbField14.TabIndex = 27
        '
        'lblRTStat14
        '
        Me.lblRTStat14.Location = New System.Drawing.Point(8, 324)
        Me.lblRTStat14.Name = "lblRTStat14"
        Me.lblRTStat14.Size = New System.Drawing.Size(136, 16)
        Me.lblRTStat14.TabIndex = 26
        Me.lblRTStat14.Text = "Statistic Field 14:"
        '
        'cmbField13
        '
        Me.cmbField13.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbField13.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField13.Location = New System.Drawing.Point(152, 296)
        Me.cmbField13.Name = "cmbField13"
        Me.cmbField13.Size = New System.Drawing.Size(248, 21)
        Me.cmbField13.TabIndex = 25
        '
        'lblRTStat13
        '
        Me.lblRTStat13.Location = New System.Drawing.Point(8, 300)
        Me.lblRTStat13.Name = "lblRTStat13"
        Me.lblRTStat13.Size = New System.Drawing.Size(136, 16)
        Me.lblRTStat13.TabIndex = 24
        Me.lblRTStat13.Text = "Statistic Field 13:"
        '
        'cmbField11
        '
        Me.cmbField11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbField11.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField11.Location = New System.Drawing.Point(152, 248)
        Me.cmbField11.Name = "cmbField11"
        Me.cmbField11.Size = New System.Drawing.Size(248, 21)
        Me.cmbField11.TabIndex = 21
        '
        'cmbField12
        '
        Me.cmbField12.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbField12.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField12.Location = New System.Drawing.Point(152, 272)
        Me.cmbField12.Name = "cmbField12"
        Me.cmbField12.Size = New System.Drawing.Size(248, 21)
        Me.cmbField12.TabIndex = 23
        '
        'lblRTStat12
        '
        Me.lblRTStat12.Location = New System.Drawing.Point(8, 276)
        Me.lblRTStat12.Name = "lblRTStat12"
        Me.lblRTStat12.Size = New System.Drawing.Size(136, 16)
        Me.lblRTStat12.TabIndex = 22
        Me.lblRTStat12.Text = "Statistic Field 12:"
        '
        'lblRTStat11
        '
        Me.lblRTStat11.Location = New System.Drawing.Point(8, 252)
        Me.lblRTStat11.Name = "lblRTStat11"
        Me.lblRTStat11.Size = New System.Drawing.Size(136, 16)
        Me.lblRTStat11.TabIndex = 20
        Me.lblRTStat11.Text = "Statistic Field 11:"
        '
        'cmbField10
        '
        Me.cmbField10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbField10.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField10.Location = New System.Drawing.Point(152, 224)
        Me.cmbField10.Name = "cmbField10"
        Me.cmbField10.Size = New System.Drawing.Size(248, 21)
        Me.cmbField10.TabIndex = 19
        '
        'lblRTStat10
        '
        Me.lblRTStat10.Location = New System.Drawing.Point(8, 228)
        Me.lblRTStat10.Name = "lblRTStat10"
        Me.lblRTStat10.Size = New System.Drawing.Size(136, 16)
        Me.lblRTStat10.TabIndex = 18
        Me.lblRTStat10.Text = "Statistic Field 10:"
        '
        'cmbField09
        '
        Me.cmbField09.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbField09.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField09.Location = New System.Drawing.Point(152, 200)
        Me.cmbField09.Name = "cmbField09"
        Me.cmbField09.Size = New System.Drawing.Size(248, 21)
        Me.cmbField09.TabIndex = 17
        '
        'lblRTStat9
        '
        Me.lblRTStat9.Location = New System.Drawing.Point(8, 204)
        Me.lblRTStat9.Name = "lblRTStat9"
        Me.lblRTStat9.Size = New System.Drawing.Size(136, 16)
        Me.lblRTStat9.TabIndex = 16
        Me.lblRTStat9.Text = "Statistic Field 9:"
        '
        'cmbField08
        '
        Me.cmbField08.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbField08.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField08.Location = New System.Drawing.Point(152, 176)
        Me.cmbField08.Name = "cmbField08"
        Me.cmbField08.Size = New System.Drawing.Size(248, 21)
        Me.cmbField08.TabIndex = 15
        '
        'lblRTStat8
        '
        Me.lblRTStat8.Location = New System.Drawing.Point(8, 180)
        Me.lblRTStat8.Name = "lblRTStat8"
        Me.lblRTStat8.Size = New System.Drawing.Size(136, 16)
        Me.lblRTStat8.TabIndex = 14
        Me.lblRTStat8.Text = "Statistic Field 8:"
        '
        'cmbField07
        '
        Me.cmbField07.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbField07.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField07.Location = New System.Drawing.Point(152, 152)
        Me.cmbField07.Name = "cmbField07"
        Me.cmbField07.Size = New System.Drawing.Size(248, 21)
        Me.cmbField07.TabIndex = 13
        '
        'lblRTStat7
        '
        Me.lblRTStat7.Location = New System.Drawing.Point(8, 156)
        Me.lblRTStat7.Name = "lblRTStat7"
        Me.lblRTStat7.Size = New System.Drawing.Size(136, 16)
        Me.lblRTStat7.TabIndex = 12
        Me.lblRTStat7.Text = "Statistic Field 7:"
        '
        'cmbField05
        '
        Me.cmbField05.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbField05.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField05.Location = New System.Drawing.Point(152, 104)
        Me.cmbField05.Name = "cmbField05"
        Me.cmbField05.Size = New System.Drawing.Size(248, 21)
        Me.cmbField05.TabIndex = 9
        '
        'cmbField06
        '
        Me.cmbField06.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbField06.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField06.Location = New System.Drawing.Point(152, 128)
        Me.cmbField06.Name = "cmbField06"
        Me.cmbField06.Size = New System.Drawing.Size(248, 21)
        Me.cmbField06.TabIndex = 11
        '
        'lblRTStat6
        '
        Me.lblRTStat6.Location = New System.Drawing.Point(8, 132)
        Me.lblRTStat6.Name = "lblRTStat6"
        Me.lblRTStat6.Size = New System.Drawing.Size(136, 16)
        Me.lblRTStat6.TabIndex = 10
        Me.lblRTStat6.Text = "Statistic Field 6:"
        '
        'lblRTStat5
        '
        Me.lblRTStat5.Location = New System.Drawing.Point(8, 108)
        Me.lblRTStat5.Name = "lblRTStat5"
        Me.lblRTStat5.Size = New System.Drawing.Size(136, 16)
        Me.lblRTStat5.TabIndex = 8
        Me.lblRTStat5.Text = "Statistic Field 5:"
        '
        'cmbField04
        '
        Me.cmbField04.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbField04.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField04.Location = New System.Drawing.Point(152, 80)
        Me.cmbField04.Name = "cmbField04"
        Me.cmbField04.Size = New System.Drawing.Size(248, 21)
        Me.cmbField04.TabIndex = 7
        '
        'lblRTStat4
        '
        Me.lblRTStat4.Location = New System.Drawing.Point(8, 84)
        Me.lblRTStat4.Name = "lblRTStat4"
        Me.lblRTStat4.Size = New System.Drawing.Size(136, 16)
        Me.lblRTStat4.TabIndex = 6
        Me.lblRTStat4.Text = "Statistic Field 4:"
        '
        'cmbField03
        '
        Me.cmbField03.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbField03.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField03.Location = New System.Drawing.Point(152, 56)
        Me.cmbField03.Name = "cmbField03"
        Me.cmbField03.Size = New System.Drawing.Size(248, 21)
        Me.cmbField03.TabIndex = 5
        '
        'lblRTStat3
        '
        Me.lblRTStat3.Location = New System.Drawing.Point(8, 60)
        Me.lblRTStat3.Name = "lblRTStat3"
        Me.lblRTStat3.Size = New System.Drawing.Size(136, 16)
        Me.lblRTStat3.TabIndex = 4
        Me.lblRTStat3.Text = "Statistic Field 3:"
        '
        'cmbField02
        '
        Me.cmbField02.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbField02.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField02.Location = New System.Drawing.Point(152, 32)
        Me.cmbField02.Name = "cmbField02"
        Me.cmbField02.Size = New System.Drawing.Size(248, 21)
        Me.cmbField02.TabIndex = 3
        '
        'lblRTStat2
        '
        Me.lblRTStat2.Location = New System.Drawing.Point(8, 36)
        Me.lblRTStat2.Name = "lblRTStat2"
        Me.lblRTStat2.Size = New System.Drawing.Size(136, 16)
        Me.lblRTStat2.TabIndex = 2
        Me.lblRTStat2.Text = "Statistic Field 2:"
        '
        'cmbField01
        '
        Me.cmbField01.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbField01.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbField01.Location = New System.Drawing.Point(152, 8)
        Me.cmbField01.Name = "cmbField01"
        Me.cmbField01.Size = New System.Drawing.Size(248, 21)
        Me.cmbField01.TabIndex = 1
        '
        'lblRTStat1
        '
        Me.lblRTStat1.Location = New System.Drawing.Point(8, 12)
        Me.lblRTStat1.Name = "lblRTStat1"
        Me.lblRTStat1.Size = New System.Drawing.Size(136, 16)
        Me.lblRTStat1.TabIndex = 0
        Me.lblRTStat1.Text = "Statistic Field 1:"
        '
        'tabTargets
        '
        Me.tabTargets.Controls.Add(Me.fraDynamicTarget)
        Me.tabTargets.Controls.Add(Me.fraDisplaySettings)
        Me.tabTargets.Controls.Add(Me.fraCycleSettings)
        Me.tabTargets.Controls.Add(Me.fraTargetSettings)
        Me.tabTargets.Location = New System.Drawing.Point(4, 22)
        Me.tabTargets.Name = "tabTargets"
        Me.tabTargets.Size = New System.Drawing.Size(404, 513)
        Me.tabTargets.TabIndex = 8
        Me.tabTargets.Text = "Targets"
        Me.tabTargets.UseVisualStyleBackColor = True
        '
        'fraDynamicTarget
        '
        Me.fraDynamicTarget.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraDynamicTarget.Controls.Add(Me.optDTNone)
        Me.fraDynamicTarget.Controls.Add(Me.optDTAuto)
        Me.fraDynamicTarget.Controls.Add(Me.optDTShort)
        Me.fraDynamicTarget.Controls.Add(Me.optDTLong)
        Me.fraDynamicTarget.Location = New System.Drawing.Point(3, 3)
        Me.fraDynamicTarget.Name = "fraDynamicTarget"
        Me.fraDynamicTarget.Size = New System.Drawing.Size(397, 40)
        Me.fraDynamicTarget.TabIndex = 1
        Me.fraDynamicTarget.TabStop = False
        Me.fraDynamicTarget.Text = "Dynamic Target"
        '
        'optDTNone
        '
        Me.optDTNone.AutoSize = True
        Me.optDTNone.Location = New System.Drawing.Point(271, 20)
        Me.optDTNone.Name = "optDTNone"
        Me.optDTNone.Size = New System.Drawing.Size(51, 17)
        Me.optDTNone.TabIndex = 3
        Me.optDTNone.Text = "None"
        Me.optDTNone.UseVisualStyleBackColor = True
        '
        'optDTAuto
        '
        Me.optDTAuto.AutoSize = True
        Me.optDTAuto.Location = New System.Drawing.Point(184, 20)
        Me.optDTAuto.Name = "optDTAuto"
        Me.optDTAuto.Size = New System.Drawing.Size(47, 17)
        Me.optDTAuto.TabIndex = 2
        Me.optDTAuto.Text = "Auto"
        Me.optDTAuto.UseVisualStyleBackColor = True
        '
        'optDTShort
        '
        Me.optDTShort.AutoSize = True
        Me.optDTShort.Location = New System.Drawing.Point(90, 20)
        Me.optDTShort.Name = "optDTShort"
        Me.optDTShort.Size = New System.Drawing.Size(50, 17)
        Me.optDTShort.TabIndex = 1
        Me.optDTShort.Text = "Short"
        Me.optDTShort.UseVisualStyleBackColor = True
        '
        'optDTLong
        '
        Me.optDTLong.AutoSize = True
        Me.optDTLong.Location = New System.Drawing.Point(6, 19)
        Me.optDTLong.Name = "optDTLong"
        Me.optDTLong.Size = New System.Drawing.Size(49, 17)
        Me.optDTLong.TabIndex = 0
        Me.optDTLong.Text = "Long"
        Me.optDTLong.UseVisualStyleBackColor = True
        '
        'fraDisplaySettings
        '
        Me.fraDisplaySettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraDisplaySettings.Controls.Add(Me.lblVertical)
        Me.fraDisplaySettings.Controls.Add(Me.lblHorizontal)
        Me.fraDisplaySettings.Controls.Add(Me.txtVerticalProjection)
        Me.fraDisplaySettings.Controls.Add(Me.txtHorizontalProjection)
        Me.fraDisplaySettings.Location = New System.Drawing.Point(3, 435)
        Me.fraDisplaySettings.Name = "fraDisplaySettings"
        Me.fraDisplaySettings.Size = New System.Drawing.Size(397, 75)
        Me.fraDisplaySettings.TabIndex = 0
        Me.fraDisplaySettings.TabStop = False
        Me.fraDisplaySettings.Text = "Display Settings"
        '
        'lblVertical
        '
        Me.lblVertical.Location = New System.Drawing.Point(6, 52)
        Me.lblVertical.Name = "lblVertical"
        Me.lblVertical.Size = New System.Drawing.Size(150, 16)
        Me.lblVertical.TabIndex = 2
        Me.lblVertical.Text = "Vertical Projection (%):"
        '
        'lblHorizontal
        '
        Me.lblHorizontal.Location = New System.Drawing.Point(6, 26)
        Me.lblHorizontal.Name = "lblHorizontal"
        Me.lblHorizontal.Size = New System.Drawing.Size(150, 16)
        Me.lblHorizontal.TabIndex = 0
        Me.lblHorizontal.Text = "Horizontal Projection (bars):"
        '
        'txtVerticalProjection
        '
        Me.txtVerticalProjection.Location = New System.Drawing.Point(162, 48)
        Me.txtVerticalProjection.Name = "txtVerticalProjection"
        Me.txtVerticalProjection.Size = New System.Drawing.Size(50, 20)
        Me.txtVerticalProjection.TabIndex = 3
        Me.txtVerticalProjection.Text = "10"
        '
        'txtHorizontalProjection
        '
        Me.txtHorizontalProjection.Location = New System.Drawing.Point(162, 23)
        Me.txtHorizontalProjection.Name = "txtHorizontalProjection"
        Me.txtHorizontalProjection.Size = New System.Drawing.Size(50, 20)
        Me.txtHorizontalProjection.TabIndex = 1
        Me.txtHorizontalProjection.Tag = ""
        Me.txtHorizontalProjection.Text = "10"
        '
        'fraCycleSettings
        '
        Me.fraCycleSettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraCycleSettings.Controls.Add(Me.lblCycles)
        Me.fraCycleSettings.Controls.Add(Me.lblATRPeriods)
        Me.fraCycleSettings.Controls.Add(Me.lblPivotSensitivity)
        Me.fraCycleSettings.Controls.Add(Me.txtCycles)
        Me.fraCycleSettings.Controls.Add(Me.txtATRPeriods)
        Me.fraCycleSettings.Controls.Add(Me.txtPivotSensitivity)
        Me.fraCycleSettings.Controls.Add(Me.lblAnalysis)
        Me.fraCycleSettings.Controls.Add(Me.optDirectionalCycles)
        Me.fraCycleSettings.Controls.Add(Me.optAllCycles)
        Me.fraCycleSettings.Controls.Add(Me.chkPlotRuleOfEigths)
        Me.fraCycleSettings.Controls.Add(Me.chkPlotCycleProjection)
        Me.fraCycleSettings.Controls.Add(Me.chkPlotCycles)
        Me.fraCycleSettings.Location = New System.Drawing.Point(3, 247)
        Me.fraCycleSettings.Name = "fraCycleSettings"
        Me.fraCycleSettings.Size = New System.Drawing.Size(397, 184)
        Me.fraCycleSettings.TabIndex = 3
        Me.fraCycleSettings.TabStop = False
        Me.fraCycleSettings.Text = "Cycle Settings"
        '
        'lblCycles
        '
        Me.lblCycles.Location = New System.Drawing.Point(6, 70)
        Me.lblCycles.Name = "lblCycles"
        Me.lblCycles.Size = New System.Drawing.Size(125, 16)
        Me.lblCycles.TabIndex = 4
        Me.lblCycles.Text = "Sub Cycles to Analyze:"
        '
        'lblATRPeriods
        '
        Me.lblATRPeriods.Location = New System.Drawing.Point(6, 44)
        Me.lblATRPeriods.Name = "lblATRPeriods"
        Me.lblATRPeriods.Size = New System.Drawing.Size(102, 16)
        Me.lblATRPeriods.TabIndex = 2
        Me.lblATRPeriods.Text = "ATR Periods:"
        '
        'lblPivotSensitivity
        '
        Me.lblPivotSensitivity.Location = New System.Drawing.Point(6, 20)
        Me.lblPivotSensitivity.Name = "lblPivotSensitivity"
        Me.lblPivotSensitivity.Size = New System.Drawing.Size(109, 16)
        Me.lblPivotSensitivity.TabIndex = 0
        Me.lblPivotSensitivity.Text = "Sensitivity (ATRs):"
        '
        'txtCycles
        '
        Me.txtCycles.Location = New System.Drawing.Point(137, 68)
        Me.txtCycles.Name = "txtCycles"
        Me.txtCycles.Size = New System.Drawing.Size(50, 20)
        Me.txtCycles.TabIndex = 5
        Me.txtCycles.Text = "5"
        '
        'txtATRPeriods
        '
        Me.txtATRPeriods.Location = New System.Drawing.Point(137, 42)
        Me.txtATRPeriods.Name = "txtATRPeriods"
        Me.txtATRPeriods.Size = New System.Drawing.Size(50, 20)
        Me.txtATRPeriods.TabIndex = 3
        Me.txtATRPeriods.Text = "14"
        '
        'txtPivotSensitivity
        '
        Me.txtPivotSensitivity.Location = New System.Drawing.Point(137, 17)
        Me.txtPivotSensitivity.Name = "txtPivotSensitivity"
        Me.txtPivotSensitivity.Size = New System.Drawing.Size(50, 20)
        Me.txtPivotSensitivity.TabIndex = 1
        Me.txtPivotSensitivity.Tag = ""
        Me.txtPivotSensitivity.Text = "2"
        '
        'lblAnalysis
        '
        Me.lblAnalysis.Location = New System.Drawing.Point(6, 94)
        Me.lblAnalysis.Name = "lblAnalysis"
        Me.lblAnalysis.Size = New System.Drawing.Size(102, 16)
        Me.lblAnalysis.TabIndex = 6
        Me.lblAnalysis.Text = "Base Analysis on:"
        '
        'optDirectionalCycles
        '
        Me.optDirectionalCycles.AutoSize = True
        Me.optDirectionalCycles.Location = New System.Drawing.Point(212, 94)
        Me.optDirectionalCycles.Name = "optDirectionalCycles"
        Me.optDirectionalCycles.Size = New System.Drawing.Size(131, 17)
        Me.optDirectionalCycles.TabIndex = 8
        Me.optDirectionalCycles.TabStop = True
        Me.optDirectionalCycles.Text = "Directional Sub Cycles"
        Me.optDirectionalCycles.UseVisualStyleBackColor = True
        '
        'optAllCycles
        '
        Me.optAllCycles.AutoSize = True
        Me.optAllCycles.Location = New System.Drawing.Point(137, 93)
        Me.optAllCycles.Name = "optAllCycles"
        Me.optAllCycles.Size = New System.Drawing.Size(70, 17)
        Me.optAllCycles.TabIndex = 7
        Me.optAllCycles.TabStop = True
        Me.optAllCycles.Text = "All Cycles"
        Me.optAllCycles.UseVisualStyleBackColor = True
        '
        'chkPlotRuleOfEigths
        '
        Me.chkPlotRuleOfEigths.AutoSize = True
        Me.chkPlotRuleOfEigths.Location = New System.Drawing.Point(137, 161)
        Me.chkPlotRuleOfEigths.Name = "chkPlotRuleOfEigths"
        Me.chkPlotRuleOfEigths.Size = New System.Drawing.Size(113, 17)
        Me.chkPlotRuleOfEigths.TabIndex = 11
        Me.chkPlotRuleOfEigths.Text = "Plot Rule of Eights"
        Me.chkPlotRuleOfEigths.UseVisualStyleBackColor = True
        '
        'chkPlotCycleProjection
        '
        Me.chkPlotCycleProjection.AutoSize = True
        Me.chkPlotCycleProjection.Location = New System.Drawing.Point(137, 138)
        Me.chkPlotCycleProjection.Name = "chkPlotCycleProjection"
        Me.chkPlotCycleProjection.Size = New System.Drawing.Size(94, 17)
        Me.chkPlotCycleProjection.TabIndex = 10
        Me.chkPlotCycleProjection.Text = "Plot Projection"
        Me.chkPlotCycleProjection.UseVisualStyleBackColor = True
        '
        'chkPlotCycles
        '
        Me.chkPlotCycles.AutoSize = True
        Me.chkPlotCycles.Location = New System.Drawing.Point(137, 115)
        Me.chkPlotCycles.Name = "chkPlotCycles"
        Me.chkPlotCycles.Size = New System.Drawing.Size(78, 17)
        Me.chkPlotCycles.TabIndex = 9
        Me.chkPlotCycles.Text = "Plot Cycles"
        Me.chkPlotCycles.UseVisualStyleBackColor = True
        '
        'fraTargetSettings
        '
        Me.fraTargetSettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraTargetSettings.Controls.Add(Me.txtTarget3)
        Me.fraTargetSettings.Controls.Add(Me.txtTarget2)
        Me.fraTargetSettings.Controls.Add(Me.txtTarget1)
        Me.fraTargetSettings.Controls.Add(Me.lblPercent3)
        Me.fraTargetSettings.Controls.Add(Me.lblPercent2)
        Me.fraTargetSettings.Controls.Add(Me.lblPercent1)
        Me.fraTargetSettings.Controls.Add(Me.chkTarget3)
        Me.fraTargetSettings.Controls.Add(Me.chkTarget2)
        Me.fraTargetSettings.Controls.Add(Me.chkTarget1)
        Me.fraTargetSettings.Controls.Add(Me.lblTargets)
        Me.fraTargetSettings.Controls.Add(Me.lblColon)
        Me.fraTargetSettings.Controls.Add(Me.lblStopLossRatio)
        Me.fraTargetSettings.Controls.Add(Me.txtLossDenominator)
        Me.fraTargetSettings.Controls.Add(Me.txtLossNumerator)
        Me.fraTargetSettings.Controls.Add(Me.cmbTargetMethod)
        Me.fraTargetSettings.Controls.Add(Me.lblTargetMethod)
        Me.fraTargetSettings.Controls.Add(Me.chkShowTimeProjection)
        Me.fraTargetSettings.Controls.Add(Me.chkPlotWithStopLevels)
        Me.fraTargetSettings.Location = New System.Drawing.Point(3, 49)
        Me.fraTargetSettings.Name = "fraTargetSettings"
        Me.fraTargetSettings.Size = New System.Drawing.Size(397, 190)
        Me.fraTargetSettings.TabIndex = 2
        Me.fraTargetSettings.TabStop = False
        Me.fraTargetSettings.Text = "Target Settings"
        '
        'txtTarget3
        '
        Me.txtTarget3.Location = New System.Drawing.Point(212, 88)
        Me.txtTarget3.Name = "txtTarget3"
        Me.txtTarget3.Size = New System.Drawing.Size(50, 20)
        Me.txtTarget3.TabIndex = 10
        Me.txtTarget3.Text = "62"
        '
        'txtTarget2
        '
        Me.txtTarget2.Location = New System.Drawing.Point(213, 65)
        Me.txtTarget2.Name = "txtTarget2"
        Me.txtTarget2.Size = New System.Drawing.Size(50, 20)
        Me.txtTarget2.TabIndex = 7
        Me.txtTarget2.Text = "50"
        '
        'txtTarget1
        '
        Me.txtTarget1.Location = New System.Drawing.Point(213, 44)
        Me.txtTarget1.Name = "txtTarget1"
        Me.txtTarget1.Size = New System.Drawing.Size(50, 20)
        Me.txtTarget1.TabIndex = 4
        Me.txtTarget1.Tag = ""
        Me.txtTarget1.Text = "38"
        '
        'lblPercent3
        '
        Me.lblPercent3.Location = New System.Drawing.Point(273, 91)
        Me.lblPercent3.Name = "lblPercent3"
        Me.lblPercent3.Size = New System.Drawing.Size(17, 16)
        Me.lblPercent3.TabIndex = 11
        Me.lblPercent3.Text = "%"
        '
        'lblPercent2
        '
        Me.lblPercent2.Location = New System.Drawing.Point(273, 68)
        Me.lblPercent2.Name = "lblPercent2"
        Me.lblPercent2.Size = New System.Drawing.Size(17, 16)
        Me.lblPercent2.TabIndex = 8
        Me.lblPercent2.Text = "%"
        '
        'lblPercent1
        '
        Me.lblPercent1.Location = New System.Drawing.Point(273, 45)
        Me.lblPercent1.Name = "lblPercent1"
        Me.lblPercent1.Size = New System.Drawing.Size(17, 16)
        Me.lblPercent1.TabIndex = 5
        Me.lblPercent1.Text = "%"
        '
        'chkTarget3
        '
        Me.chkTarget3.AutoSize = True
        Me.chkTarget3.Location = New System.Drawing.Point(137, 90)
        Me.chkTarget3.Name = "chkTarget3"
        Me.chkTarget3.Size = New System.Drawing.Size(69, 17)
        Me.chkTarget3.TabIndex = 9
        Me.chkTarget3.Text = "Target 3:"
        Me.chkTarget3.UseVisualStyleBackColor = True
        '
        'chkTarget2
        '
        Me.chkTarget2.AutoSize = True
        Me.chkTarget2.Location = New System.Drawing.Point(137, 67)
        Me.chkTarget2.Name = "chkTarget2"
        Me.chkTarget2.Size = New System.Drawing.Size(69, 17)
        Me.chkTarget2.TabIndex = 6
        Me.chkTarget2.Text = "Target 2:"
        Me.chkTarget2.UseVisualStyleBackColor = True
        '
        'chkTarget1
        '
        Me.chkTarget1.AutoSize = True
        Me.chkTarget1.Location = New System.Drawing.Point(137, 44)
        Me.chkTarget1.Name = "chkTarget1"
        Me.chkTarget1.Size = New System.Drawing.Size(69, 17)
        Me.chkTarget1.TabIndex = 3
        Me.chkTarget1.Text = "Target 1:"
        Me.chkTarget1.UseVisualStyleBackColor = True
        '
        'lblTargets
        '
        Me.lblTargets.Location = New System.Drawing.Point(4, 47)
        Me.lblTargets.Name = "lblTargets"
        Me.lblTargets.Size = New System.Drawing.Size(94, 16)
        Me.lblTargets.TabIndex = 2
        Me.lblTargets.Text = "Targets to Plot:"
        '
        'lblColon
        '
        Me.lblColon.Location = New System.Drawing.Point(192, 165)
        Me.lblColon.Name = "lblColon"
        Me.lblColon.Size = New System.Drawing.Size(10, 16)
        Me.lblColon.TabIndex = 16
        Me.lblColon.Text = ":"
        '
        'lblStopLossRatio
        '
        Me.lblStopLossRatio.Location = New System.Drawing.Point(4, 164)
        Me.lblStopLossRatio.Name = "lblStopLossRatio"
        Me.lblStopLossRatio.Size = New System.Drawing.Size(94, 16)
        Me.lblStopLossRatio.TabIndex = 14
        Me.lblStopLossRatio.Text = "Stop Loss Ratio:"
        '
        'txtLossDenominator
        '
        Me.txtLossDenominator.Location = New System.Drawing.Point(208, 162)
        Me.txtLossDenominator.Name = "txtLossDenominator"
        Me.txtLossDenominator.Size = New System.Drawing.Size(50, 20)
        Me.txtLossDenominator.TabIndex = 17
        Me.txtLossDenominator.Text = "1"
        '
        'txtLossNumerator
        '
        Me.txtLossNumerator.Location = New System.Drawing.Point(137, 162)
        Me.txtLossNumerator.Name = "txtLossNumerator"
        Me.txtLossNumerator.Size = New System.Drawing.Size(50, 20)
        Me.txtLossNumerator.TabIndex = 15
        Me.txtLossNumerator.Text = "2"
        '
        'cmbTargetMethod
        '
        Me.cmbTargetMethod.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTargetMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTargetMethod.Location = New System.Drawing.Point(137, 19)
        Me.cmbTargetMethod.Name = "cmbTargetMethod"
        Me.cmbTargetMethod.Size = New System.Drawing.Size(251, 21)
        Me.cmbTargetMethod.TabIndex = 1
        '
        'lblTargetMethod
        '
        Me.lblTargetMethod.Location = New System.Drawing.Point(4, 22)
        Me.lblTargetMethod.Name = "lblTargetMethod"
        Me.lblTargetMethod.Size = New System.Drawing.Size(102, 16)
        Me.lblTargetMethod.TabIndex = 0
        Me.lblTargetMethod.Text = "Target Method:"
        '
        'chkShowTimeProjection
        '
        Me.chkShowTimeProjection.AutoSize = True
        Me.chkShowTimeProjection.Location = New System.Drawing.Point(137, 117)
        Me.chkShowTimeProjection.Name = "chkShowTimeProjection"
        Me.chkShowTimeProjection.Size = New System.Drawing.Size(129, 17)
        Me.chkShowTimeProjection.TabIndex = 12
        Me.chkShowTimeProjection.Text = "Show Time Projection"
        Me.chkShowTimeProjection.UseVisualStyleBackColor = True
        '
        'chkPlotWithStopLevels
        '
        Me.chkPlotWithStopLevels.AutoSize = True
        Me.chkPlotWithStopLevels.Location = New System.Drawing.Point(137, 139)
        Me.chkPlotWithStopLevels.Name = "chkPlotWithStopLevels"
        Me.chkPlotWithStopLevels.Size = New System.Drawing.Size(121, 17)
        Me.chkPlotWithStopLevels.TabIndex = 13
        Me.chkPlotWithStopLevels.Text = "Plot with Stop levels"
        Me.chkPlotWithStopLevels.UseVisualStyleBackColor = True
        '
        'tabTradeScopes
        '
        Me.tabTradeScopes.Controls.Add(Me.lblctlTradeScopeSettings)
        Me.tabTradeScopes.Location = New System.Drawing.Point(4, 22)
        Me.tabTradeScopes.Name = "tabTradeScopes"
        Me.tabTradeScopes.Padding = New System.Windows.Forms.Padding(3)
        Me.tabTradeScopes.Size = New System.Drawing.Size(404, 513)
        Me.tabTradeScopes.TabIndex = 9
        Me.tabTradeScopes.Text = "TradeScopes"
        Me.tabTradeScopes.UseVisualStyleBackColor = True
        '
        'lblctlTradeScopeSettings
        '
        Me.lblctlTradeScopeSettings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlTradeScopeSettings.Location = New System.Drawing.Point(0, 0)
        Me.lblctlTradeScopeSettings.Name = "lblctlTradeScopeSettings"
        Me.lblctlTradeScopeSettings.Size = New System.Drawing.Size(404, 285)
        Me.lblctlTradeScopeSettings.TabIndex = 59
        Me.lblctlTradeScopeSettings.Text = "lblctlTradeScopeSettings"
        Me.lblctlTradeScopeSettings.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlTradeScopeSettings.Visible = False
        '
        'cmdSaveAs
        '
        Me.cmdSaveAs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSaveAs.Location = New System.Drawing.Point(282, 576)
        Me.cmdSaveAs.Name = "cmdSaveAs"
        Me.cmdSaveAs.Size = New System.Drawing.Size(64, 24)
        Me.cmdSaveAs.TabIndex = 3
        Me.cmdSaveAs.Text = "&Save As"
        Me.cmdSaveAs.Visible = False
        '
        'ColorDialog1
        '
        Me.ColorDialog1.AnyColor = True
        '
        'imglstTemplatesTree
        '
        Me.imglstTemplatesTree.ImageStream = CType(resources.GetObject("imglstTemplatesTree.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglstTemplatesTree.TransparentColor = System.Drawing.Color.Transparent
        ' The list's two images are blank placeholders (its art, an image stream Mono cannot
        ' read from a resource, can't be had here).
        Me.imglstTemplatesTree.Images.Add(New System.Drawing.Bitmap(16, 16))
        Me.imglstTemplatesTree.Images.Add(New System.Drawing.Bitmap(16, 16))
        '
        'cmbTemplates
        '
        Me.cmbTemplates.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTemplates.ImageList = Me.imglstTemplatesTree
        Me.cmbTemplates.Location = New System.Drawing.Point(4, 8)
        Me.cmbTemplates.Name = "cmbTemplates"
        Me.cmbTemplates.SelectedNode = Nothing
        Me.cmbTemplates.Size = New System.Drawing.Size(412, 22)
        Me.cmbTemplates.TabIndex = 0
        '
        'frmChartOptions
        '
        Me.AcceptButton = Me.cmdClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(428, 608)
        Me.Controls.Add(Me.cmbTemplates)
        Me.Controls.Add(Me.cmdSaveAs)
        Me.Controls.Add(Me.tabsMain)
        Me.Controls.Add(Me.cmdClose)
        Me.MinimumSize = New System.Drawing.Size(436, 597)
        Me.Name = "frmChartOptions"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Chart Options"
        Me.tabsMain.ResumeLayout(False)
        Me.tabChart.ResumeLayout(False)
        Me.tabColors.ResumeLayout(False)
        Me.pnlColors.ResumeLayout(False)
        Me.fraMultiTimeFrameCandles.ResumeLayout(False)
        Me.fraOptionCurves.ResumeLayout(False)
        Me.fraColors.ResumeLayout(False)
        Me.tabColorCharts.ResumeLayout(False)
        CType(Me.tdbPanes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabIndicators.ResumeLayout(False)
        CType(Me.tdbIndicators, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSystems.ResumeLayout(False)
        CType(Me.tdbSystems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabTrades.ResumeLayout(False)
        Me.fraStopLineStyles.ResumeLayout(False)
        CType(Me.tdbStops, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabStatistics.ResumeLayout(False)
        Me.tabTargets.ResumeLayout(False)
        Me.fraDynamicTarget.ResumeLayout(False)
        Me.fraDynamicTarget.PerformLayout()
        Me.fraDisplaySettings.ResumeLayout(False)
        Me.fraDisplaySettings.PerformLayout()
        Me.fraCycleSettings.ResumeLayout(False)
        Me.fraCycleSettings.PerformLayout()
        Me.fraTargetSettings.ResumeLayout(False)
        Me.fraTargetSettings.PerformLayout()
        Me.tabTradeScopes.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
