Partial Class mdiMain
	Inherits VelmeVik80.frmDirectX
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mdiMain))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtSymbol = New System.Windows.Forms.TextBox()
        Me.tmrProcessCmds = New System.Windows.Forms.Timer(Me.components)
        Me.tmrProcessSymbol = New System.Windows.Forms.Timer(Me.components)
        Me.tmrEODUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.tmrTesting = New System.Windows.Forms.Timer(Me.components)
        Me.tmrExit = New System.Windows.Forms.Timer(Me.components)
        Me.tmrAnimation = New System.Windows.Forms.Timer(Me.components)
        Me.tmrRender = New System.Windows.Forms.Timer(Me.components)
        Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog()
        Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog()
        Me.mnuFileOpenProfile0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpManual0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestMeasurementSpecific0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileSeparator0 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFileMainImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileImportSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFileImportBrowse = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileImportData = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFileSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrintReports = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileOpenSeparatorPre = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFileOpenSeparatorPost = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditDataSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditServerSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditSymbolList = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditChartOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuEditToDoList = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditPatterns = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditVotePCs = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditSetups = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditVBA = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuEditMapOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditNewLeadingIndicator = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditLeadingIndicator = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditTransform = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExchangeEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHolidayEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditBrokerSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditTradePlans = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEliteTraderSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuEditEliteTrader = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewCharts = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewList = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewList2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewBrokerage = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewQuickTrade = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewPositions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewFulcrumManager = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewTradeThrottle = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewAllSessions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuViewPlaybackFeature = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewPatternsFeature = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsMoneyZone = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuToolsInitializeDatafeed = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsDisconnect = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuToolsEnableGeometryServer = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsDisableGeometryServer = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuEditBackupGroupsLocation = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditRestoreGroupsLocation = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsSeparator21 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuEditResetGroupsLocation = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewReset = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuViewCheckSpeed = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsImportPriorSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWindowHideShowCharts = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWindowCloseAllCharts = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWindowTileHorizontal = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWindowTileVerticle = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpTutorials = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpContents = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpIndicatorsSystems = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpManuals = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpDalrizaOnTheWeb = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpVelmeVikHome = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpTechnicalSupport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpForum = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpDalrizaClub = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHelpRegistration = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTest = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestAllShortRun = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestAllFullRun = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestLocaleSetToInternational = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestLocaleResetToEnglish = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTestAlerts = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestChartBook = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestCharting = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestDataFeeds = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestEditList = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestErrorHandling = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestErrorHandlingSolved = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestErrorHandlingUnsolved = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestErrorHandlingExchangeMgrSolved = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestErrorHandlingExchangeMgrUnSolved = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestErrorHandlingLoadSaveSolved = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestErrorHandlingLoadSaveUnsolved = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestErrorHandlingGraphsSolved = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestErrorHandlingGraphsUnsolved = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestErrorHandlingIndicatorSolved = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestErrorHandlingIndicatorUnsolved = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestErrorHandlingMeasureSolved = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestErrorHandlingMeasureUnsolved = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestErrorHandlingControlsSolved = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestErrorHandlingControlsUnsolved = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestErrorHandlingReportingEngineSolved = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestErrorHandlingReportingEngineUnSolved = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestExchangeInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestFileMenus = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestGraphicalObjects = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestIndicators = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestLinks = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestMeasurements = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestMeasurementsAllShortRun = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestMeasurementsAllFullRun = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestMeasurementSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTestPageUpDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestSizing = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestSmoke = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestFullTest = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestTBOs = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestTransforms = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestProfiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestUserInterface = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestUserInterfaceSpecificRandom = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTestUserInterfaceRandom = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpGXTraderQuickStart = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainMenu1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtSymbol
        '
        Me.txtSymbol.AcceptsReturn = True
        Me.txtSymbol.BackColor = System.Drawing.Color.White
        Me.txtSymbol.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtSymbol.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSymbol.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSymbol.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSymbol.Location = New System.Drawing.Point(118, 27)
        Me.txtSymbol.MaxLength = 0
        Me.txtSymbol.Name = "txtSymbol"
        Me.txtSymbol.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSymbol.Size = New System.Drawing.Size(50, 13)
        Me.txtSymbol.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.txtSymbol, "Find symbol")
        '
        'tmrProcessCmds
        '
        Me.tmrProcessCmds.Interval = 50
        '
        'tmrProcessSymbol
        '
        '
        'tmrEODUpdate
        '
        Me.tmrEODUpdate.Interval = 60000
        '
        'tmrTesting
        '
        Me.tmrTesting.Interval = 1
        '
        'tmrExit
        '
        Me.tmrExit.Interval = 10
        '
        'tmrAnimation
        '
        Me.tmrAnimation.Interval = 250
        '
        'tmrRender
        '
        Me.tmrRender.Interval = 1000
        '
        'mnuFileOpenProfile0
        '
        Me.mnuFileOpenProfile0.Name = "mnuFileOpenProfile0"
        Me.mnuFileOpenProfile0.Size = New System.Drawing.Size(213, 22)
        Me.mnuFileOpenProfile0.Text = "Open profile (place holder)"
        Me.mnuFileOpenProfile0.Visible = False
        '
        'mnuHelpManual0
        '
        Me.mnuHelpManual0.Name = "mnuHelpManual0"
        Me.mnuHelpManual0.Size = New System.Drawing.Size(181, 22)
        Me.mnuHelpManual0.Text = "Manual Place Holder"
        Me.mnuHelpManual0.Visible = False
        '
        'mnuTestMeasurementSpecific0
        '
        Me.mnuTestMeasurementSpecific0.Name = "mnuTestMeasurementSpecific0"
        Me.mnuTestMeasurementSpecific0.Size = New System.Drawing.Size(154, 22)
        Me.mnuTestMeasurementSpecific0.Text = "Place Holder"
        Me.mnuTestMeasurementSpecific0.Visible = False
        '
        'MainMenu1
        '
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit, Me.mnuView, Me.mnuTools, Me.mnuWindow, Me.mnuHelp, Me.mnuTest})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Size = New System.Drawing.Size(950, 24)
        Me.MainMenu1.TabIndex = 3
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileNew, Me.mnuFileOpen, Me.mnuFileSeparator0, Me.mnuFileMainImport, Me.mnuFileImportData, Me.mnuFileSeparator1, Me.mnuFileSaveAs, Me.mnuFileDelete, Me.mnuPrintReports, Me.mnuFileOpenSeparatorPre, Me.mnuFileOpenProfile0, Me.mnuFileOpenSeparatorPost, Me.mnuFileExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(35, 20)
        Me.mnuFile.Text = "&File"
        '
        'mnuFileNew
        '
        Me.mnuFileNew.Name = "mnuFileNew"
        Me.mnuFileNew.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.mnuFileNew.Size = New System.Drawing.Size(213, 22)
        Me.mnuFileNew.Text = "&New..."
        '
        'mnuFileOpen
        '
        Me.mnuFileOpen.Name = "mnuFileOpen"
        Me.mnuFileOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.mnuFileOpen.Size = New System.Drawing.Size(213, 22)
        Me.mnuFileOpen.Text = "&Open..."
        '
        'mnuFileSeparator0
        '
        Me.mnuFileSeparator0.Name = "mnuFileSeparator0"
        Me.mnuFileSeparator0.Size = New System.Drawing.Size(210, 6)
        '
        'mnuFileMainImport
        '
        Me.mnuFileMainImport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileImportSeparator, Me.mnuFileImportBrowse})
        Me.mnuFileMainImport.Name = "mnuFileMainImport"
        Me.mnuFileMainImport.Size = New System.Drawing.Size(213, 22)
        Me.mnuFileMainImport.Text = "Import Symbols"
        '
        'mnuFileImportSeparator
        '
        Me.mnuFileImportSeparator.Name = "mnuFileImportSeparator"
        Me.mnuFileImportSeparator.Size = New System.Drawing.Size(129, 6)
        '
        'mnuFileImportBrowse
        '
        Me.mnuFileImportBrowse.Name = "mnuFileImportBrowse"
        Me.mnuFileImportBrowse.Size = New System.Drawing.Size(132, 22)
        Me.mnuFileImportBrowse.Text = "browse..."
        '
        'mnuFileImportData
        '
        Me.mnuFileImportData.Name = "mnuFileImportData"
        Me.mnuFileImportData.Size = New System.Drawing.Size(213, 22)
        Me.mnuFileImportData.Text = "FileImportData"
        '
        'mnuFileSeparator1
        '
        Me.mnuFileSeparator1.Name = "mnuFileSeparator1"
        Me.mnuFileSeparator1.Size = New System.Drawing.Size(210, 6)
        '
        'mnuFileSaveAs
        '
        Me.mnuFileSaveAs.Name = "mnuFileSaveAs"
        Me.mnuFileSaveAs.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mnuFileSaveAs.Size = New System.Drawing.Size(213, 22)
        Me.mnuFileSaveAs.Text = "&Save As..."
        '
        'mnuFileDelete
        '
        Me.mnuFileDelete.Name = "mnuFileDelete"
        Me.mnuFileDelete.Size = New System.Drawing.Size(213, 22)
        Me.mnuFileDelete.Text = "&Delete"
        '
        'mnuPrintReports
        '
        Me.mnuPrintReports.Name = "mnuPrintReports"
        Me.mnuPrintReports.Size = New System.Drawing.Size(213, 22)
        Me.mnuPrintReports.Text = "Print Reports..."
        Me.mnuPrintReports.Visible = False
        '
        'mnuFileOpenSeparatorPre
        '
        Me.mnuFileOpenSeparatorPre.Name = "mnuFileOpenSeparatorPre"
        Me.mnuFileOpenSeparatorPre.Size = New System.Drawing.Size(210, 6)
        '
        'mnuFileOpenSeparatorPost
        '
        Me.mnuFileOpenSeparatorPost.Name = "mnuFileOpenSeparatorPost"
        Me.mnuFileOpenSeparatorPost.Size = New System.Drawing.Size(210, 6)
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Name = "mnuFileExit"
        Me.mnuFileExit.Size = New System.Drawing.Size(213, 22)
        Me.mnuFileExit.Text = "&Exit"
        '
        'mnuEdit
        '
        Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEditDataSettings, Me.mnuEditServerSettings, Me.mnuEditSymbolList, Me.mnuEditChartOptions, Me.mnuEditSeparator, Me.mnuEditToDoList, Me.mnuEditPatterns, Me.mnuEditVotePCs, Me.mnuEditSetups, Me.mnuEditVBA, Me.mnuEditSeparator1, Me.mnuEditMapOptions, Me.mnuEditNewLeadingIndicator, Me.mnuEditLeadingIndicator, Me.mnuEditTransform, Me.mnuEditSeparator2, Me.mnuExchangeEdit, Me.mnuHolidayEdit, Me.mnuEditBrokerSettings, Me.mnuEditTradePlans, Me.mnuEliteTraderSeparator, Me.mnuEditEliteTrader})
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Size = New System.Drawing.Size(37, 20)
        Me.mnuEdit.Text = "&Edit"
        '
        'mnuEditDataSettings
        '
        Me.mnuEditDataSettings.Name = "mnuEditDataSettings"
        Me.mnuEditDataSettings.Size = New System.Drawing.Size(203, 22)
        Me.mnuEditDataSettings.Text = "&Data Provider..."
        '
        'mnuEditServerSettings
        '
        Me.mnuEditServerSettings.Name = "mnuEditServerSettings"
        Me.mnuEditServerSettings.Size = New System.Drawing.Size(203, 22)
        Me.mnuEditServerSettings.Text = "S&erver Settings..."
        Me.mnuEditServerSettings.Visible = False
        '
        'mnuEditSymbolList
        '
        Me.mnuEditSymbolList.Enabled = False
        Me.mnuEditSymbolList.Name = "mnuEditSymbolList"
        Me.mnuEditSymbolList.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.mnuEditSymbolList.Size = New System.Drawing.Size(203, 22)
        Me.mnuEditSymbolList.Text = "S&ymbol List..."
        '
        'mnuEditChartOptions
        '
        Me.mnuEditChartOptions.Name = "mnuEditChartOptions"
        Me.mnuEditChartOptions.Size = New System.Drawing.Size(203, 22)
        Me.mnuEditChartOptions.Text = "Chart &Options..."
        '
        'mnuEditSeparator
        '
        Me.mnuEditSeparator.Name = "mnuEditSeparator"
        Me.mnuEditSeparator.Size = New System.Drawing.Size(200, 6)
        '
        'mnuEditToDoList
        '
        Me.mnuEditToDoList.Name = "mnuEditToDoList"
        Me.mnuEditToDoList.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.mnuEditToDoList.Size = New System.Drawing.Size(203, 22)
        Me.mnuEditToDoList.Text = "&Strategies..."
        '
        'mnuEditPatterns
        '
        Me.mnuEditPatterns.Name = "mnuEditPatterns"
        Me.mnuEditPatterns.Size = New System.Drawing.Size(203, 22)
        Me.mnuEditPatterns.Text = "&Patterns..."
        '
        'mnuEditVotePCs
        '
        Me.mnuEditVotePCs.Name = "mnuEditVotePCs"
        Me.mnuEditVotePCs.Size = New System.Drawing.Size(203, 22)
        Me.mnuEditVotePCs.Text = "&Timeframes..."
        '
        'mnuEditSetups
        '
        Me.mnuEditSetups.Name = "mnuEditSetups"
        Me.mnuEditSetups.Size = New System.Drawing.Size(203, 22)
        Me.mnuEditSetups.Text = "Setups..."
        '
        'mnuEditVBA
        '
        Me.mnuEditVBA.Name = "mnuEditVBA"
        Me.mnuEditVBA.Size = New System.Drawing.Size(203, 22)
        Me.mnuEditVBA.Text = "OmniLanguage"
        '
        'mnuEditSeparator1
        '
        Me.mnuEditSeparator1.Name = "mnuEditSeparator1"
        Me.mnuEditSeparator1.Size = New System.Drawing.Size(200, 6)
        '
        'mnuEditMapOptions
        '
        Me.mnuEditMapOptions.Name = "mnuEditMapOptions"
        Me.mnuEditMapOptions.Size = New System.Drawing.Size(203, 22)
        Me.mnuEditMapOptions.Text = "&Map Options..."
        '
        'mnuEditNewLeadingIndicator
        '
        Me.mnuEditNewLeadingIndicator.Name = "mnuEditNewLeadingIndicator"
        Me.mnuEditNewLeadingIndicator.Size = New System.Drawing.Size(203, 22)
        Me.mnuEditNewLeadingIndicator.Text = "Add Leading Indicator"
        '
        'mnuEditLeadingIndicator
        '
        Me.mnuEditLeadingIndicator.Name = "mnuEditLeadingIndicator"
        Me.mnuEditLeadingIndicator.Size = New System.Drawing.Size(203, 22)
        Me.mnuEditLeadingIndicator.Text = "Leading &Indicator..."
        '
        'mnuEditTransform
        '
        Me.mnuEditTransform.Name = "mnuEditTransform"
        Me.mnuEditTransform.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
        Me.mnuEditTransform.Size = New System.Drawing.Size(203, 22)
        Me.mnuEditTransform.Text = "T&ransform..."
        '
        'mnuEditSeparator2
        '
        Me.mnuEditSeparator2.Name = "mnuEditSeparator2"
        Me.mnuEditSeparator2.Size = New System.Drawing.Size(200, 6)
        '
        'mnuExchangeEdit
        '
        Me.mnuExchangeEdit.Name = "mnuExchangeEdit"
        Me.mnuExchangeEdit.Size = New System.Drawing.Size(203, 22)
        Me.mnuExchangeEdit.Text = "E&xchange Information..."
        '
        'mnuHolidayEdit
        '
        Me.mnuHolidayEdit.Name = "mnuHolidayEdit"
        Me.mnuHolidayEdit.Size = New System.Drawing.Size(203, 22)
        Me.mnuHolidayEdit.Text = "&Holiday Information..."
        '
        'mnuEditBrokerSettings
        '
        Me.mnuEditBrokerSettings.Name = "mnuEditBrokerSettings"
        Me.mnuEditBrokerSettings.Size = New System.Drawing.Size(203, 22)
        Me.mnuEditBrokerSettings.Text = "&Broker Settings"
        '
        'mnuEditTradePlans
        '
        Me.mnuEditTradePlans.Name = "mnuEditTradePlans"
        Me.mnuEditTradePlans.Size = New System.Drawing.Size(203, 22)
        Me.mnuEditTradePlans.Text = "Trade P&lans"
        '
        'mnuEliteTraderSeparator
        '
        Me.mnuEliteTraderSeparator.Name = "mnuEliteTraderSeparator"
        Me.mnuEliteTraderSeparator.Size = New System.Drawing.Size(200, 6)
        '
        'mnuEditEliteTrader
        '
        Me.mnuEditEliteTrader.Name = "mnuEditEliteTrader"
        Me.mnuEditEliteTrader.Size = New System.Drawing.Size(203, 22)
        Me.mnuEditEliteTrader.Text = "Elite Trader"
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuViewCharts, Me.mnuViewList, Me.mnuViewList2, Me.mnuViewBrokerage, Me.mnuViewQuickTrade, Me.mnuViewPositions, Me.mnuViewFulcrumManager, Me.mnuViewTradeThrottle, Me.mnuViewAllSessions, Me.mnuViewSeparator, Me.mnuViewPlaybackFeature, Me.mnuViewPatternsFeature})
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Size = New System.Drawing.Size(41, 20)
        Me.mnuView.Text = "&View"
        '
        'mnuViewCharts
        '
        Me.mnuViewCharts.Checked = True
        Me.mnuViewCharts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuViewCharts.Name = "mnuViewCharts"
        Me.mnuViewCharts.ShortcutKeyDisplayString = "Space"
        Me.mnuViewCharts.Size = New System.Drawing.Size(244, 22)
        Me.mnuViewCharts.Text = "&Charts"
        '
        'mnuViewList
        '
        Me.mnuViewList.Checked = True
        Me.mnuViewList.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuViewList.Name = "mnuViewList"
        Me.mnuViewList.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.L), System.Windows.Forms.Keys)
        Me.mnuViewList.Size = New System.Drawing.Size(244, 22)
        Me.mnuViewList.Text = "&List"
        '
        'mnuViewList2
        '
        Me.mnuViewList2.Name = "mnuViewList2"
        Me.mnuViewList2.Size = New System.Drawing.Size(244, 22)
        Me.mnuViewList2.Text = "Second List"
        '
        'mnuViewBrokerage
        '
        Me.mnuViewBrokerage.Name = "mnuViewBrokerage"
        Me.mnuViewBrokerage.Size = New System.Drawing.Size(244, 22)
        Me.mnuViewBrokerage.Text = "Brokerage"
        '
        'mnuViewQuickTrade
        '
        Me.mnuViewQuickTrade.Name = "mnuViewQuickTrade"
        Me.mnuViewQuickTrade.Size = New System.Drawing.Size(252, 22)
        Me.mnuViewQuickTrade.Text = "Quick Trade"
        '
        'mnuViewPositions
        '
        Me.mnuViewPositions.Name = "mnuViewPositions"
        Me.mnuViewPositions.Size = New System.Drawing.Size(244, 22)
        Me.mnuViewPositions.Text = "Positions"
        '
        'mnuViewFulcrumManager
        '
        Me.mnuViewFulcrumManager.Name = "mnuViewFulcrumManager"
        Me.mnuViewFulcrumManager.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.mnuViewFulcrumManager.Size = New System.Drawing.Size(244, 22)
        Me.mnuViewFulcrumManager.Text = "Fulcrum Trading Manager"
        '
        'mnuViewTradeThrottle
        '
        Me.mnuViewTradeThrottle.Name = "mnuViewTradeThrottle"
        Me.mnuViewTradeThrottle.Size = New System.Drawing.Size(244, 22)
        Me.mnuViewTradeThrottle.Text = "Trade Throttle"
        '
        'mnuViewAllSessions
        '
        Me.mnuViewAllSessions.Name = "mnuViewAllSessions"
        Me.mnuViewAllSessions.Size = New System.Drawing.Size(244, 22)
        Me.mnuViewAllSessions.Text = "All Sessions"
        '
        'mnuViewSeparator
        '
        Me.mnuViewSeparator.Name = "mnuViewSeparator"
        Me.mnuViewSeparator.Size = New System.Drawing.Size(241, 6)
        '
        'mnuViewPlaybackFeature
        '
        Me.mnuViewPlaybackFeature.Name = "mnuViewPlaybackFeature"
        Me.mnuViewPlaybackFeature.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.B), System.Windows.Forms.Keys)
        Me.mnuViewPlaybackFeature.Size = New System.Drawing.Size(244, 22)
        Me.mnuViewPlaybackFeature.Text = "&Playback Feature"
        '
        'mnuViewPatternsFeature
        '
        Me.mnuViewPatternsFeature.Name = "mnuViewPatternsFeature"
        Me.mnuViewPatternsFeature.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.mnuViewPatternsFeature.Size = New System.Drawing.Size(244, 22)
        Me.mnuViewPatternsFeature.Text = "&Patterns Feature"
        '
        'mnuTools
        '
        Me.mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuToolsMoneyZone, Me.mnuToolsInitializeDatafeed, Me.mnuToolsDisconnect, Me.mnuToolsSeparator1, Me.mnuToolsEnableGeometryServer, Me.mnuToolsDisableGeometryServer, Me.mnuToolsSeparator2, Me.mnuEditBackupGroupsLocation, Me.mnuEditRestoreGroupsLocation, Me.mnuToolsSeparator21, Me.mnuEditResetGroupsLocation, Me.mnuViewReset, Me.mnuToolsSeparator3, Me.mnuViewCheckSpeed, Me.mnuToolsImportPriorSettings, Me.mnuToolsOptions})
        Me.mnuTools.Name = "mnuTools"
        Me.mnuTools.Size = New System.Drawing.Size(44, 20)
        Me.mnuTools.Text = "&Tools"
        '
        'mnuToolsMoneyZone
        '
        Me.mnuToolsMoneyZone.Name = "mnuToolsMoneyZone"
        Me.mnuToolsMoneyZone.Size = New System.Drawing.Size(210, 22)
        Me.mnuToolsMoneyZone.Text = "Money Zone"
        '
        'mnuPopupSeparator4
        '
        Me.mnuPopupSeparator4.Name = "ToolStripSeparator1"
        Me.mnuPopupSeparator4.Size = New System.Drawing.Size(207, 6)
        '
        'mnuToolsInitializeDatafeed
        '
        Me.mnuToolsInitializeDatafeed.Name = "mnuToolsInitializeDatafeed"
        Me.mnuToolsInitializeDatafeed.Size = New System.Drawing.Size(210, 22)
        Me.mnuToolsInitializeDatafeed.Text = "&Connect to Datafeed"
        '
        'mnuToolsDisconnect
        '
        Me.mnuToolsDisconnect.Name = "mnuToolsDisconnect"
        Me.mnuToolsDisconnect.Size = New System.Drawing.Size(210, 22)
        Me.mnuToolsDisconnect.Text = "&Disconnect from Datafeed"
        '
        'mnuToolsSeparator1
        '
        Me.mnuToolsSeparator1.Name = "mnuToolsSeparator1"
        Me.mnuToolsSeparator1.Size = New System.Drawing.Size(207, 6)
        '
        'mnuToolsEnableGeometryServer
        '
        Me.mnuToolsEnableGeometryServer.Name = "mnuToolsEnableGeometryServer"
        Me.mnuToolsEnableGeometryServer.Size = New System.Drawing.Size(210, 22)
        Me.mnuToolsEnableGeometryServer.Text = "Enable &Geometry Server"
        '
        'mnuToolsDisableGeometryServer
        '
        Me.mnuToolsDisableGeometryServer.Name = "mnuToolsDisableGeometryServer"
        Me.mnuToolsDisableGeometryServer.Size = New System.Drawing.Size(210, 22)
        Me.mnuToolsDisableGeometryServer.Text = "D&isable Geometry Server"
        '
        'mnuToolsSeparator2
        '
        Me.mnuToolsSeparator2.Name = "mnuToolsSeparator2"
        Me.mnuToolsSeparator2.Size = New System.Drawing.Size(207, 6)
        '
        'mnuEditBackupGroupsLocation
        '
        Me.mnuEditBackupGroupsLocation.Name = "mnuEditBackupGroupsLocation"
        Me.mnuEditBackupGroupsLocation.Size = New System.Drawing.Size(210, 22)
        Me.mnuEditBackupGroupsLocation.Text = "&Backup Groups Location"
        '
        'mnuEditRestoreGroupsLocation
        '
        Me.mnuEditRestoreGroupsLocation.Name = "mnuEditRestoreGroupsLocation"
        Me.mnuEditRestoreGroupsLocation.Size = New System.Drawing.Size(210, 22)
        Me.mnuEditRestoreGroupsLocation.Text = "Restore Groups &Location"
        '
        'mnuToolsSeparator21
        '
        Me.mnuToolsSeparator21.Name = "mnuToolsSeparator21"
        Me.mnuToolsSeparator21.Size = New System.Drawing.Size(207, 6)
        '
        'mnuEditResetGroupsLocation
        '
        Me.mnuEditResetGroupsLocation.Name = "mnuEditResetGroupsLocation"
        Me.mnuEditResetGroupsLocation.Size = New System.Drawing.Size(210, 22)
        Me.mnuEditResetGroupsLocation.Text = "&Reset Groups Location"
        '
        'mnuViewReset
        '
        Me.mnuViewReset.Name = "mnuViewReset"
        Me.mnuViewReset.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.mnuViewReset.Size = New System.Drawing.Size(210, 22)
        Me.mnuViewReset.Text = "Reset &View"
        '
        'mnuToolsSeparator3
        '
        Me.mnuToolsSeparator3.Name = "mnuToolsSeparator3"
        Me.mnuToolsSeparator3.Size = New System.Drawing.Size(207, 6)
        '
        'mnuViewCheckSpeed
        '
        Me.mnuViewCheckSpeed.Name = "mnuViewCheckSpeed"
        Me.mnuViewCheckSpeed.Size = New System.Drawing.Size(210, 22)
        Me.mnuViewCheckSpeed.Text = "&Check Video Card Speed"
        '
        'mnuToolsImportPriorSettings
        '
        Me.mnuToolsImportPriorSettings.Name = "mnuToolsImportPriorSettings"
        Me.mnuToolsImportPriorSettings.Size = New System.Drawing.Size(210, 22)
        Me.mnuToolsImportPriorSettings.Text = "Import Prior Settings"
        '
        'mnuToolsOptions
        '
        Me.mnuToolsOptions.Name = "mnuToolsOptions"
        Me.mnuToolsOptions.Size = New System.Drawing.Size(210, 22)
        Me.mnuToolsOptions.Text = "Options..."
        '
        'mnuWindow
        '
        Me.mnuWindow.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuWindowHideShowCharts, Me.mnuWindowCloseAllCharts, Me.mnuWindowTileHorizontal, Me.mnuWindowTileVerticle})
        Me.mnuWindow.Name = "mnuWindow"
        Me.mnuWindow.Size = New System.Drawing.Size(57, 20)
        Me.mnuWindow.Text = "&Window"
        '
        'mnuWindowHideShowCharts
        '
        Me.mnuWindowHideShowCharts.CheckOnClick = True
        Me.mnuWindowHideShowCharts.Name = "mnuWindowHideShowCharts"
        Me.mnuWindowHideShowCharts.Size = New System.Drawing.Size(171, 22)
        Me.mnuWindowHideShowCharts.Text = "Hide/&Show Charts"
        '
        'mnuWindowCloseAllCharts
        '
        Me.mnuWindowCloseAllCharts.Name = "mnuWindowCloseAllCharts"
        Me.mnuWindowCloseAllCharts.Size = New System.Drawing.Size(171, 22)
        Me.mnuWindowCloseAllCharts.Text = "Close &All Charts"
        '
        'mnuWindowTileHorizontal
        '
        Me.mnuWindowTileHorizontal.Checked = True
        Me.mnuWindowTileHorizontal.CheckOnClick = True
        Me.mnuWindowTileHorizontal.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuWindowTileHorizontal.Name = "mnuWindowTileHorizontal"
        Me.mnuWindowTileHorizontal.Size = New System.Drawing.Size(171, 22)
        Me.mnuWindowTileHorizontal.Text = "Tile &Horizontal"
        '
        'mnuWindowTileVerticle
        '
        Me.mnuWindowTileVerticle.CheckOnClick = True
        Me.mnuWindowTileVerticle.Name = "mnuWindowTileVerticle"
        Me.mnuWindowTileVerticle.Size = New System.Drawing.Size(171, 22)
        Me.mnuWindowTileVerticle.Text = "Tile &Vertical"
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpTutorials, Me.mnuHelpGXTraderQuickStart, Me.mnuHelpContents, Me.mnuHelpIndicatorsSystems, Me.mnuHelpManuals, Me.mnuHelpDalrizaOnTheWeb, Me.mnuHelpSeparator2, Me.mnuHelpRegistration, Me.mnuHelpSeparator1, Me.mnuHelpAbout})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(40, 20)
        Me.mnuHelp.Text = "&Help"
        '
        'mnuHelpTutorials
        '
        Me.mnuHelpTutorials.Name = "mnuHelpTutorials"
        Me.mnuHelpTutorials.Size = New System.Drawing.Size(210, 22)
        Me.mnuHelpTutorials.Text = "&Tutorials"
        Me.mnuHelpTutorials.Visible = False
        '
        'mnuHelpContents
        '
        Me.mnuHelpContents.Name = "mnuHelpContents"
        Me.mnuHelpContents.Size = New System.Drawing.Size(210, 22)
        Me.mnuHelpContents.Text = "&Contents..."
        '
        'mnuHelpIndicatorsSystems
        '
        Me.mnuHelpIndicatorsSystems.Name = "mnuHelpIndicatorsSystems"
        Me.mnuHelpIndicatorsSystems.Size = New System.Drawing.Size(210, 22)
        Me.mnuHelpIndicatorsSystems.Text = "&Indicators And Systems..."
        '
        'mnuHelpManuals
        '
        Me.mnuHelpManuals.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpManual0})
        Me.mnuHelpManuals.Name = "mnuHelpManuals"
        Me.mnuHelpManuals.Size = New System.Drawing.Size(210, 22)
        Me.mnuHelpManuals.Text = "&Manuals"
        '
        'mnuHelpDalrizaOnTheWeb
        '
        Me.mnuHelpDalrizaOnTheWeb.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpVelmeVikHome, Me.mnuHelpTechnicalSupport, Me.mnuHelpForum, Me.mnuHelpDalrizaClub})
        Me.mnuHelpDalrizaOnTheWeb.Name = "mnuHelpDalrizaOnTheWeb"
        Me.mnuHelpDalrizaOnTheWeb.Size = New System.Drawing.Size(210, 22)
        Me.mnuHelpDalrizaOnTheWeb.Text = "&Brightpath On The Web"
        '
        'mnuHelpVelmeVikHome
        '
        Me.mnuHelpVelmeVikHome.Name = "mnuHelpVelmeVikHome"
        Me.mnuHelpVelmeVikHome.Size = New System.Drawing.Size(179, 22)
        Me.mnuHelpVelmeVikHome.Text = "&VelmeVik Home"
        '
        'mnuHelpTechnicalSupport
        '
        Me.mnuHelpTechnicalSupport.Name = "mnuHelpTechnicalSupport"
        Me.mnuHelpTechnicalSupport.Size = New System.Drawing.Size(179, 22)
        Me.mnuHelpTechnicalSupport.Text = "&Technical Support"
        '
        'mnuHelpForum
        '
        Me.mnuHelpForum.Name = "mnuHelpForum"
        Me.mnuHelpForum.Size = New System.Drawing.Size(179, 22)
        Me.mnuHelpForum.Text = "&Forum"
        '
        'mnuHelpDalrizaClub
        '
        Me.mnuHelpDalrizaClub.Name = "mnuHelpDalrizaClub"
        Me.mnuHelpDalrizaClub.Size = New System.Drawing.Size(179, 22)
        Me.mnuHelpDalrizaClub.Text = "Brightpath &Club Forum"
        '
        'mnuHelpSeparator2
        '
        Me.mnuHelpSeparator2.Name = "mnuHelpSeparator2"
        Me.mnuHelpSeparator2.Size = New System.Drawing.Size(207, 6)
        '
        'mnuHelpRegistration
        '
        Me.mnuHelpRegistration.Name = "mnuHelpRegistration"
        Me.mnuHelpRegistration.Size = New System.Drawing.Size(210, 22)
        Me.mnuHelpRegistration.Text = "&Registration..."
        '
        'mnuHelpSeparator1
        '
        Me.mnuHelpSeparator1.Name = "mnuHelpSeparator1"
        Me.mnuHelpSeparator1.Size = New System.Drawing.Size(207, 6)
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        Me.mnuHelpAbout.Size = New System.Drawing.Size(210, 22)
        Me.mnuHelpAbout.Text = "&About"
        '
        'mnuTest
        '
        Me.mnuTest.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTestAllShortRun, Me.mnuTestAllFullRun, Me.mnuTestLocaleSetToInternational, Me.mnuTestLocaleResetToEnglish, Me.mnuTestSeparator, Me.mnuTestAlerts, Me.mnuTestChartBook, Me.mnuTestCharting, Me.mnuTestDataFeeds, Me.mnuTestEditList, Me.mnuTestErrorHandling, Me.mnuTestExchangeInfo, Me.mnuTestFileMenus, Me.mnuTestGraphicalObjects, Me.mnuTestIndicators, Me.mnuTestLinks, Me.mnuTestMeasurements, Me.mnuTestPageUpDown, Me.mnuTestSizing, Me.mnuTestSmoke, Me.mnuTestFullTest, Me.mnuTestTBOs, Me.mnuTestTransforms, Me.mnuTestProfiles, Me.mnuTestUserInterface})
        Me.mnuTest.Name = "mnuTest"
        Me.mnuTest.Size = New System.Drawing.Size(40, 20)
        Me.mnuTest.Text = "Test"
        Me.mnuTest.Visible = False
        '
        'mnuTestAllShortRun
        '
        Me.mnuTestAllShortRun.Name = "mnuTestAllShortRun"
        Me.mnuTestAllShortRun.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestAllShortRun.Text = "All - Short Run"
        '
        'mnuTestAllFullRun
        '
        Me.mnuTestAllFullRun.Name = "mnuTestAllFullRun"
        Me.mnuTestAllFullRun.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestAllFullRun.Text = "All - Full Run"
        '
        'mnuTestLocaleSetToInternational
        '
        Me.mnuTestLocaleSetToInternational.Name = "mnuTestLocaleSetToInternational"
        Me.mnuTestLocaleSetToInternational.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestLocaleSetToInternational.Text = "Locale: Set to International settings"
        '
        'mnuTestLocaleResetToEnglish
        '
        Me.mnuTestLocaleResetToEnglish.Name = "mnuTestLocaleResetToEnglish"
        Me.mnuTestLocaleResetToEnglish.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestLocaleResetToEnglish.Text = "Locale: Reset to English settings"
        '
        'mnuTestSeparator
        '
        Me.mnuTestSeparator.Name = "mnuTestSeparator"
        Me.mnuTestSeparator.Size = New System.Drawing.Size(254, 6)
        '
        'mnuTestAlerts
        '
        Me.mnuTestAlerts.Name = "mnuTestAlerts"
        Me.mnuTestAlerts.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestAlerts.Text = "Alerts"
        '
        'mnuTestChartBook
        '
        Me.mnuTestChartBook.Name = "mnuTestChartBook"
        Me.mnuTestChartBook.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestChartBook.Text = "ChartBook"
        '
        'mnuTestCharting
        '
        Me.mnuTestCharting.Name = "mnuTestCharting"
        Me.mnuTestCharting.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestCharting.Text = "Charting"
        '
        'mnuTestDataFeeds
        '
        Me.mnuTestDataFeeds.Name = "mnuTestDataFeeds"
        Me.mnuTestDataFeeds.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestDataFeeds.Text = "DataFeeds"
        '
        'mnuTestEditList
        '
        Me.mnuTestEditList.Name = "mnuTestEditList"
        Me.mnuTestEditList.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestEditList.Text = "EditList"
        '
        'mnuTestErrorHandling
        '
        Me.mnuTestErrorHandling.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTestErrorHandlingSolved, Me.mnuTestErrorHandlingUnsolved, Me.mnuTestErrorHandlingExchangeMgrSolved, Me.mnuTestErrorHandlingExchangeMgrUnSolved, Me.mnuTestErrorHandlingLoadSaveSolved, Me.mnuTestErrorHandlingLoadSaveUnsolved, Me.mnuTestErrorHandlingGraphsSolved, Me.mnuTestErrorHandlingGraphsUnsolved, Me.mnuTestErrorHandlingIndicatorSolved, Me.mnuTestErrorHandlingIndicatorUnsolved, Me.mnuTestErrorHandlingMeasureSolved, Me.mnuTestErrorHandlingMeasureUnsolved, Me.mnuTestErrorHandlingControlsSolved, Me.mnuTestErrorHandlingControlsUnsolved, Me.mnuTestErrorHandlingReportingEngineSolved, Me.mnuTestErrorHandlingReportingEngineUnSolved})
        Me.mnuTestErrorHandling.Name = "mnuTestErrorHandling"
        Me.mnuTestErrorHandling.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestErrorHandling.Text = "ErrorHandling"
        '
        'mnuTestErrorHandlingSolved
        '
        Me.mnuTestErrorHandlingSolved.Name = "mnuTestErrorHandlingSolved"
        Me.mnuTestErrorHandlingSolved.Size = New System.Drawing.Size(235, 22)
        Me.mnuTestErrorHandlingSolved.Text = "Solved bug"
        '
        'mnuTestErrorHandlingUnsolved
        '
        Me.mnuTestErrorHandlingUnsolved.Name = "mnuTestErrorHandlingUnsolved"
        Me.mnuTestErrorHandlingUnsolved.Size = New System.Drawing.Size(235, 22)
        Me.mnuTestErrorHandlingUnsolved.Text = "Unsolved bug"
        '
        'mnuTestErrorHandlingExchangeMgrSolved
        '
        Me.mnuTestErrorHandlingExchangeMgrSolved.Name = "mnuTestErrorHandlingExchangeMgrSolved"
        Me.mnuTestErrorHandlingExchangeMgrSolved.Size = New System.Drawing.Size(235, 22)
        Me.mnuTestErrorHandlingExchangeMgrSolved.Text = "ExchangeMgr Solved bug"
        '
        'mnuTestErrorHandlingExchangeMgrUnSolved
        '
        Me.mnuTestErrorHandlingExchangeMgrUnSolved.Name = "mnuTestErrorHandlingExchangeMgrUnSolved"
        Me.mnuTestErrorHandlingExchangeMgrUnSolved.Size = New System.Drawing.Size(235, 22)
        Me.mnuTestErrorHandlingExchangeMgrUnSolved.Text = "ExchangeMgr Unsolved bug"
        '
        'mnuTestErrorHandlingLoadSaveSolved
        '
        Me.mnuTestErrorHandlingLoadSaveSolved.Name = "mnuTestErrorHandlingLoadSaveSolved"
        Me.mnuTestErrorHandlingLoadSaveSolved.Size = New System.Drawing.Size(235, 22)
        Me.mnuTestErrorHandlingLoadSaveSolved.Text = "LoadSave Solved bug"
        '
        'mnuTestErrorHandlingLoadSaveUnsolved
        '
        Me.mnuTestErrorHandlingLoadSaveUnsolved.Name = "mnuTestErrorHandlingLoadSaveUnsolved"
        Me.mnuTestErrorHandlingLoadSaveUnsolved.Size = New System.Drawing.Size(235, 22)
        Me.mnuTestErrorHandlingLoadSaveUnsolved.Text = "LoadSave Unsolved bug"
        '
        'mnuTestErrorHandlingGraphsSolved
        '
        Me.mnuTestErrorHandlingGraphsSolved.Name = "mnuTestErrorHandlingGraphsSolved"
        Me.mnuTestErrorHandlingGraphsSolved.Size = New System.Drawing.Size(235, 22)
        Me.mnuTestErrorHandlingGraphsSolved.Text = "Graphs Solved bug"
        '
        'mnuTestErrorHandlingGraphsUnsolved
        '
        Me.mnuTestErrorHandlingGraphsUnsolved.Name = "mnuTestErrorHandlingGraphsUnsolved"
        Me.mnuTestErrorHandlingGraphsUnsolved.Size = New System.Drawing.Size(235, 22)
        Me.mnuTestErrorHandlingGraphsUnsolved.Text = "Graphs Unsolved bug"
        '
        'mnuTestErrorHandlingIndicatorSolved
        '
        Me.mnuTestErrorHandlingIndicatorSolved.Name = "mnuTestErrorHandlingIndicatorSolved"
        Me.mnuTestErrorHandlingIndicatorSolved.Size = New System.Drawing.Size(235, 22)
        Me.mnuTestErrorHandlingIndicatorSolved.Text = "Indicator Solved bug"
        '
        'mnuTestErrorHandlingIndicatorUnsolved
        '
        Me.mnuTestErrorHandlingIndicatorUnsolved.Name = "mnuTestErrorHandlingIndicatorUnsolved"
        Me.mnuTestErrorHandlingIndicatorUnsolved.Size = New System.Drawing.Size(235, 22)
        Me.mnuTestErrorHandlingIndicatorUnsolved.Text = "Indicator Unsolved bug"
        '
        'mnuTestErrorHandlingMeasureSolved
        '
        Me.mnuTestErrorHandlingMeasureSolved.Name = "mnuTestErrorHandlingMeasureSolved"
        Me.mnuTestErrorHandlingMeasureSolved.Size = New System.Drawing.Size(235, 22)
        Me.mnuTestErrorHandlingMeasureSolved.Text = "Measure Solved bug"
        '
        'mnuTestErrorHandlingMeasureUnsolved
        '
        Me.mnuTestErrorHandlingMeasureUnsolved.Name = "mnuTestErrorHandlingMeasureUnsolved"
        Me.mnuTestErrorHandlingMeasureUnsolved.Size = New System.Drawing.Size(235, 22)
        Me.mnuTestErrorHandlingMeasureUnsolved.Text = "Measure Unsolved bug"
        '
        'mnuTestErrorHandlingControlsSolved
        '
        Me.mnuTestErrorHandlingControlsSolved.Name = "mnuTestErrorHandlingControlsSolved"
        Me.mnuTestErrorHandlingControlsSolved.Size = New System.Drawing.Size(235, 22)
        Me.mnuTestErrorHandlingControlsSolved.Text = "Controls Solved bug"
        '
        'mnuTestErrorHandlingControlsUnsolved
        '
        Me.mnuTestErrorHandlingControlsUnsolved.Name = "mnuTestErrorHandlingControlsUnsolved"
        Me.mnuTestErrorHandlingControlsUnsolved.Size = New System.Drawing.Size(235, 22)
        Me.mnuTestErrorHandlingControlsUnsolved.Text = "Controls Unsolved bug"
        '
        'mnuTestErrorHandlingReportingEngineSolved
        '
        Me.mnuTestErrorHandlingReportingEngineSolved.Name = "mnuTestErrorHandlingReportingEngineSolved"
        Me.mnuTestErrorHandlingReportingEngineSolved.Size = New System.Drawing.Size(235, 22)
        Me.mnuTestErrorHandlingReportingEngineSolved.Text = "Reporting Engine Solved bug"
        '
        'mnuTestErrorHandlingReportingEngineUnSolved
        '
        Me.mnuTestErrorHandlingReportingEngineUnSolved.Name = "mnuTestErrorHandlingReportingEngineUnSolved"
        Me.mnuTestErrorHandlingReportingEngineUnSolved.Size = New System.Drawing.Size(235, 22)
        Me.mnuTestErrorHandlingReportingEngineUnSolved.Text = "Reporting Engine Unsolved bug"
        '
        'mnuTestExchangeInfo
        '
        Me.mnuTestExchangeInfo.Name = "mnuTestExchangeInfo"
        Me.mnuTestExchangeInfo.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestExchangeInfo.Text = "ExchangeInfo"
        '
        'mnuTestFileMenus
        '
        Me.mnuTestFileMenus.Name = "mnuTestFileMenus"
        Me.mnuTestFileMenus.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestFileMenus.Text = "FileMenus"
        '
        'mnuTestGraphicalObjects
        '
        Me.mnuTestGraphicalObjects.Name = "mnuTestGraphicalObjects"
        Me.mnuTestGraphicalObjects.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestGraphicalObjects.Text = "GraphicalObjects"
        '
        'mnuTestIndicators
        '
        Me.mnuTestIndicators.Name = "mnuTestIndicators"
        Me.mnuTestIndicators.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestIndicators.Text = "Indicator Plotting"
        '
        'mnuTestLinks
        '
        Me.mnuTestLinks.Name = "mnuTestLinks"
        Me.mnuTestLinks.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestLinks.Text = "Links to WWW"
        '
        'mnuTestMeasurements
        '
        Me.mnuTestMeasurements.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTestMeasurementsAllShortRun, Me.mnuTestMeasurementsAllFullRun, Me.mnuTestMeasurementSeparator, Me.mnuTestMeasurementSpecific0})
        Me.mnuTestMeasurements.Name = "mnuTestMeasurements"
        Me.mnuTestMeasurements.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestMeasurements.Text = "Measurements"
        '
        'mnuTestMeasurementsAllShortRun
        '
        Me.mnuTestMeasurementsAllShortRun.Name = "mnuTestMeasurementsAllShortRun"
        Me.mnuTestMeasurementsAllShortRun.Size = New System.Drawing.Size(154, 22)
        Me.mnuTestMeasurementsAllShortRun.Text = "All - Short Run"
        '
        'mnuTestMeasurementsAllFullRun
        '
        Me.mnuTestMeasurementsAllFullRun.Name = "mnuTestMeasurementsAllFullRun"
        Me.mnuTestMeasurementsAllFullRun.Size = New System.Drawing.Size(154, 22)
        Me.mnuTestMeasurementsAllFullRun.Text = "All - Full Run"
        '
        'mnuTestMeasurementSeparator
        '
        Me.mnuTestMeasurementSeparator.Name = "mnuTestMeasurementSeparator"
        Me.mnuTestMeasurementSeparator.Size = New System.Drawing.Size(151, 6)
        '
        'mnuTestPageUpDown
        '
        Me.mnuTestPageUpDown.Name = "mnuTestPageUpDown"
        Me.mnuTestPageUpDown.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestPageUpDown.Text = "Page Up/Down"
        '
        'mnuTestSizing
        '
        Me.mnuTestSizing.Name = "mnuTestSizing"
        Me.mnuTestSizing.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestSizing.Text = "Sizing"
        '
        'mnuTestSmoke
        '
        Me.mnuTestSmoke.Name = "mnuTestSmoke"
        Me.mnuTestSmoke.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestSmoke.Text = "Smoke Test"
        '
        'mnuTestFullTest
        '
        Me.mnuTestFullTest.Name = "mnuTestFullTest"
        Me.mnuTestFullTest.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestFullTest.Text = "FullTest"
        '
        'mnuTestTBOs
        '
        Me.mnuTestTBOs.Name = "mnuTestTBOs"
        Me.mnuTestTBOs.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestTBOs.Text = "TBOs"
        '
        'mnuTestTransforms
        '
        Me.mnuTestTransforms.Name = "mnuTestTransforms"
        Me.mnuTestTransforms.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestTransforms.Text = "Transforms"
        '
        'mnuTestProfiles
        '
        Me.mnuTestProfiles.Name = "mnuTestProfiles"
        Me.mnuTestProfiles.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestProfiles.Text = "Profiles"
        '
        'mnuTestUserInterface
        '
        Me.mnuTestUserInterface.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTestUserInterfaceSpecificRandom, Me.mnuTestUserInterfaceRandom})
        Me.mnuTestUserInterface.Name = "mnuTestUserInterface"
        Me.mnuTestUserInterface.Size = New System.Drawing.Size(257, 22)
        Me.mnuTestUserInterface.Text = "User Interface"
        '
        'mnuTestUserInterfaceSpecificRandom
        '
        Me.mnuTestUserInterfaceSpecificRandom.Name = "mnuTestUserInterfaceSpecificRandom"
        Me.mnuTestUserInterfaceSpecificRandom.Size = New System.Drawing.Size(174, 22)
        Me.mnuTestUserInterfaceSpecificRandom.Text = "Specific + Random"
        '
        'mnuTestUserInterfaceRandom
        '
        Me.mnuTestUserInterfaceRandom.Name = "mnuTestUserInterfaceRandom"
        Me.mnuTestUserInterfaceRandom.Size = New System.Drawing.Size(174, 22)
        Me.mnuTestUserInterfaceRandom.Text = "Random"
        '
        'mnuHelpGXTraderQuickStart
        '
        Me.mnuHelpGXTraderQuickStart.Name = "mnuHelpGXTraderQuickStart"
        Me.mnuHelpGXTraderQuickStart.Size = New System.Drawing.Size(210, 22)
        Me.mnuHelpGXTraderQuickStart.Text = "Quick Start"
        '
        'mdiMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(950, 315)
        Me.Controls.Add(Me.MainMenu1)
        Me.Controls.Add(Me.txtSymbol)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(11, 57)
        Me.MainMenuStrip = Me.MainMenu1
        Me.Name = "mdiMain"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
