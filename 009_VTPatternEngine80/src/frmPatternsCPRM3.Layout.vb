Option Strict Off
Option Explicit On
Imports DUtil = VTUtility80.DateUtilities
Imports VTBase80
Imports VTStops80
Imports VTPatterns80.PatternGlobals
Imports VTDataStoreAPI80
Imports VTReportingEngine80
Imports VTPatterns80

Partial Friend Class frmPatternsCPRM3
	Inherits VTBase80.frmBase
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPatternsCPRM3))
		Me.cmdEditPattern = New System.Windows.Forms.Button
		Me.tdbPatterns = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
		Me.cmdClose = New System.Windows.Forms.Button
		Me.fraPatterns = New System.Windows.Forms.GroupBox
		Me.optPatternVisibilityMostRecent = New System.Windows.Forms.RadioButton
		Me.optPatternVisibilityNone = New System.Windows.Forms.RadioButton
		Me.optPatternVisibilityRightEdge = New System.Windows.Forms.RadioButton
		Me.optPatternVisibilityAll = New System.Windows.Forms.RadioButton
		Me.fraTags = New System.Windows.Forms.GroupBox
		Me.optTagVisibilityMostRecent = New System.Windows.Forms.RadioButton
		Me.optTagVisibilityNone = New System.Windows.Forms.RadioButton
		Me.optTagVisibilityRightEdge = New System.Windows.Forms.RadioButton
		Me.optTagVisibilityAll = New System.Windows.Forms.RadioButton
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.cmdStrength = New System.Windows.Forms.Button
		Me.fraPivots = New System.Windows.Forms.GroupBox
		Me.chkPivotsLT = New System.Windows.Forms.CheckBox
		Me.chkPivotsMT = New System.Windows.Forms.CheckBox
		Me.chkPivotsST = New System.Windows.Forms.CheckBox
		Me.Label3 = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me.fraAssistantDisplay = New System.Windows.Forms.GroupBox
		Me.cmdChangeTextColor = New System.Windows.Forms.Button
		Me.lblAssistantTextColor = New System.Windows.Forms.Label
		Me.lblAssistantText = New System.Windows.Forms.Label
		Me.dlgColor = New System.Windows.Forms.ColorDialog
		Me.fraFibonacci = New System.Windows.Forms.GroupBox
		Me.chkFibLT = New System.Windows.Forms.CheckBox
		Me.chkFibMT = New System.Windows.Forms.CheckBox
		Me.chkFibST = New System.Windows.Forms.CheckBox
		Me.fraAnalyzeSettings = New System.Windows.Forms.GroupBox
		Me.lblNumBarsToAnalyze = New System.Windows.Forms.Label
		Me.lblAnalyzeBars = New System.Windows.Forms.Label
		Me.txtBarsToRun = New System.Windows.Forms.TextBox
		Me.cmdReport = New System.Windows.Forms.Button
		Me.fraRightEdge = New System.Windows.Forms.GroupBox
		Me.chkDisplayForming = New System.Windows.Forms.CheckBox
		Me.lblDisplayBars = New System.Windows.Forms.Label
		Me.txtRightEdge = New System.Windows.Forms.TextBox
		Me.lblRightEdge = New System.Windows.Forms.Label
		Me.tdbSubPatterns = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
		Me.chkEnabled = New System.Windows.Forms.CheckBox
		Me.chkShort = New System.Windows.Forms.CheckBox
		Me.chkMedium = New System.Windows.Forms.CheckBox
		Me.chkLong = New System.Windows.Forms.CheckBox
		Me.chkFL = New System.Windows.Forms.CheckBox
		Me.GroupBox1 = New System.Windows.Forms.GroupBox
		Me.cmdEnableAll = New System.Windows.Forms.Button
		Me.fraStats = New System.Windows.Forms.GroupBox
		Me.tdbStatistics = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
		Me.lblPatternsFound = New System.Windows.Forms.Label
		Me.lblNumPatterns = New System.Windows.Forms.Label
		Me.lblMinNum = New System.Windows.Forms.Label
		Me.txtMinNum = New System.Windows.Forms.TextBox
		Me.fraFilter = New System.Windows.Forms.GroupBox
		Me.chkFilterAll = New System.Windows.Forms.CheckBox
		Me.cmdRestore = New System.Windows.Forms.Button
		Me.cmdApply = New System.Windows.Forms.Button
		Me.lblMaxADD = New System.Windows.Forms.Label
		Me.txtMaxADD = New System.Windows.Forms.TextBox
		Me.lblMinAPR = New System.Windows.Forms.Label
		Me.txtMinAPR = New System.Windows.Forms.TextBox
		Me.lblMinHR = New System.Windows.Forms.Label
		Me.txtMinHR = New System.Windows.Forms.TextBox
		Me.lblMinPPT = New System.Windows.Forms.Label
		Me.txtMinPPT = New System.Windows.Forms.TextBox
		CType(Me.tdbPatterns, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.fraPatterns.SuspendLayout()
		Me.fraTags.SuspendLayout()
		Me.fraPivots.SuspendLayout()
		Me.fraAssistantDisplay.SuspendLayout()
		Me.fraFibonacci.SuspendLayout()
		Me.fraAnalyzeSettings.SuspendLayout()
		Me.fraRightEdge.SuspendLayout()
		CType(Me.tdbSubPatterns, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.GroupBox1.SuspendLayout()
		Me.fraStats.SuspendLayout()
		CType(Me.tdbStatistics, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.fraFilter.SuspendLayout()
		Me.SuspendLayout()
		'
		'cmdEditPattern
		'
		Me.cmdEditPattern.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdEditPattern.Location = New System.Drawing.Point(6, 280)
		Me.cmdEditPattern.Name = "cmdEditPattern"
		Me.cmdEditPattern.Size = New System.Drawing.Size(64, 24)
		Me.cmdEditPattern.TabIndex = 2
		Me.cmdEditPattern.Text = "&Edit"
		'
		'tdbPatterns
		'
		Me.tdbPatterns.AllowColMove = False
		Me.tdbPatterns.AllowColSelect = False
		Me.tdbPatterns.AllowRowSelect = False
		Me.tdbPatterns.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.tdbPatterns.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.tdbPatterns.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Flat
		Me.tdbPatterns.GroupByCaption = "Drag a column header here to group by that column"
		Me.tdbPatterns.Images.Add(CType(resources.GetObject("tdbPatterns.Images"), System.Drawing.Image))
		Me.tdbPatterns.Location = New System.Drawing.Point(6, 19)
		Me.tdbPatterns.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
		Me.tdbPatterns.Name = "tdbPatterns"
		Me.tdbPatterns.PreviewInfo.Location = New System.Drawing.Point(0, 0)
		Me.tdbPatterns.PreviewInfo.Size = New System.Drawing.Size(0, 0)
		Me.tdbPatterns.PreviewInfo.ZoomFactor = 75
		Me.tdbPatterns.PrintInfo.PageSettings = CType(resources.GetObject("tdbPatterns.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
		Me.tdbPatterns.RecordSelectors = False
		Me.tdbPatterns.Size = New System.Drawing.Size(193, 255)
		Me.tdbPatterns.TabIndex = 1
		Me.tdbPatterns.Text = "C1TrueDBGrid1"
		Me.tdbPatterns.PropBag = resources.GetString("tdbPatterns.PropBag")
		'
		'cmdClose
		'
		Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdClose.Location = New System.Drawing.Point(546, 684)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.Size = New System.Drawing.Size(64, 24)
		Me.cmdClose.TabIndex = 0
		Me.cmdClose.Text = "&Close"
		'
		'fraPatterns
		'
		Me.fraPatterns.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraPatterns.Controls.Add(Me.optPatternVisibilityMostRecent)
		Me.fraPatterns.Controls.Add(Me.optPatternVisibilityNone)
		Me.fraPatterns.Controls.Add(Me.optPatternVisibilityRightEdge)
		Me.fraPatterns.Controls.Add(Me.optPatternVisibilityAll)
		Me.fraPatterns.Location = New System.Drawing.Point(4, 501)
		Me.fraPatterns.Name = "fraPatterns"
		Me.fraPatterns.Size = New System.Drawing.Size(131, 112)
		Me.fraPatterns.TabIndex = 3
		Me.fraPatterns.TabStop = False
		Me.fraPatterns.Text = "Patterns to Display"
		'
		'optPatternVisibilityMostRecent
		'
		Me.optPatternVisibilityMostRecent.Location = New System.Drawing.Point(8, 63)
		Me.optPatternVisibilityMostRecent.Name = "optPatternVisibilityMostRecent"
		Me.optPatternVisibilityMostRecent.Size = New System.Drawing.Size(120, 17)
		Me.optPatternVisibilityMostRecent.TabIndex = 2
		Me.optPatternVisibilityMostRecent.Text = "&Most Recent"
		'
		'optPatternVisibilityNone
		'
		Me.optPatternVisibilityNone.Location = New System.Drawing.Point(8, 86)
		Me.optPatternVisibilityNone.Name = "optPatternVisibilityNone"
		Me.optPatternVisibilityNone.Size = New System.Drawing.Size(84, 17)
		Me.optPatternVisibilityNone.TabIndex = 3
		Me.optPatternVisibilityNone.Text = "&None"
		'
		'optPatternVisibilityRightEdge
		'
		Me.optPatternVisibilityRightEdge.Location = New System.Drawing.Point(8, 38)
		Me.optPatternVisibilityRightEdge.Name = "optPatternVisibilityRightEdge"
		Me.optPatternVisibilityRightEdge.Size = New System.Drawing.Size(116, 25)
		Me.optPatternVisibilityRightEdge.TabIndex = 1
		Me.optPatternVisibilityRightEdge.Text = "&Right Edge Only"
		'
		'optPatternVisibilityAll
		'
		Me.optPatternVisibilityAll.Location = New System.Drawing.Point(8, 21)
		Me.optPatternVisibilityAll.Name = "optPatternVisibilityAll"
		Me.optPatternVisibilityAll.Size = New System.Drawing.Size(76, 17)
		Me.optPatternVisibilityAll.TabIndex = 0
		Me.optPatternVisibilityAll.Text = "&All"
		'
		'fraTags
		'
		Me.fraTags.Controls.Add(Me.optTagVisibilityMostRecent)
		Me.fraTags.Controls.Add(Me.optTagVisibilityNone)
		Me.fraTags.Controls.Add(Me.optTagVisibilityRightEdge)
		Me.fraTags.Controls.Add(Me.optTagVisibilityAll)
		Me.fraTags.Location = New System.Drawing.Point(141, 501)
		Me.fraTags.Name = "fraTags"
		Me.fraTags.Size = New System.Drawing.Size(143, 112)
		Me.fraTags.TabIndex = 4
		Me.fraTags.TabStop = False
		Me.fraTags.Text = "Assistant Tags to Display"
		'
		'optTagVisibilityMostRecent
		'
		Me.optTagVisibilityMostRecent.Location = New System.Drawing.Point(9, 65)
		Me.optTagVisibilityMostRecent.Name = "optTagVisibilityMostRecent"
		Me.optTagVisibilityMostRecent.Size = New System.Drawing.Size(120, 17)
		Me.optTagVisibilityMostRecent.TabIndex = 2
		Me.optTagVisibilityMostRecent.Text = "&Most Recent"
		'
		'optTagVisibilityNone
		'
		Me.optTagVisibilityNone.Location = New System.Drawing.Point(9, 88)
		Me.optTagVisibilityNone.Name = "optTagVisibilityNone"
		Me.optTagVisibilityNone.Size = New System.Drawing.Size(84, 17)
		Me.optTagVisibilityNone.TabIndex = 3
		Me.optTagVisibilityNone.Text = "&None"
		'
		'optTagVisibilityRightEdge
		'
		Me.optTagVisibilityRightEdge.Location = New System.Drawing.Point(9, 42)
		Me.optTagVisibilityRightEdge.Name = "optTagVisibilityRightEdge"
		Me.optTagVisibilityRightEdge.Size = New System.Drawing.Size(128, 17)
		Me.optTagVisibilityRightEdge.TabIndex = 1
		Me.optTagVisibilityRightEdge.Text = "&Right Edge Only"
		'
		'optTagVisibilityAll
		'
		Me.optTagVisibilityAll.Location = New System.Drawing.Point(8, 19)
		Me.optTagVisibilityAll.Name = "optTagVisibilityAll"
		Me.optTagVisibilityAll.Size = New System.Drawing.Size(76, 17)
		Me.optTagVisibilityAll.TabIndex = 0
		Me.optTagVisibilityAll.Text = "&All"
		'
		'cmdStrength
		'
		Me.cmdStrength.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdStrength.Location = New System.Drawing.Point(135, 280)
		Me.cmdStrength.Name = "cmdStrength"
		Me.cmdStrength.Size = New System.Drawing.Size(64, 24)
		Me.cmdStrength.TabIndex = 9
		Me.cmdStrength.Text = "&Strength"
		'
		'fraPivots
		'
		Me.fraPivots.Controls.Add(Me.chkPivotsLT)
		Me.fraPivots.Controls.Add(Me.chkPivotsMT)
		Me.fraPivots.Controls.Add(Me.chkPivotsST)
		Me.fraPivots.Controls.Add(Me.Label3)
		Me.fraPivots.Controls.Add(Me.Label2)
		Me.fraPivots.Controls.Add(Me.Label1)
		Me.fraPivots.Location = New System.Drawing.Point(4, 619)
		Me.fraPivots.Name = "fraPivots"
		Me.fraPivots.Size = New System.Drawing.Size(280, 62)
		Me.fraPivots.TabIndex = 7
		Me.fraPivots.TabStop = False
		Me.fraPivots.Text = "Pivot Points"
		'
		'chkPivotsLT
		'
		Me.chkPivotsLT.Appearance = System.Windows.Forms.Appearance.Button
		Me.chkPivotsLT.Image = CType(resources.GetObject("chkPivotsLT.Image"), System.Drawing.Image)
		Me.chkPivotsLT.Location = New System.Drawing.Point(230, 19)
		Me.chkPivotsLT.Name = "chkPivotsLT"
		Me.chkPivotsLT.Size = New System.Drawing.Size(44, 36)
		Me.chkPivotsLT.TabIndex = 2
		'
		'chkPivotsMT
		'
		Me.chkPivotsMT.Appearance = System.Windows.Forms.Appearance.Button
		Me.chkPivotsMT.Image = CType(resources.GetObject("chkPivotsMT.Image"), System.Drawing.Image)
		Me.chkPivotsMT.Location = New System.Drawing.Point(145, 20)
		Me.chkPivotsMT.Name = "chkPivotsMT"
		Me.chkPivotsMT.Size = New System.Drawing.Size(44, 36)
		Me.chkPivotsMT.TabIndex = 1
		'
		'chkPivotsST
		'
		Me.chkPivotsST.Appearance = System.Windows.Forms.Appearance.Button
		Me.chkPivotsST.Image = CType(resources.GetObject("chkPivotsST.Image"), System.Drawing.Image)
		Me.chkPivotsST.Location = New System.Drawing.Point(43, 20)
		Me.chkPivotsST.Name = "chkPivotsST"
		Me.chkPivotsST.Size = New System.Drawing.Size(44, 36)
		Me.chkPivotsST.TabIndex = 0
		'
		'Label3
		'
		Me.Label3.AutoSize = True
		Me.Label3.Location = New System.Drawing.Point(196, 20)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(34, 13)
		Me.Label3.TabIndex = 5
		Me.Label3.Text = "Long:"
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Location = New System.Drawing.Point(95, 19)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(47, 13)
		Me.Label2.TabIndex = 4
		Me.Label2.Text = "Medium:"
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(6, 20)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(35, 13)
		Me.Label1.TabIndex = 3
		Me.Label1.Text = "Short:"
		'
		'fraAssistantDisplay
		'
		Me.fraAssistantDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraAssistantDisplay.Controls.Add(Me.cmdChangeTextColor)
		Me.fraAssistantDisplay.Controls.Add(Me.lblAssistantTextColor)
		Me.fraAssistantDisplay.Controls.Add(Me.lblAssistantText)
		Me.fraAssistantDisplay.Location = New System.Drawing.Point(290, 566)
		Me.fraAssistantDisplay.Name = "fraAssistantDisplay"
		Me.fraAssistantDisplay.Size = New System.Drawing.Size(320, 47)
		Me.fraAssistantDisplay.TabIndex = 6
		Me.fraAssistantDisplay.TabStop = False
		Me.fraAssistantDisplay.Text = "Assistant Display Settings"
		'
		'cmdChangeTextColor
		'
		Me.cmdChangeTextColor.Location = New System.Drawing.Point(222, 17)
		Me.cmdChangeTextColor.Name = "cmdChangeTextColor"
		Me.cmdChangeTextColor.Size = New System.Drawing.Size(64, 24)
		Me.cmdChangeTextColor.TabIndex = 2
		Me.cmdChangeTextColor.Text = "&Change.."
		'
		'lblAssistantTextColor
		'
		Me.lblAssistantTextColor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lblAssistantTextColor.Location = New System.Drawing.Point(124, 18)
		Me.lblAssistantTextColor.Name = "lblAssistantTextColor"
		Me.lblAssistantTextColor.Size = New System.Drawing.Size(92, 22)
		Me.lblAssistantTextColor.TabIndex = 1
		'
		'lblAssistantText
		'
		Me.lblAssistantText.Location = New System.Drawing.Point(8, 22)
		Me.lblAssistantText.Name = "lblAssistantText"
		Me.lblAssistantText.Size = New System.Drawing.Size(112, 16)
		Me.lblAssistantText.TabIndex = 0
		Me.lblAssistantText.Text = "Assistant Text Color: "
		'
		'fraFibonacci
		'
		Me.fraFibonacci.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraFibonacci.Controls.Add(Me.chkFibLT)
		Me.fraFibonacci.Controls.Add(Me.chkFibMT)
		Me.fraFibonacci.Controls.Add(Me.chkFibST)
		Me.fraFibonacci.Location = New System.Drawing.Point(290, 619)
		Me.fraFibonacci.Name = "fraFibonacci"
		Me.fraFibonacci.Size = New System.Drawing.Size(320, 62)
		Me.fraFibonacci.TabIndex = 8
		Me.fraFibonacci.TabStop = False
		Me.fraFibonacci.Text = "Fibonacci Indicators"
		'
		'chkFibLT
		'
		Me.chkFibLT.AutoSize = True
		Me.chkFibLT.Location = New System.Drawing.Point(149, 25)
		Me.chkFibLT.Name = "chkFibLT"
		Me.chkFibLT.Size = New System.Drawing.Size(50, 17)
		Me.chkFibLT.TabIndex = 2
		Me.chkFibLT.Text = "Long"
		'
		'chkFibMT
		'
		Me.chkFibMT.AutoSize = True
		Me.chkFibMT.Location = New System.Drawing.Point(78, 25)
		Me.chkFibMT.Name = "chkFibMT"
		Me.chkFibMT.Size = New System.Drawing.Size(63, 17)
		Me.chkFibMT.TabIndex = 1
		Me.chkFibMT.Text = "Medium"
		'
		'chkFibST
		'
		Me.chkFibST.AutoSize = True
		Me.chkFibST.Location = New System.Drawing.Point(11, 25)
		Me.chkFibST.Name = "chkFibST"
		Me.chkFibST.Size = New System.Drawing.Size(51, 17)
		Me.chkFibST.TabIndex = 0
		Me.chkFibST.Text = "Short"
		'
		'fraAnalyzeSettings
		'
		Me.fraAnalyzeSettings.BackColor = System.Drawing.SystemColors.Control
		Me.fraAnalyzeSettings.Controls.Add(Me.lblNumBarsToAnalyze)
		Me.fraAnalyzeSettings.Controls.Add(Me.lblAnalyzeBars)
		Me.fraAnalyzeSettings.Controls.Add(Me.txtBarsToRun)
		Me.fraAnalyzeSettings.Location = New System.Drawing.Point(4, 311)
		Me.fraAnalyzeSettings.Name = "fraAnalyzeSettings"
		Me.fraAnalyzeSettings.Size = New System.Drawing.Size(280, 43)
		Me.fraAnalyzeSettings.TabIndex = 2
		Me.fraAnalyzeSettings.TabStop = False
		Me.fraAnalyzeSettings.Text = "Analyze Settings"
		'
		'lblNumBarsToAnalyze
		'
		Me.lblNumBarsToAnalyze.Location = New System.Drawing.Point(8, 18)
		Me.lblNumBarsToAnalyze.Name = "lblNumBarsToAnalyze"
		Me.lblNumBarsToAnalyze.Size = New System.Drawing.Size(149, 16)
		Me.lblNumBarsToAnalyze.TabIndex = 3
		Me.lblNumBarsToAnalyze.Text = "Number of Bars to Analyze:"
		'
		'lblAnalyzeBars
		'
		Me.lblAnalyzeBars.Location = New System.Drawing.Point(227, 18)
		Me.lblAnalyzeBars.Name = "lblAnalyzeBars"
		Me.lblAnalyzeBars.Size = New System.Drawing.Size(32, 16)
		Me.lblAnalyzeBars.TabIndex = 2
		Me.lblAnalyzeBars.Text = "bars"
		'
		'txtBarsToRun
		'
		Me.txtBarsToRun.Location = New System.Drawing.Point(188, 15)
		Me.txtBarsToRun.MaxLength = 4
		Me.txtBarsToRun.Name = "txtBarsToRun"
		Me.txtBarsToRun.Size = New System.Drawing.Size(33, 20)
		Me.txtBarsToRun.TabIndex = 1
		Me.txtBarsToRun.Text = "500"
		'
		'cmdReport
		'
		Me.cmdReport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdReport.Location = New System.Drawing.Point(251, 154)
		Me.cmdReport.Name = "cmdReport"
		Me.cmdReport.Size = New System.Drawing.Size(64, 24)
		Me.cmdReport.TabIndex = 3
		Me.cmdReport.Text = "&Report"
		'
		'fraRightEdge
		'
		Me.fraRightEdge.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraRightEdge.BackColor = System.Drawing.SystemColors.Control
		Me.fraRightEdge.Controls.Add(Me.chkDisplayForming)
		Me.fraRightEdge.Controls.Add(Me.lblDisplayBars)
		Me.fraRightEdge.Controls.Add(Me.txtRightEdge)
		Me.fraRightEdge.Controls.Add(Me.lblRightEdge)
		Me.fraRightEdge.Location = New System.Drawing.Point(290, 501)
		Me.fraRightEdge.Name = "fraRightEdge"
		Me.fraRightEdge.Size = New System.Drawing.Size(320, 58)
		Me.fraRightEdge.TabIndex = 5
		Me.fraRightEdge.TabStop = False
		Me.fraRightEdge.Text = "Focus List && Charts Display Tolerance (Right Edge Only)"
		'
		'chkDisplayForming
		'
		Me.chkDisplayForming.Location = New System.Drawing.Point(11, 36)
		Me.chkDisplayForming.Name = "chkDisplayForming"
		Me.chkDisplayForming.Size = New System.Drawing.Size(257, 20)
		Me.chkDisplayForming.TabIndex = 4
		Me.chkDisplayForming.Text = "&Display Forming Patterns"
		'
		'lblDisplayBars
		'
		Me.lblDisplayBars.Location = New System.Drawing.Point(260, 20)
		Me.lblDisplayBars.Name = "lblDisplayBars"
		Me.lblDisplayBars.Size = New System.Drawing.Size(32, 16)
		Me.lblDisplayBars.TabIndex = 3
		Me.lblDisplayBars.Text = "bars"
		'
		'txtRightEdge
		'
		Me.txtRightEdge.Location = New System.Drawing.Point(222, 17)
		Me.txtRightEdge.MaxLength = 3
		Me.txtRightEdge.Name = "txtRightEdge"
		Me.txtRightEdge.Size = New System.Drawing.Size(32, 20)
		Me.txtRightEdge.TabIndex = 1
		Me.txtRightEdge.Text = "5"
		'
		'lblRightEdge
		'
		Me.lblRightEdge.Location = New System.Drawing.Point(8, 20)
		Me.lblRightEdge.Name = "lblRightEdge"
		Me.lblRightEdge.Size = New System.Drawing.Size(224, 16)
		Me.lblRightEdge.TabIndex = 0
		Me.lblRightEdge.Text = "Display Patterns&&Tags Found Within Last:"
		'
		'tdbSubPatterns
		'
		Me.tdbSubPatterns.AllowColMove = False
		Me.tdbSubPatterns.AllowColSelect = False
		Me.tdbSubPatterns.AllowRowSelect = False
		Me.tdbSubPatterns.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.tdbSubPatterns.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.tdbSubPatterns.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Flat
		Me.tdbSubPatterns.GroupByCaption = "Drag a column header here to group by that column"
		Me.tdbSubPatterns.Images.Add(CType(resources.GetObject("tdbSubPatterns.Images"), System.Drawing.Image))
		Me.tdbSubPatterns.Location = New System.Drawing.Point(205, 19)
		Me.tdbSubPatterns.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
		Me.tdbSubPatterns.Name = "tdbSubPatterns"
		Me.tdbSubPatterns.PreviewInfo.Location = New System.Drawing.Point(0, 0)
		Me.tdbSubPatterns.PreviewInfo.Size = New System.Drawing.Size(0, 0)
		Me.tdbSubPatterns.PreviewInfo.ZoomFactor = 75
		Me.tdbSubPatterns.PrintInfo.PageSettings = CType(resources.GetObject("tdbSubPatterns.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
		Me.tdbSubPatterns.RecordSelectors = False
		Me.tdbSubPatterns.Size = New System.Drawing.Size(393, 255)
		Me.tdbSubPatterns.TabIndex = 10
		Me.tdbSubPatterns.Text = "C1TrueDBGrid1"
		Me.tdbSubPatterns.PropBag = resources.GetString("tdbSubPatterns.PropBag")
		'
		'chkEnabled
		'
		Me.chkEnabled.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.chkEnabled.AutoSize = True
		Me.chkEnabled.Location = New System.Drawing.Point(205, 285)
		Me.chkEnabled.Name = "chkEnabled"
		Me.chkEnabled.Size = New System.Drawing.Size(65, 17)
		Me.chkEnabled.TabIndex = 11
		Me.chkEnabled.Text = "&Enabled"
		Me.chkEnabled.UseVisualStyleBackColor = True
		'
		'chkShort
		'
		Me.chkShort.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.chkShort.AutoSize = True
		Me.chkShort.Location = New System.Drawing.Point(425, 285)
		Me.chkShort.Name = "chkShort"
		Me.chkShort.Size = New System.Drawing.Size(51, 17)
		Me.chkShort.TabIndex = 12
		Me.chkShort.Text = "Short"
		Me.chkShort.UseVisualStyleBackColor = True
		'
		'chkMedium
		'
		Me.chkMedium.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.chkMedium.AutoSize = True
		Me.chkMedium.Location = New System.Drawing.Point(482, 285)
		Me.chkMedium.Name = "chkMedium"
		Me.chkMedium.Size = New System.Drawing.Size(63, 17)
		Me.chkMedium.TabIndex = 13
		Me.chkMedium.Text = "Medium"
		Me.chkMedium.UseVisualStyleBackColor = True
		'
		'chkLong
		'
		Me.chkLong.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.chkLong.AutoSize = True
		Me.chkLong.Location = New System.Drawing.Point(551, 285)
		Me.chkLong.Name = "chkLong"
		Me.chkLong.Size = New System.Drawing.Size(50, 17)
		Me.chkLong.TabIndex = 14
		Me.chkLong.Text = "Long"
		Me.chkLong.UseVisualStyleBackColor = True
		'
		'chkFL
		'
		Me.chkFL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.chkFL.AutoSize = True
		Me.chkFL.Location = New System.Drawing.Point(276, 285)
		Me.chkFL.Name = "chkFL"
		Me.chkFL.Size = New System.Drawing.Size(38, 17)
		Me.chkFL.TabIndex = 15
		Me.chkFL.Text = "FL"
		Me.chkFL.UseVisualStyleBackColor = True
		'
		'GroupBox1
		'
		Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.GroupBox1.Controls.Add(Me.cmdEnableAll)
		Me.GroupBox1.Controls.Add(Me.tdbPatterns)
		Me.GroupBox1.Controls.Add(Me.cmdEditPattern)
		Me.GroupBox1.Controls.Add(Me.cmdStrength)
		Me.GroupBox1.Controls.Add(Me.chkFL)
		Me.GroupBox1.Controls.Add(Me.tdbSubPatterns)
		Me.GroupBox1.Controls.Add(Me.chkLong)
		Me.GroupBox1.Controls.Add(Me.chkEnabled)
		Me.GroupBox1.Controls.Add(Me.chkMedium)
		Me.GroupBox1.Controls.Add(Me.chkShort)
		Me.GroupBox1.Location = New System.Drawing.Point(4, 1)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(607, 310)
		Me.GroupBox1.TabIndex = 16
		Me.GroupBox1.TabStop = False
		Me.GroupBox1.Text = "Patterns"
		'
		'cmdEnableAll
		'
		Me.cmdEnableAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdEnableAll.Location = New System.Drawing.Point(330, 280)
		Me.cmdEnableAll.Name = "cmdEnableAll"
		Me.cmdEnableAll.Size = New System.Drawing.Size(64, 24)
		Me.cmdEnableAll.TabIndex = 19
		Me.cmdEnableAll.Text = "&Enable All"
		'
		'fraStats
		'
		Me.fraStats.BackColor = System.Drawing.SystemColors.Control
		Me.fraStats.Controls.Add(Me.tdbStatistics)
		Me.fraStats.Controls.Add(Me.cmdReport)
		Me.fraStats.Location = New System.Drawing.Point(290, 311)
		Me.fraStats.Name = "fraStats"
		Me.fraStats.Size = New System.Drawing.Size(321, 184)
		Me.fraStats.TabIndex = 17
		Me.fraStats.TabStop = False
		Me.fraStats.Text = "Statistical Results"
		'
		'tdbStatistics
		'
		Me.tdbStatistics.AllowColMove = False
		Me.tdbStatistics.AllowColSelect = False
		Me.tdbStatistics.AllowRowSelect = False
		Me.tdbStatistics.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.tdbStatistics.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.tdbStatistics.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Flat
		Me.tdbStatistics.GroupByCaption = "Drag a column header here to group by that column"
		Me.tdbStatistics.Images.Add(CType(resources.GetObject("tdbStatistics.Images"), System.Drawing.Image))
		Me.tdbStatistics.Location = New System.Drawing.Point(6, 13)
		Me.tdbStatistics.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
		Me.tdbStatistics.Name = "tdbStatistics"
		Me.tdbStatistics.PreviewInfo.Location = New System.Drawing.Point(0, 0)
		Me.tdbStatistics.PreviewInfo.Size = New System.Drawing.Size(0, 0)
		Me.tdbStatistics.PreviewInfo.ZoomFactor = 75
		Me.tdbStatistics.PrintInfo.PageSettings = CType(resources.GetObject("tdbStatistics.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
		Me.tdbStatistics.RecordSelectors = False
		Me.tdbStatistics.Size = New System.Drawing.Size(309, 135)
		Me.tdbStatistics.TabIndex = 11
		Me.tdbStatistics.Text = "C1TrueDBGrid1"
		Me.tdbStatistics.PropBag = resources.GetString("tdbStatistics.PropBag")
		'
		'lblPatternsFound
		'
		Me.lblPatternsFound.Location = New System.Drawing.Point(138, 42)
		Me.lblPatternsFound.Name = "lblPatternsFound"
		Me.lblPatternsFound.Size = New System.Drawing.Size(128, 16)
		Me.lblPatternsFound.TabIndex = 13
		Me.lblPatternsFound.Text = "Patterns Found: 2,178"
		'
		'lblNumPatterns
		'
		Me.lblNumPatterns.Location = New System.Drawing.Point(138, 17)
		Me.lblNumPatterns.Name = "lblNumPatterns"
		Me.lblNumPatterns.Size = New System.Drawing.Size(128, 16)
		Me.lblNumPatterns.TabIndex = 12
		Me.lblNumPatterns.Text = "Pattern Types: 58"
		'
		'lblMinNum
		'
		Me.lblMinNum.Location = New System.Drawing.Point(8, 18)
		Me.lblMinNum.Name = "lblMinNum"
		Me.lblMinNum.Size = New System.Drawing.Size(65, 16)
		Me.lblMinNum.TabIndex = 5
		Me.lblMinNum.Text = "Min #:"
		'
		'txtMinNum
		'
		Me.txtMinNum.Location = New System.Drawing.Point(76, 14)
		Me.txtMinNum.MaxLength = 4
		Me.txtMinNum.Name = "txtMinNum"
		Me.txtMinNum.Size = New System.Drawing.Size(33, 20)
		Me.txtMinNum.TabIndex = 4
		'
		'fraFilter
		'
		Me.fraFilter.BackColor = System.Drawing.SystemColors.Control
		Me.fraFilter.Controls.Add(Me.chkFilterAll)
		Me.fraFilter.Controls.Add(Me.cmdRestore)
		Me.fraFilter.Controls.Add(Me.lblPatternsFound)
		Me.fraFilter.Controls.Add(Me.cmdApply)
		Me.fraFilter.Controls.Add(Me.lblNumPatterns)
		Me.fraFilter.Controls.Add(Me.lblMaxADD)
		Me.fraFilter.Controls.Add(Me.txtMaxADD)
		Me.fraFilter.Controls.Add(Me.lblMinAPR)
		Me.fraFilter.Controls.Add(Me.txtMinAPR)
		Me.fraFilter.Controls.Add(Me.lblMinHR)
		Me.fraFilter.Controls.Add(Me.txtMinHR)
		Me.fraFilter.Controls.Add(Me.lblMinPPT)
		Me.fraFilter.Controls.Add(Me.txtMinPPT)
		Me.fraFilter.Controls.Add(Me.lblMinNum)
		Me.fraFilter.Controls.Add(Me.txtMinNum)
		Me.fraFilter.Location = New System.Drawing.Point(4, 360)
		Me.fraFilter.Name = "fraFilter"
		Me.fraFilter.Size = New System.Drawing.Size(280, 135)
		Me.fraFilter.TabIndex = 18
		Me.fraFilter.TabStop = False
		Me.fraFilter.Text = "Filter Patterns"
		'
		'chkFilterAll
		'
		Me.chkFilterAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.chkFilterAll.AutoSize = True
		Me.chkFilterAll.Location = New System.Drawing.Point(122, 82)
		Me.chkFilterAll.Name = "chkFilterAll"
		Me.chkFilterAll.Size = New System.Drawing.Size(150, 17)
		Me.chkFilterAll.TabIndex = 16
		Me.chkFilterAll.Text = "Filter Patterns w/o Results"
		Me.chkFilterAll.UseVisualStyleBackColor = True
		'
		'cmdRestore
		'
		Me.cmdRestore.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdRestore.Location = New System.Drawing.Point(199, 105)
		Me.cmdRestore.Name = "cmdRestore"
		Me.cmdRestore.Size = New System.Drawing.Size(64, 24)
		Me.cmdRestore.TabIndex = 15
		Me.cmdRestore.Text = "Restore"
		'
		'cmdApply
		'
		Me.cmdApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdApply.Location = New System.Drawing.Point(122, 105)
		Me.cmdApply.Name = "cmdApply"
		Me.cmdApply.Size = New System.Drawing.Size(64, 24)
		Me.cmdApply.TabIndex = 14
		Me.cmdApply.Text = "&Apply"
		'
		'lblMaxADD
		'
		Me.lblMaxADD.Location = New System.Drawing.Point(8, 114)
		Me.lblMaxADD.Name = "lblMaxADD"
		Me.lblMaxADD.Size = New System.Drawing.Size(65, 16)
		Me.lblMaxADD.TabIndex = 13
		Me.lblMaxADD.Text = "Max ADD:"
		'
		'txtMaxADD
		'
		Me.txtMaxADD.Location = New System.Drawing.Point(76, 110)
		Me.txtMaxADD.MaxLength = 4
		Me.txtMaxADD.Name = "txtMaxADD"
		Me.txtMaxADD.Size = New System.Drawing.Size(33, 20)
		Me.txtMaxADD.TabIndex = 12
		'
		'lblMinAPR
		'
		Me.lblMinAPR.Location = New System.Drawing.Point(8, 90)
		Me.lblMinAPR.Name = "lblMinAPR"
		Me.lblMinAPR.Size = New System.Drawing.Size(65, 16)
		Me.lblMinAPR.TabIndex = 11
		Me.lblMinAPR.Text = "Min APR:"
		'
		'txtMinAPR
		'
		Me.txtMinAPR.Location = New System.Drawing.Point(76, 86)
		Me.txtMinAPR.MaxLength = 4
		Me.txtMinAPR.Name = "txtMinAPR"
		Me.txtMinAPR.Size = New System.Drawing.Size(33, 20)
		Me.txtMinAPR.TabIndex = 10
		'
		'lblMinHR
		'
		Me.lblMinHR.Location = New System.Drawing.Point(8, 67)
		Me.lblMinHR.Name = "lblMinHR"
		Me.lblMinHR.Size = New System.Drawing.Size(65, 16)
		Me.lblMinHR.TabIndex = 9
		Me.lblMinHR.Text = "Min HR:"
		'
		'txtMinHR
		'
		Me.txtMinHR.Location = New System.Drawing.Point(76, 62)
		Me.txtMinHR.MaxLength = 4
		Me.txtMinHR.Name = "txtMinHR"
		Me.txtMinHR.Size = New System.Drawing.Size(33, 20)
		Me.txtMinHR.TabIndex = 8
		'
		'lblMinPPT
		'
		Me.lblMinPPT.Location = New System.Drawing.Point(8, 42)
		Me.lblMinPPT.Name = "lblMinPPT"
		Me.lblMinPPT.Size = New System.Drawing.Size(65, 16)
		Me.lblMinPPT.TabIndex = 7
		Me.lblMinPPT.Text = "Min PPT:"
		'
		'txtMinPPT
		'
		Me.txtMinPPT.Location = New System.Drawing.Point(76, 38)
		Me.txtMinPPT.MaxLength = 4
		Me.txtMinPPT.Name = "txtMinPPT"
		Me.txtMinPPT.Size = New System.Drawing.Size(33, 20)
		Me.txtMinPPT.TabIndex = 6
		'
		'frmPatternsCPRM3
		'
		Me.AcceptButton = Me.cmdClose
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.ClientSize = New System.Drawing.Size(614, 710)
		Me.Controls.Add(Me.fraFilter)
		Me.Controls.Add(Me.fraStats)
		Me.Controls.Add(Me.GroupBox1)
		Me.Controls.Add(Me.fraTags)
		Me.Controls.Add(Me.fraPatterns)
		Me.Controls.Add(Me.fraRightEdge)
		Me.Controls.Add(Me.fraAnalyzeSettings)
		Me.Controls.Add(Me.fraFibonacci)
		Me.Controls.Add(Me.fraAssistantDisplay)
		Me.Controls.Add(Me.fraPivots)
		Me.Controls.Add(Me.cmdClose)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmPatternsCPRM3"
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "frmPatternsCPRM3"
		CType(Me.tdbPatterns, System.ComponentModel.ISupportInitialize).EndInit()
		Me.fraPatterns.ResumeLayout(False)
		Me.fraTags.ResumeLayout(False)
		Me.fraPivots.ResumeLayout(False)
		Me.fraPivots.PerformLayout()
		Me.fraAssistantDisplay.ResumeLayout(False)
		Me.fraFibonacci.ResumeLayout(False)
		Me.fraFibonacci.PerformLayout()
		Me.fraAnalyzeSettings.ResumeLayout(False)
		Me.fraAnalyzeSettings.PerformLayout()
		Me.fraRightEdge.ResumeLayout(False)
		Me.fraRightEdge.PerformLayout()
		CType(Me.tdbSubPatterns, System.ComponentModel.ISupportInitialize).EndInit()
		Me.GroupBox1.ResumeLayout(False)
		Me.GroupBox1.PerformLayout()
		Me.fraStats.ResumeLayout(False)
		CType(Me.tdbStatistics, System.ComponentModel.ISupportInitialize).EndInit()
		Me.fraFilter.ResumeLayout(False)
		Me.fraFilter.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
