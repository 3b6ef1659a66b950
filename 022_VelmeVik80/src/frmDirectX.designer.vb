Imports System.Windows.Forms.DataGridView
Imports VTBase80
Imports VTCore80
Imports VTUtility80
Imports VTProcess80

Partial Public Class frmDirectX
    Inherits frmBase
    Implements IVTMDIMainUIPopup


#Region " Windows Form Designer generated code "

    Friend WithEvents mnuPopupLeadingIndicatorEnableAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupLeadingIndicatorSilenceAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupLeadingIndicatorSeparator3 As System.Windows.Forms.ToolStripSeparator


    Friend WithEvents mnuPopupFLPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupFLPlotFloating As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupSeparator5 As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents mnuPopupViewOptionChain As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents mnuPopupSeparator6 As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents mnuPopupTradeBasket As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupCloseBasket As System.Windows.Forms.ToolStripMenuItem


    Friend WithEvents mnuPopupSeparator4 As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents mnuPopupPasteSymbolsThisGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupPasteSymbolsNewGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupPasteSymbolsAutoGroup As System.Windows.Forms.ToolStripMenuItem


    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    'Popup Menu - Columns
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Friend WithEvents mnuPopupColumnsVisualStats As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsBelow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsAbove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsBody As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsRoof As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsSig As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsPattern As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsPatternName As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsSetup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsLeadingComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsLeadingInd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsLTime1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsLTime2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsLTime3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsLTime4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsLTime5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsLTime6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsLTime7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsProfileStats As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsStrategyName As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AdvToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BarsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BTNTToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BTNLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BTNSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BTHRToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BTAPRToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BTProfToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FTNTToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FTNLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FTNSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FTHRToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FTAPRToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FTProfToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsDatabaseStats As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HighToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VolumeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ATRToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExchangeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnSTS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsIntradayStats As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AskToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BidToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsLastPrice As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NetPctToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HighToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LowToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AskSizeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BidSizeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrevCloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsTimeframes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsSTime1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsSTime2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsSTime3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsSTime4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsSTime5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsSTime6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsSTime7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPopupColumnsEditWidth As System.Windows.Forms.ToolStripMenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.mnuPopupPlayback = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPopupPlaybackPlay = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupPlaybackPause = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupPlaybackStop = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupPlaybackSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPopupPlaybackProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupPlaybackBookmarks = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupPlaybackSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPopupPlaybackLabmode = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupLeadingIndicator = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPopupLeadingIndicatorEnable = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupLeadingIndicatorSilence = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupLeadingIndicatorSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPopupLeadingIndicatorEnableAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupLeadingIndicatorSilenceAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupLeadingIndicatorSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPopupLeadingIndicatorProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupLeadingIndicatorSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPopupLeadingIndicatorNewClock = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupLeadingIndicatorAddClocks = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupLeadingIndicatorAddClock0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupLeadingIndicatorRemoveClock = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupLeadingIndicatorEnableGeometryServer = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupLeadingIndicatorDisableGeometryServer = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupTransformMultiplier = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPopupEditTransformMultiplier = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupPositions = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPopupPositionsClosePosition = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupPositionsProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupChartBook = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPopupChartBookNewPage = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupChartBookAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupChartBookCopyLayout = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupChartBookRename = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupChartBookPrint = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupChartBookSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPopupChartBookDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupAlerts = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPopupAlertsDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupAlertsSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPopupAlertsDeleteAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupAlertsDeleteAllUnacknowledged = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupAlertsDeleteAllAcknowledged = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupAlertsDeleteAllWatchlistItems = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupFL = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPopupFLPlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupFLPlotFloating = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRemoveGroupOrSymbol = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupRenameGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupSeparator0 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPopupAddGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupAddSymbol = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPopupAddToWatchList = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupShowDataSource = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupViewOptionChain = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPopupTradeBasket = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupCloseBasket = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPopupLoadAllData = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupReload = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupReloadAllData = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPopupPasteSymbolsThisGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupPasteSymbolsNewGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupPasteSymbolsAutoGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumns = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPopupColumnsAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsVisualStats = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsBelow = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsAbove = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsBody = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsRoof = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsSig = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsPattern = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsPatternName = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsSetup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsLeadingComp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsLeadingInd = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsLTime1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsLTime2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsLTime3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsLTime4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsLTime5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsLTime6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsLTime7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsProfileStats = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsStrategyName = New System.Windows.Forms.ToolStripMenuItem()
        Me.AdvToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BarsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BTNTToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BTNLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BTNSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BTHRToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BTAPRToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BTProfToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FTNTToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FTNLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FTNSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FTHRToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FTAPRToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FTProfToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsDatabaseStats = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HighToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VolumeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ATRToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExchangeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnSTS = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsIntradayStats = New System.Windows.Forms.ToolStripMenuItem()
        Me.AskToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BidToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsLastPrice = New System.Windows.Forms.ToolStripMenuItem()
        Me.NetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NetPctToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HighToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.LowToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AskSizeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BidSizeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrevCloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsTimeframes = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsSTime1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsSTime2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsSTime3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsSTime4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsSTime5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsSTime6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsSTime7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsRemove = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupColumnsEditWidth = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPopupPlayback.SuspendLayout()
        Me.mnuPopupLeadingIndicator.SuspendLayout()
        Me.mnuPopupTransformMultiplier.SuspendLayout()
        Me.mnuPopupPositions.SuspendLayout()
        Me.mnuPopupChartBook.SuspendLayout()
        Me.mnuPopupAlerts.SuspendLayout()
        Me.mnuPopupFL.SuspendLayout()
        Me.mnuPopupColumns.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuPopupPlayback
        '
        Me.mnuPopupPlayback.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupPlaybackPlay, Me.mnuPopupPlaybackPause, Me.mnuPopupPlaybackStop, Me.mnuPopupPlaybackSeparator, Me.mnuPopupPlaybackProperties, Me.mnuPopupPlaybackBookmarks, Me.mnuPopupPlaybackSeparator2, Me.mnuPopupPlaybackLabmode})
        Me.mnuPopupPlayback.Name = "mnuPopupPlayback"
        Me.mnuPopupPlayback.Size = New System.Drawing.Size(137, 148)
        Me.mnuPopupPlayback.Text = "PopupPlayback"
        '
        'mnuPopupPlaybackPlay
        '
        Me.mnuPopupPlaybackPlay.Name = "mnuPopupPlaybackPlay"
        Me.mnuPopupPlaybackPlay.Size = New System.Drawing.Size(136, 22)
        Me.mnuPopupPlaybackPlay.Text = "&Play"
        '
        'mnuPopupPlaybackPause
        '
        Me.mnuPopupPlaybackPause.Name = "mnuPopupPlaybackPause"
        Me.mnuPopupPlaybackPause.Size = New System.Drawing.Size(136, 22)
        Me.mnuPopupPlaybackPause.Text = "P&ause"
        '
        'mnuPopupPlaybackStop
        '
        Me.mnuPopupPlaybackStop.Name = "mnuPopupPlaybackStop"
        Me.mnuPopupPlaybackStop.Size = New System.Drawing.Size(136, 22)
        Me.mnuPopupPlaybackStop.Text = "&Stop"
        '
        'mnuPopupPlaybackSeparator
        '
        Me.mnuPopupPlaybackSeparator.Name = "mnuPopupPlaybackSeparator"
        Me.mnuPopupPlaybackSeparator.Size = New System.Drawing.Size(133, 6)
        '
        'mnuPopupPlaybackProperties
        '
        Me.mnuPopupPlaybackProperties.Name = "mnuPopupPlaybackProperties"
        Me.mnuPopupPlaybackProperties.Size = New System.Drawing.Size(136, 22)
        Me.mnuPopupPlaybackProperties.Text = "P&roperties..."
        '
        'mnuPopupPlaybackBookmarks
        '
        Me.mnuPopupPlaybackBookmarks.Name = "mnuPopupPlaybackBookmarks"
        Me.mnuPopupPlaybackBookmarks.Size = New System.Drawing.Size(136, 22)
        Me.mnuPopupPlaybackBookmarks.Text = "Bookmarks"
        '
        'mnuPopupPlaybackSeparator2
        '
        Me.mnuPopupPlaybackSeparator2.Name = "mnuPopupPlaybackSeparator2"
        Me.mnuPopupPlaybackSeparator2.Size = New System.Drawing.Size(133, 6)
        Me.mnuPopupPlaybackSeparator2.Visible = False
        '
        'mnuPopupPlaybackLabmode
        '
        Me.mnuPopupPlaybackLabmode.Name = "mnuPopupPlaybackLabmode"
        Me.mnuPopupPlaybackLabmode.Size = New System.Drawing.Size(136, 22)
        Me.mnuPopupPlaybackLabmode.Text = "Simulator"
        Me.mnuPopupPlaybackLabmode.Visible = False
        '
        'mnuPopupLeadingIndicator
        '
        Me.mnuPopupLeadingIndicator.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupLeadingIndicatorEnable, Me.mnuPopupLeadingIndicatorSilence, Me.mnuPopupLeadingIndicatorSeparator1, Me.mnuPopupLeadingIndicatorEnableAll, Me.mnuPopupLeadingIndicatorSilenceAll, Me.mnuPopupLeadingIndicatorSeparator3, Me.mnuPopupLeadingIndicatorProperties, Me.mnuPopupLeadingIndicatorSeparator2, Me.mnuPopupLeadingIndicatorNewClock, Me.mnuPopupLeadingIndicatorAddClocks, Me.mnuPopupLeadingIndicatorRemoveClock, Me.mnuPopupLeadingIndicatorEnableGeometryServer, Me.mnuPopupLeadingIndicatorDisableGeometryServer})
        Me.mnuPopupLeadingIndicator.Name = "mnuPopupLeadingIndicator"
        Me.mnuPopupLeadingIndicator.Size = New System.Drawing.Size(203, 242)
        Me.mnuPopupLeadingIndicator.Text = "PopupLeadingIndicator"
        '
        'mnuPopupLeadingIndicatorEnable
        '
        Me.mnuPopupLeadingIndicatorEnable.Name = "mnuPopupLeadingIndicatorEnable"
        Me.mnuPopupLeadingIndicatorEnable.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupLeadingIndicatorEnable.Text = "&Enable Alert"
        '
        'mnuPopupLeadingIndicatorSilence
        '
        Me.mnuPopupLeadingIndicatorSilence.Name = "mnuPopupLeadingIndicatorSilence"
        Me.mnuPopupLeadingIndicatorSilence.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupLeadingIndicatorSilence.Text = "&Silence Alert"
        '
        'mnuPopupLeadingIndicatorSeparator1
        '
        Me.mnuPopupLeadingIndicatorSeparator1.Name = "mnuPopupLeadingIndicatorSeparator1"
        Me.mnuPopupLeadingIndicatorSeparator1.Size = New System.Drawing.Size(199, 6)
        '
        'mnuPopupLeadingIndicatorEnableAll
        '
        Me.mnuPopupLeadingIndicatorEnableAll.Name = "mnuPopupLeadingIndicatorEnableAll"
        Me.mnuPopupLeadingIndicatorEnableAll.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupLeadingIndicatorEnableAll.Text = "Enable All A&lerts"
        '
        'mnuPopupLeadingIndicatorSilenceAll
        '
        Me.mnuPopupLeadingIndicatorSilenceAll.Name = "mnuPopupLeadingIndicatorSilenceAll"
        Me.mnuPopupLeadingIndicatorSilenceAll.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupLeadingIndicatorSilenceAll.Text = "Silence All Aler&t"
        '
        'mnuPopupLeadingIndicatorSeparator3
        '
        Me.mnuPopupLeadingIndicatorSeparator3.Name = "mnuPopupLeadingIndicatorSeparator3"
        Me.mnuPopupLeadingIndicatorSeparator3.Size = New System.Drawing.Size(199, 6)
        '
        'mnuPopupLeadingIndicatorProperties
        '
        Me.mnuPopupLeadingIndicatorProperties.Name = "mnuPopupLeadingIndicatorProperties"
        Me.mnuPopupLeadingIndicatorProperties.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupLeadingIndicatorProperties.Text = "Alert &Properties..."
        '
        'mnuPopupLeadingIndicatorSeparator2
        '
        Me.mnuPopupLeadingIndicatorSeparator2.Name = "mnuPopupLeadingIndicatorSeparator2"
        Me.mnuPopupLeadingIndicatorSeparator2.Size = New System.Drawing.Size(199, 6)
        '
        'mnuPopupLeadingIndicatorNewClock
        '
        Me.mnuPopupLeadingIndicatorNewClock.Name = "mnuPopupLeadingIndicatorNewClock"
        Me.mnuPopupLeadingIndicatorNewClock.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupLeadingIndicatorNewClock.Text = "New"
        '
        'mnuPopupLeadingIndicatorAddClocks
        '
        Me.mnuPopupLeadingIndicatorAddClocks.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupLeadingIndicatorAddClock0})
        Me.mnuPopupLeadingIndicatorAddClocks.Name = "mnuPopupLeadingIndicatorAddClocks"
        Me.mnuPopupLeadingIndicatorAddClocks.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupLeadingIndicatorAddClocks.Text = "&Add Clock"
        Me.mnuPopupLeadingIndicatorAddClocks.Visible = False
        '
        'mnuPopupLeadingIndicatorAddClock0
        '
        Me.mnuPopupLeadingIndicatorAddClock0.Name = "mnuPopupLeadingIndicatorAddClock0"
        Me.mnuPopupLeadingIndicatorAddClock0.Size = New System.Drawing.Size(147, 22)
        Me.mnuPopupLeadingIndicatorAddClock0.Text = "(place holder)"
        Me.mnuPopupLeadingIndicatorAddClock0.Visible = False
        '
        'mnuPopupLeadingIndicatorRemoveClock
        '
        Me.mnuPopupLeadingIndicatorRemoveClock.Name = "mnuPopupLeadingIndicatorRemoveClock"
        Me.mnuPopupLeadingIndicatorRemoveClock.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupLeadingIndicatorRemoveClock.Text = "&Delete"
        '
        'mnuPopupLeadingIndicatorEnableGeometryServer
        '
        Me.mnuPopupLeadingIndicatorEnableGeometryServer.Name = "mnuPopupLeadingIndicatorEnableGeometryServer"
        Me.mnuPopupLeadingIndicatorEnableGeometryServer.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupLeadingIndicatorEnableGeometryServer.Text = "E&nable Geometry Server"
        '
        'mnuPopupLeadingIndicatorDisableGeometryServer
        '
        Me.mnuPopupLeadingIndicatorDisableGeometryServer.Name = "mnuPopupLeadingIndicatorDisableGeometryServer"
        Me.mnuPopupLeadingIndicatorDisableGeometryServer.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupLeadingIndicatorDisableGeometryServer.Text = "D&isable Geometry Server"
        '
        'mnuPopupTransformMultiplier
        '
        Me.mnuPopupTransformMultiplier.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupEditTransformMultiplier})
        Me.mnuPopupTransformMultiplier.Name = "mnuPopupTransformMultiplier"
        Me.mnuPopupTransformMultiplier.Size = New System.Drawing.Size(207, 26)
        Me.mnuPopupTransformMultiplier.Text = "PopupTransformMultiplier"
        '
        'mnuPopupEditTransformMultiplier
        '
        Me.mnuPopupEditTransformMultiplier.Name = "mnuPopupEditTransformMultiplier"
        Me.mnuPopupEditTransformMultiplier.Size = New System.Drawing.Size(206, 22)
        Me.mnuPopupEditTransformMultiplier.Text = "&Edit Transform Multiplier"
        '
        'mnuPopupPositions
        '
        Me.mnuPopupPositions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupPositionsClosePosition, Me.mnuPopupPositionsProperties})
        Me.mnuPopupPositions.Name = "mnuPopupPositions"
        Me.mnuPopupPositions.Size = New System.Drawing.Size(150, 48)
        Me.mnuPopupPositions.Text = "PopupPositions"
        '
        'mnuPopupPositionsClosePosition
        '
        Me.mnuPopupPositionsClosePosition.Name = "mnuPopupPositionsClosePosition"
        Me.mnuPopupPositionsClosePosition.Size = New System.Drawing.Size(149, 22)
        Me.mnuPopupPositionsClosePosition.Text = "Close Position"
        '
        'mnuPopupPositionsProperties
        '
        Me.mnuPopupPositionsProperties.Name = "mnuPopupPositionsProperties"
        Me.mnuPopupPositionsProperties.Size = New System.Drawing.Size(149, 22)
        Me.mnuPopupPositionsProperties.Text = "Properties"
        '
        'mnuPopupChartBook
        '
        Me.mnuPopupChartBook.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupChartBookNewPage, Me.mnuPopupChartBookAdd, Me.mnuPopupChartBookCopyLayout, Me.mnuPopupChartBookRename, Me.mnuPopupChartBookPrint, Me.mnuPopupChartBookSeparator, Me.mnuPopupChartBookDelete})
        Me.mnuPopupChartBook.Name = "mnuPopupChartBook"
        Me.mnuPopupChartBook.Size = New System.Drawing.Size(183, 142)
        Me.mnuPopupChartBook.Text = "PopupChartBook"
        '
        'mnuPopupChartBookNewPage
        '
        Me.mnuPopupChartBookNewPage.Name = "mnuPopupChartBookNewPage"
        Me.mnuPopupChartBookNewPage.Size = New System.Drawing.Size(182, 22)
        Me.mnuPopupChartBookNewPage.Text = "Add Page"
        '
        'mnuPopupChartBookAdd
        '
        Me.mnuPopupChartBookAdd.Name = "mnuPopupChartBookAdd"
        Me.mnuPopupChartBookAdd.Size = New System.Drawing.Size(182, 22)
        Me.mnuPopupChartBookAdd.Text = "&Add Layout"
        '
        'mnuPopupChartBookCopyLayout
        '
        Me.mnuPopupChartBookCopyLayout.Name = "mnuPopupChartBookCopyLayout"
        Me.mnuPopupChartBookCopyLayout.Size = New System.Drawing.Size(182, 22)
        Me.mnuPopupChartBookCopyLayout.Text = "&Copy to New Layout"
        '
        'mnuPopupChartBookRename
        '
        Me.mnuPopupChartBookRename.Name = "mnuPopupChartBookRename"
        Me.mnuPopupChartBookRename.Size = New System.Drawing.Size(182, 22)
        Me.mnuPopupChartBookRename.Text = "&Rename"
        '
        'mnuPopupChartBookPrint
        '
        Me.mnuPopupChartBookPrint.Name = "mnuPopupChartBookPrint"
        Me.mnuPopupChartBookPrint.Size = New System.Drawing.Size(182, 22)
        Me.mnuPopupChartBookPrint.Text = "&Print"
        '
        'mnuPopupChartBookSeparator
        '
        Me.mnuPopupChartBookSeparator.Name = "mnuPopupChartBookSeparator"
        Me.mnuPopupChartBookSeparator.Size = New System.Drawing.Size(179, 6)
        '
        'mnuPopupChartBookDelete
        '
        Me.mnuPopupChartBookDelete.Name = "mnuPopupChartBookDelete"
        Me.mnuPopupChartBookDelete.Size = New System.Drawing.Size(182, 22)
        Me.mnuPopupChartBookDelete.Text = "&Delete"
        '
        'mnuPopupAlerts
        '
        Me.mnuPopupAlerts.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupAlertsDelete, Me.mnuPopupAlertsSeparator, Me.mnuPopupAlertsDeleteAll, Me.mnuPopupAlertsDeleteAllUnacknowledged, Me.mnuPopupAlertsDeleteAllAcknowledged, Me.mnuPopupAlertsDeleteAllWatchlistItems})
        Me.mnuPopupAlerts.Name = "mnuPopupAlerts"
        Me.mnuPopupAlerts.Size = New System.Drawing.Size(255, 120)
        Me.mnuPopupAlerts.Text = "&PopupAlerts"
        '
        'mnuPopupAlertsDelete
        '
        Me.mnuPopupAlertsDelete.Name = "mnuPopupAlertsDelete"
        Me.mnuPopupAlertsDelete.Size = New System.Drawing.Size(254, 22)
        Me.mnuPopupAlertsDelete.Text = "&Delete"
        '
        'mnuPopupAlertsSeparator
        '
        Me.mnuPopupAlertsSeparator.Name = "mnuPopupAlertsSeparator"
        Me.mnuPopupAlertsSeparator.Size = New System.Drawing.Size(251, 6)
        '
        'mnuPopupAlertsDeleteAll
        '
        Me.mnuPopupAlertsDeleteAll.Name = "mnuPopupAlertsDeleteAll"
        Me.mnuPopupAlertsDeleteAll.Size = New System.Drawing.Size(254, 22)
        Me.mnuPopupAlertsDeleteAll.Text = "Delete &All Alerts"
        '
        'mnuPopupAlertsDeleteAllUnacknowledged
        '
        Me.mnuPopupAlertsDeleteAllUnacknowledged.Name = "mnuPopupAlertsDeleteAllUnacknowledged"
        Me.mnuPopupAlertsDeleteAllUnacknowledged.Size = New System.Drawing.Size(254, 22)
        Me.mnuPopupAlertsDeleteAllUnacknowledged.Text = "Delete All &UnAcknowledged Alerts"
        '
        'mnuPopupAlertsDeleteAllAcknowledged
        '
        Me.mnuPopupAlertsDeleteAllAcknowledged.Name = "mnuPopupAlertsDeleteAllAcknowledged"
        Me.mnuPopupAlertsDeleteAllAcknowledged.Size = New System.Drawing.Size(254, 22)
        Me.mnuPopupAlertsDeleteAllAcknowledged.Text = "Delete &All Acknowledged Alerts"
        '
        'mnuPopupAlertsDeleteAllWatchlistItems
        '
        Me.mnuPopupAlertsDeleteAllWatchlistItems.Name = "mnuPopupAlertsDeleteAllWatchlistItems"
        Me.mnuPopupAlertsDeleteAllWatchlistItems.Size = New System.Drawing.Size(254, 22)
        Me.mnuPopupAlertsDeleteAllWatchlistItems.Text = "Delete All &Watchlist items"
        '
        'mnuPopupFL
        '
        Me.mnuPopupFL.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupFLPlot, Me.mnuPopupFLPlotFloating, Me.mnuPopupSeparator5, Me.mnuPopupRenameGroup, Me.mnuPopupSeparator0, Me.mnuPopupAddGroup, Me.mnuPopupAddSymbol, Me.mnuRemoveGroupOrSymbol, Me.mnuPopupSeparator1, Me.mnuPopupAddToWatchList, Me.mnuPopupShowDataSource, Me.mnuPopupViewOptionChain, Me.mnuPopupSeparator6, Me.mnuPopupTradeBasket, Me.mnuPopupCloseBasket, Me.mnuPopupSeparator3, Me.mnuPopupLoadAllData, Me.mnuPopupReload, Me.mnuPopupReloadAllData, Me.mnuPopupSeparator4, Me.mnuPopupPasteSymbolsThisGroup, Me.mnuPopupPasteSymbolsNewGroup, Me.mnuPopupPasteSymbolsAutoGroup})
        Me.mnuPopupFL.Name = "mnuPopupFL"
        Me.mnuPopupFL.Size = New System.Drawing.Size(227, 436)
        Me.mnuPopupFL.Text = "&PopupFL"
        '
        'mnuPopupFLPlot
        '
        Me.mnuPopupFLPlot.Name = "mnuPopupFLPlot"
        Me.mnuPopupFLPlot.Size = New System.Drawing.Size(226, 22)
        Me.mnuPopupFLPlot.Text = "Plot"
        '
        'mnuPopupFLPlotFloating
        '
        Me.mnuPopupFLPlotFloating.Name = "mnuPopupFLPlotFloating"
        Me.mnuPopupFLPlotFloating.Size = New System.Drawing.Size(226, 22)
        Me.mnuPopupFLPlotFloating.Text = "Plot - Floating Chart"
        '
        'mnuPopupSeparator5
        '
        Me.mnuPopupSeparator5.Name = "mnuPopupSeparator5"
        Me.mnuPopupSeparator5.Size = New System.Drawing.Size(223, 6)
        '
        'mnuRemoveGroupOrSymbol
        '
        Me.mnuRemoveGroupOrSymbol.Name = "mnuRemoveGroupOrSymbol"
        Me.mnuRemoveGroupOrSymbol.Size = New System.Drawing.Size(226, 22)
        Me.mnuRemoveGroupOrSymbol.Text = "Remove Symbol"
        '
        'mnuPopupRenameGroup
        '
        Me.mnuPopupRenameGroup.Name = "mnuPopupRenameGroup"
        Me.mnuPopupRenameGroup.Size = New System.Drawing.Size(226, 22)
        Me.mnuPopupRenameGroup.Text = "Rename"
        '
        'mnuPopupSeparator0
        '
        Me.mnuPopupSeparator0.Name = "mnuPopupSeparator0"
        Me.mnuPopupSeparator0.Size = New System.Drawing.Size(223, 6)
        '
        'mnuPopupAddGroup
        '
        Me.mnuPopupAddGroup.Name = "mnuPopupAddGroup"
        Me.mnuPopupAddGroup.Size = New System.Drawing.Size(226, 22)
        Me.mnuPopupAddGroup.Text = "Add Group..."
        '
        'mnuPopupAddSymbol
        '
        Me.mnuPopupAddSymbol.Name = "mnuPopupAddSymbol"
        Me.mnuPopupAddSymbol.Size = New System.Drawing.Size(226, 22)
        Me.mnuPopupAddSymbol.Text = "Add Symbol..."
        '
        'mnuPopupSeparator1
        '
        Me.mnuPopupSeparator1.Name = "mnuPopupSeparator1"
        Me.mnuPopupSeparator1.Size = New System.Drawing.Size(223, 6)
        Me.mnuPopupSeparator1.Visible = False
        '
        'mnuPopupAddToWatchList
        '
        Me.mnuPopupAddToWatchList.Name = "mnuPopupAddToWatchList"
        Me.mnuPopupAddToWatchList.Size = New System.Drawing.Size(226, 22)
        Me.mnuPopupAddToWatchList.Text = "Add To &WatchList"
        '
        'mnuPopupShowDataSource
        '
        Me.mnuPopupShowDataSource.Name = "mnuPopupShowDataSource"
        Me.mnuPopupShowDataSource.Size = New System.Drawing.Size(226, 22)
        Me.mnuPopupShowDataSource.Text = "Show DataSource"
        '
        'mnuPopupViewOptionChain
        '
        Me.mnuPopupViewOptionChain.Name = "mnuPopupViewOptionChain"
        Me.mnuPopupViewOptionChain.Size = New System.Drawing.Size(226, 22)
        Me.mnuPopupViewOptionChain.Text = "View Option Chain"
        '
        'mnuPopupSeparator6
        '
        Me.mnuPopupSeparator6.Name = "mnuPopupSeparator6"
        Me.mnuPopupSeparator6.Size = New System.Drawing.Size(223, 6)
        '
        'mnuPopupTradeBasket
        '
        Me.mnuPopupTradeBasket.Name = "mnuPopupTradeBasket"
        Me.mnuPopupTradeBasket.Size = New System.Drawing.Size(226, 22)
        Me.mnuPopupTradeBasket.Text = "Trade Basket"
        '
        'mnuPopupCloseBasket
        '
        Me.mnuPopupCloseBasket.Name = "mnuPopupCloseBasket"
        Me.mnuPopupCloseBasket.Size = New System.Drawing.Size(226, 22)
        Me.mnuPopupCloseBasket.Text = "Close Basket"
        '
        'mnuPopupSeparator3
        '
        Me.mnuPopupSeparator3.Name = "mnuPopupSeparator3"
        Me.mnuPopupSeparator3.Size = New System.Drawing.Size(223, 6)
        '
        'mnuPopupLoadAllData
        '
        Me.mnuPopupLoadAllData.Name = "mnuPopupLoadAllData"
        Me.mnuPopupLoadAllData.Size = New System.Drawing.Size(226, 22)
        Me.mnuPopupLoadAllData.Text = "&Load All Data"
        '
        'mnuPopupReload
        '
        Me.mnuPopupReload.Name = "mnuPopupReload"
        Me.mnuPopupReload.Size = New System.Drawing.Size(226, 22)
        Me.mnuPopupReload.Text = "&Reload Data"
        '
        'mnuPopupReloadAllData
        '
        Me.mnuPopupReloadAllData.Name = "mnuPopupReloadAllData"
        Me.mnuPopupReloadAllData.Size = New System.Drawing.Size(226, 22)
        Me.mnuPopupReloadAllData.Text = "Reload &All Data"
        '
        'mnuPopupSeparator4
        '
        Me.mnuPopupSeparator4.Name = "mnuPopupSeparator4"
        Me.mnuPopupSeparator4.Size = New System.Drawing.Size(223, 6)
        '
        'mnuPopupPasteSymbolsThisGroup
        '
        Me.mnuPopupPasteSymbolsThisGroup.Name = "mnuPopupPasteSymbolsThisGroup"
        Me.mnuPopupPasteSymbolsThisGroup.Size = New System.Drawing.Size(226, 22)
        Me.mnuPopupPasteSymbolsThisGroup.Text = "Paste Symbols in This Group"
        '
        'mnuPopupPasteSymbolsNewGroup
        '
        Me.mnuPopupPasteSymbolsNewGroup.Name = "mnuPopupPasteSymbolsNewGroup"
        Me.mnuPopupPasteSymbolsNewGroup.Size = New System.Drawing.Size(226, 22)
        Me.mnuPopupPasteSymbolsNewGroup.Text = "Paste Symbols in New Group"
        '
        'mnuPopupPasteSymbolsAutoGroup
        '
        Me.mnuPopupPasteSymbolsAutoGroup.Name = "mnuPopupPasteSymbolsAutoGroup"
        Me.mnuPopupPasteSymbolsAutoGroup.Size = New System.Drawing.Size(226, 22)
        Me.mnuPopupPasteSymbolsAutoGroup.Text = "Paste Symbols Auto Group"
        '
        'mnuPopupColumns
        '
        Me.mnuPopupColumns.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupColumnsAdd, Me.mnuPopupColumnsRemove, Me.mnuPopupColumnsEditWidth})
        Me.mnuPopupColumns.Name = "mnuPopupColumns"
        Me.mnuPopupColumns.Size = New System.Drawing.Size(176, 70)
        Me.mnuPopupColumns.Text = "PopupColumns"
        '
        'mnuPopupColumnsAdd
        '
        Me.mnuPopupColumnsAdd.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupColumnsVisualStats, Me.mnuPopupColumnsProfileStats, Me.mnuPopupColumnsDatabaseStats, Me.mnuPopupColumnsIntradayStats, Me.mnuPopupColumnsTimeframes})
        Me.mnuPopupColumnsAdd.Name = "mnuPopupColumnsAdd"
        Me.mnuPopupColumnsAdd.Size = New System.Drawing.Size(175, 22)
        Me.mnuPopupColumnsAdd.Text = "Add Column"
        '
        'mnuPopupColumnsVisualStats
        '
        Me.mnuPopupColumnsVisualStats.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupColumnsBelow, Me.mnuPopupColumnsAbove, Me.mnuPopupColumnsBody, Me.mnuPopupColumnsRoof, Me.mnuPopupColumnsSig, Me.mnuPopupColumnsPattern, Me.mnuPopupColumnsPatternName, Me.mnuPopupColumnsSetup, Me.mnuPopupColumnsLeadingComp, Me.mnuPopupColumnsLeadingInd})
        Me.mnuPopupColumnsVisualStats.Name = "mnuPopupColumnsVisualStats"
        Me.mnuPopupColumnsVisualStats.Size = New System.Drawing.Size(137, 22)
        Me.mnuPopupColumnsVisualStats.Text = "Visual"
        '
        'mnuPopupColumnsBelow
        '
        Me.mnuPopupColumnsBelow.Name = "mnuPopupColumnsBelow"
        Me.mnuPopupColumnsBelow.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupColumnsBelow.Text = "Below"
        '
        'mnuPopupColumnsAbove
        '
        Me.mnuPopupColumnsAbove.Name = "mnuPopupColumnsAbove"
        Me.mnuPopupColumnsAbove.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupColumnsAbove.Text = "Above"
        '
        'mnuPopupColumnsBody
        '
        Me.mnuPopupColumnsBody.Name = "mnuPopupColumnsBody"
        Me.mnuPopupColumnsBody.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupColumnsBody.Text = "Body"
        '
        'mnuPopupColumnsRoof
        '
        Me.mnuPopupColumnsRoof.Name = "mnuPopupColumnsRoof"
        Me.mnuPopupColumnsRoof.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupColumnsRoof.Text = "Roof"
        '
        'mnuPopupColumnsSig
        '
        Me.mnuPopupColumnsSig.Name = "mnuPopupColumnsSig"
        Me.mnuPopupColumnsSig.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupColumnsSig.Text = "Sig"
        '
        'mnuPopupColumnsPattern
        '
        Me.mnuPopupColumnsPattern.Name = "mnuPopupColumnsPattern"
        Me.mnuPopupColumnsPattern.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupColumnsPattern.Text = "Pattern"
        '
        'mnuPopupColumnsPatternName
        '
        Me.mnuPopupColumnsPatternName.Name = "mnuPopupColumnsPatternName"
        Me.mnuPopupColumnsPatternName.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupColumnsPatternName.Text = "Pattern Name"
        '
        'mnuPopupColumnsSetup
        '
        Me.mnuPopupColumnsSetup.Name = "mnuPopupColumnsSetup"
        Me.mnuPopupColumnsSetup.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupColumnsSetup.Text = "Setup"
        '
        'mnuPopupColumnsLeadingComp
        '
        Me.mnuPopupColumnsLeadingComp.Name = "mnuPopupColumnsLeadingComp"
        Me.mnuPopupColumnsLeadingComp.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupColumnsLeadingComp.Text = "Leading Indicator Comp"
        '
        'mnuPopupColumnsLeadingInd
        '
        Me.mnuPopupColumnsLeadingInd.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupColumnsLTime1, Me.mnuPopupColumnsLTime2, Me.mnuPopupColumnsLTime3, Me.mnuPopupColumnsLTime4, Me.mnuPopupColumnsLTime5, Me.mnuPopupColumnsLTime6, Me.mnuPopupColumnsLTime7})
        Me.mnuPopupColumnsLeadingInd.Name = "mnuPopupColumnsLeadingInd"
        Me.mnuPopupColumnsLeadingInd.Size = New System.Drawing.Size(202, 22)
        Me.mnuPopupColumnsLeadingInd.Text = "Leading Indicator"
        '
        'mnuPopupColumnsLTime1
        '
        Me.mnuPopupColumnsLTime1.Name = "mnuPopupColumnsLTime1"
        Me.mnuPopupColumnsLTime1.Size = New System.Drawing.Size(118, 22)
        Me.mnuPopupColumnsLTime1.Text = "L_Time1"
        '
        'mnuPopupColumnsLTime2
        '
        Me.mnuPopupColumnsLTime2.Name = "mnuPopupColumnsLTime2"
        Me.mnuPopupColumnsLTime2.Size = New System.Drawing.Size(118, 22)
        Me.mnuPopupColumnsLTime2.Text = "L_Time2"
        '
        'mnuPopupColumnsLTime3
        '
        Me.mnuPopupColumnsLTime3.Name = "mnuPopupColumnsLTime3"
        Me.mnuPopupColumnsLTime3.Size = New System.Drawing.Size(118, 22)
        Me.mnuPopupColumnsLTime3.Text = "L_Time3"
        '
        'mnuPopupColumnsLTime4
        '
        Me.mnuPopupColumnsLTime4.Name = "mnuPopupColumnsLTime4"
        Me.mnuPopupColumnsLTime4.Size = New System.Drawing.Size(118, 22)
        Me.mnuPopupColumnsLTime4.Text = "L_Time4"
        '
        'mnuPopupColumnsLTime5
        '
        Me.mnuPopupColumnsLTime5.Name = "mnuPopupColumnsLTime5"
        Me.mnuPopupColumnsLTime5.Size = New System.Drawing.Size(118, 22)
        Me.mnuPopupColumnsLTime5.Text = "L_Time5"
        '
        'mnuPopupColumnsLTime6
        '
        Me.mnuPopupColumnsLTime6.Name = "mnuPopupColumnsLTime6"
        Me.mnuPopupColumnsLTime6.Size = New System.Drawing.Size(118, 22)
        Me.mnuPopupColumnsLTime6.Text = "L_Time6"
        '
        'mnuPopupColumnsLTime7
        '
        Me.mnuPopupColumnsLTime7.Name = "mnuPopupColumnsLTime7"
        Me.mnuPopupColumnsLTime7.Size = New System.Drawing.Size(118, 22)
        Me.mnuPopupColumnsLTime7.Text = "L_Time7"
        '
        'mnuPopupColumnsProfileStats
        '
        Me.mnuPopupColumnsProfileStats.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupColumnsStrategyName, Me.AdvToolStripMenuItem, Me.BarsToolStripMenuItem, Me.BTNTToolStripMenuItem, Me.BTNLToolStripMenuItem, Me.BTNSToolStripMenuItem, Me.BTHRToolStripMenuItem, Me.BTAPRToolStripMenuItem, Me.BTProfToolStripMenuItem, Me.FTNTToolStripMenuItem, Me.FTNLToolStripMenuItem, Me.FTNSToolStripMenuItem, Me.FTHRToolStripMenuItem, Me.FTAPRToolStripMenuItem, Me.FTProfToolStripMenuItem})
        Me.mnuPopupColumnsProfileStats.Name = "mnuPopupColumnsProfileStats"
        Me.mnuPopupColumnsProfileStats.Size = New System.Drawing.Size(137, 22)
        Me.mnuPopupColumnsProfileStats.Text = "Profile"
        '
        'mnuPopupColumnsStrategyName
        '
        Me.mnuPopupColumnsStrategyName.Name = "mnuPopupColumnsStrategyName"
        Me.mnuPopupColumnsStrategyName.Size = New System.Drawing.Size(152, 22)
        Me.mnuPopupColumnsStrategyName.Text = "Strategy Name"
        '
        'AdvToolStripMenuItem
        '
        Me.AdvToolStripMenuItem.Name = "AdvToolStripMenuItem"
        Me.AdvToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.AdvToolStripMenuItem.Text = "Adv"
        '
        'BarsToolStripMenuItem
        '
        Me.BarsToolStripMenuItem.Name = "BarsToolStripMenuItem"
        Me.BarsToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.BarsToolStripMenuItem.Text = "Bars"
        '
        'BTNTToolStripMenuItem
        '
        Me.BTNTToolStripMenuItem.Name = "BTNTToolStripMenuItem"
        Me.BTNTToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.BTNTToolStripMenuItem.Text = "BTNT"
        '
        'BTNLToolStripMenuItem
        '
        Me.BTNLToolStripMenuItem.Name = "BTNLToolStripMenuItem"
        Me.BTNLToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.BTNLToolStripMenuItem.Text = "BTNL"
        '
        'BTNSToolStripMenuItem
        '
        Me.BTNSToolStripMenuItem.Name = "BTNSToolStripMenuItem"
        Me.BTNSToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.BTNSToolStripMenuItem.Text = "BTNS"
        '
        'BTHRToolStripMenuItem
        '
        Me.BTHRToolStripMenuItem.Name = "BTHRToolStripMenuItem"
        Me.BTHRToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.BTHRToolStripMenuItem.Text = "BTHR"
        '
        'BTAPRToolStripMenuItem
        '
        Me.BTAPRToolStripMenuItem.Name = "BTAPRToolStripMenuItem"
        Me.BTAPRToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.BTAPRToolStripMenuItem.Text = "BTAPR"
        '
        'BTProfToolStripMenuItem
        '
        Me.BTProfToolStripMenuItem.Name = "BTProfToolStripMenuItem"
        Me.BTProfToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.BTProfToolStripMenuItem.Text = "BTProf"
        '
        'FTNTToolStripMenuItem
        '
        Me.FTNTToolStripMenuItem.Name = "FTNTToolStripMenuItem"
        Me.FTNTToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.FTNTToolStripMenuItem.Text = "FTNT"
        '
        'FTNLToolStripMenuItem
        '
        Me.FTNLToolStripMenuItem.Name = "FTNLToolStripMenuItem"
        Me.FTNLToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.FTNLToolStripMenuItem.Text = "FTNL"
        '
        'FTNSToolStripMenuItem
        '
        Me.FTNSToolStripMenuItem.Name = "FTNSToolStripMenuItem"
        Me.FTNSToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.FTNSToolStripMenuItem.Text = "FTNS"
        '
        'FTHRToolStripMenuItem
        '
        Me.FTHRToolStripMenuItem.Name = "FTHRToolStripMenuItem"
        Me.FTHRToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.FTHRToolStripMenuItem.Text = "FTHR"
        '
        'FTAPRToolStripMenuItem
        '
        Me.FTAPRToolStripMenuItem.Name = "FTAPRToolStripMenuItem"
        Me.FTAPRToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.FTAPRToolStripMenuItem.Text = "FTAPR"
        '
        'FTProfToolStripMenuItem
        '
        Me.FTProfToolStripMenuItem.Name = "FTProfToolStripMenuItem"
        Me.FTProfToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.FTProfToolStripMenuItem.Text = "FTProf"
        '
        'mnuPopupColumnsDatabaseStats
        '
        Me.mnuPopupColumnsDatabaseStats.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CloseToolStripMenuItem, Me.HighToolStripMenuItem, Me.LowToolStripMenuItem, Me.OpenToolStripMenuItem, Me.VolumeToolStripMenuItem, Me.ATRToolStripMenuItem, Me.ExchangeToolStripMenuItem, Me.NameToolStripMenuItem, Me.mnuPopupColumnSTS})
        Me.mnuPopupColumnsDatabaseStats.Name = "mnuPopupColumnsDatabaseStats"
        Me.mnuPopupColumnsDatabaseStats.Size = New System.Drawing.Size(137, 22)
        Me.mnuPopupColumnsDatabaseStats.Text = "Database"
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.CloseToolStripMenuItem.Text = "Close"
        '
        'HighToolStripMenuItem
        '
        Me.HighToolStripMenuItem.Name = "HighToolStripMenuItem"
        Me.HighToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.HighToolStripMenuItem.Text = "High"
        '
        'LowToolStripMenuItem
        '
        Me.LowToolStripMenuItem.Name = "LowToolStripMenuItem"
        Me.LowToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.LowToolStripMenuItem.Text = "Low"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.OpenToolStripMenuItem.Text = "Open"
        '
        'VolumeToolStripMenuItem
        '
        Me.VolumeToolStripMenuItem.Name = "VolumeToolStripMenuItem"
        Me.VolumeToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.VolumeToolStripMenuItem.Text = "Volume"
        '
        'ATRToolStripMenuItem
        '
        Me.ATRToolStripMenuItem.Name = "ATRToolStripMenuItem"
        Me.ATRToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.ATRToolStripMenuItem.Text = "ATR"
        '
        'ExchangeToolStripMenuItem
        '
        Me.ExchangeToolStripMenuItem.Name = "ExchangeToolStripMenuItem"
        Me.ExchangeToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.ExchangeToolStripMenuItem.Text = "Exchange"
        '
        'NameToolStripMenuItem
        '
        Me.NameToolStripMenuItem.Name = "NameToolStripMenuItem"
        Me.NameToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.NameToolStripMenuItem.Text = "Name"
        '
        'mnuPopupColumnSTS
        '
        Me.mnuPopupColumnSTS.Name = "mnuPopupColumnSTS"
        Me.mnuPopupColumnSTS.Size = New System.Drawing.Size(124, 22)
        Me.mnuPopupColumnSTS.Text = "STS"
        '
        'mnuPopupColumnsIntradayStats
        '
        Me.mnuPopupColumnsIntradayStats.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AskToolStripMenuItem, Me.BidToolStripMenuItem, Me.mnuPopupColumnsLastPrice, Me.NetToolStripMenuItem, Me.NetPctToolStripMenuItem, Me.HighToolStripMenuItem1, Me.LowToolStripMenuItem1, Me.AskSizeToolStripMenuItem, Me.BidSizeToolStripMenuItem, Me.PrevCloseToolStripMenuItem})
        Me.mnuPopupColumnsIntradayStats.Name = "mnuPopupColumnsIntradayStats"
        Me.mnuPopupColumnsIntradayStats.Size = New System.Drawing.Size(137, 22)
        Me.mnuPopupColumnsIntradayStats.Text = "Intraday"
        '
        'AskToolStripMenuItem
        '
        Me.AskToolStripMenuItem.Name = "AskToolStripMenuItem"
        Me.AskToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.AskToolStripMenuItem.Text = "Ask"
        '
        'BidToolStripMenuItem
        '
        Me.BidToolStripMenuItem.Name = "BidToolStripMenuItem"
        Me.BidToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.BidToolStripMenuItem.Text = "Bid"
        '
        'mnuPopupColumnsLastPrice
        '
        Me.mnuPopupColumnsLastPrice.Name = "mnuPopupColumnsLastPrice"
        Me.mnuPopupColumnsLastPrice.Size = New System.Drawing.Size(129, 22)
        Me.mnuPopupColumnsLastPrice.Text = "Last"
        '
        'NetToolStripMenuItem
        '
        Me.NetToolStripMenuItem.Name = "NetToolStripMenuItem"
        Me.NetToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.NetToolStripMenuItem.Text = "Net"
        '
        'NetPctToolStripMenuItem
        '
        Me.NetPctToolStripMenuItem.Name = "NetPctToolStripMenuItem"
        Me.NetPctToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.NetPctToolStripMenuItem.Text = "NetPct"
        '
        'HighToolStripMenuItem1
        '
        Me.HighToolStripMenuItem1.Name = "HighToolStripMenuItem1"
        Me.HighToolStripMenuItem1.Size = New System.Drawing.Size(129, 22)
        Me.HighToolStripMenuItem1.Text = "52 High"
        '
        'LowToolStripMenuItem1
        '
        Me.LowToolStripMenuItem1.Name = "LowToolStripMenuItem1"
        Me.LowToolStripMenuItem1.Size = New System.Drawing.Size(129, 22)
        Me.LowToolStripMenuItem1.Text = "52 Low"
        '
        'AskSizeToolStripMenuItem
        '
        Me.AskSizeToolStripMenuItem.Name = "AskSizeToolStripMenuItem"
        Me.AskSizeToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.AskSizeToolStripMenuItem.Text = "Ask Size"
        '
        'BidSizeToolStripMenuItem
        '
        Me.BidSizeToolStripMenuItem.Name = "BidSizeToolStripMenuItem"
        Me.BidSizeToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.BidSizeToolStripMenuItem.Text = "Bid Size"
        '
        'PrevCloseToolStripMenuItem
        '
        Me.PrevCloseToolStripMenuItem.Name = "PrevCloseToolStripMenuItem"
        Me.PrevCloseToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.PrevCloseToolStripMenuItem.Text = "Prev Close"
        '
        'mnuPopupColumnsTimeframes
        '
        Me.mnuPopupColumnsTimeframes.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPopupColumnsSTime1, Me.mnuPopupColumnsSTime2, Me.mnuPopupColumnsSTime3, Me.mnuPopupColumnsSTime4, Me.mnuPopupColumnsSTime5, Me.mnuPopupColumnsSTime6, Me.mnuPopupColumnsSTime7})
        Me.mnuPopupColumnsTimeframes.Name = "mnuPopupColumnsTimeframes"
        Me.mnuPopupColumnsTimeframes.Size = New System.Drawing.Size(137, 22)
        Me.mnuPopupColumnsTimeframes.Text = "Timeframes"
        '
        'mnuPopupColumnsSTime1
        '
        Me.mnuPopupColumnsSTime1.Name = "mnuPopupColumnsSTime1"
        Me.mnuPopupColumnsSTime1.Size = New System.Drawing.Size(118, 22)
        Me.mnuPopupColumnsSTime1.Text = "S_Time1"
        '
        'mnuPopupColumnsSTime2
        '
        Me.mnuPopupColumnsSTime2.Name = "mnuPopupColumnsSTime2"
        Me.mnuPopupColumnsSTime2.Size = New System.Drawing.Size(118, 22)
        Me.mnuPopupColumnsSTime2.Text = "S_Time2"
        '
        'mnuPopupColumnsSTime3
        '
        Me.mnuPopupColumnsSTime3.Name = "mnuPopupColumnsSTime3"
        Me.mnuPopupColumnsSTime3.Size = New System.Drawing.Size(118, 22)
        Me.mnuPopupColumnsSTime3.Text = "S_Time3"
        '
        'mnuPopupColumnsSTime4
        '
        Me.mnuPopupColumnsSTime4.Name = "mnuPopupColumnsSTime4"
        Me.mnuPopupColumnsSTime4.Size = New System.Drawing.Size(118, 22)
        Me.mnuPopupColumnsSTime4.Text = "S_Time4"
        '
        'mnuPopupColumnsSTime5
        '
        Me.mnuPopupColumnsSTime5.Name = "mnuPopupColumnsSTime5"
        Me.mnuPopupColumnsSTime5.Size = New System.Drawing.Size(118, 22)
        Me.mnuPopupColumnsSTime5.Text = "S_Time5"
        '
        'mnuPopupColumnsSTime6
        '
        Me.mnuPopupColumnsSTime6.Name = "mnuPopupColumnsSTime6"
        Me.mnuPopupColumnsSTime6.Size = New System.Drawing.Size(118, 22)
        Me.mnuPopupColumnsSTime6.Text = "S_Time6"
        '
        'mnuPopupColumnsSTime7
        '
        Me.mnuPopupColumnsSTime7.Name = "mnuPopupColumnsSTime7"
        Me.mnuPopupColumnsSTime7.Size = New System.Drawing.Size(118, 22)
        Me.mnuPopupColumnsSTime7.Text = "S_Time7"
        '
        'mnuPopupColumnsRemove
        '
        Me.mnuPopupColumnsRemove.Name = "mnuPopupColumnsRemove"
        Me.mnuPopupColumnsRemove.Size = New System.Drawing.Size(175, 22)
        Me.mnuPopupColumnsRemove.Text = "Remove Column"
        '
        'mnuPopupColumnsEditWidth
        '
        Me.mnuPopupColumnsEditWidth.Name = "mnuPopupColumnsEditWidth"
        Me.mnuPopupColumnsEditWidth.Size = New System.Drawing.Size(175, 22)
        Me.mnuPopupColumnsEditWidth.Text = "Edit Column Width"
        '
        'frmDirectX
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(698, 232)
        Me.Name = "frmDirectX"
        DirectCast(Me, System.Windows.Forms.Form).Text = "VelmeVik"
        Me.mnuPopupPlayback.ResumeLayout(False)
        Me.mnuPopupLeadingIndicator.ResumeLayout(False)
        Me.mnuPopupTransformMultiplier.ResumeLayout(False)
        Me.mnuPopupPositions.ResumeLayout(False)
        Me.mnuPopupChartBook.ResumeLayout(False)
        Me.mnuPopupAlerts.ResumeLayout(False)
        Me.mnuPopupFL.ResumeLayout(False)
        Me.mnuPopupColumns.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
