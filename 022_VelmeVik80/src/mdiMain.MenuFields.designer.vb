Partial Class mdiMain
    Inherits VelmeVik80.frmDirectX
    Implements VTBase80.INSMouseForm
    Implements VTBase80.IVTMDIMainUI
    Implements VTBase80.IVTEXE

    Public WithEvents mnuViewQuickTrade As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuViewPositions As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuViewFulcrumManager As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuViewSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuViewPlaybackFeature As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuViewPatternsFeature As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuToolsInitializeDatafeed As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuToolsDisconnect As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuToolsSeparator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuToolsEnableGeometryServer As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuToolsDisableGeometryServer As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuToolsSeparator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuEditBackupGroupsLocation As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditRestoreGroupsLocation As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuToolsSeparator21 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuEditResetGroupsLocation As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuViewReset As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuToolsSeparator3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuViewCheckSpeed As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuToolsImportPriorSettings As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuToolsOptions As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelpTutorials As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelpContents As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelpIndicatorsSystems As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelpManual0 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelpManuals As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelpVelmeVikHome As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelpTechnicalSupport As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelpForum As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelpDalrizaClub As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelpDalrizaOnTheWeb As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelpSeparator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuHelpRegistration As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelpSeparator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestAllShortRun As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestAllFullRun As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestLocaleSetToInternational As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestLocaleResetToEnglish As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuTestAlerts As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestChartBook As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTestCharting As System.Windows.Forms.ToolStripMenuItem

End Class
