#If Not DEM Then
Imports System.Windows.Forms
#If VBC_VER >= 14 Then
Imports System.Diagnostics.CodeAnalysis
#End If

Partial Public Class mdiMain
    Inherits frmDirectX
    Implements VTBase80.INSMouseForm, VTBase80.IVTMDIMainUI, VTBase80.IVTEXE 'VTEXE interface

    Public WithEvents tmrProcessCmds As System.Windows.Forms.Timer
    Public WithEvents tmrProcessSymbol As System.Windows.Forms.Timer
    Public WithEvents tmrEODUpdate As System.Windows.Forms.Timer
    Public WithEvents tmrTesting As System.Windows.Forms.Timer
    Public WithEvents tmrExit As System.Windows.Forms.Timer
    Public WithEvents tmrAnimation As System.Windows.Forms.Timer
    Public WithEvents txtSymbol As System.Windows.Forms.TextBox
    Public WithEvents tmrRender As System.Windows.Forms.Timer
    Public WithEvents mnuFileNew As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFileOpen As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFileSeparator0 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuFileImportSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuFileImportBrowse As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFileMainImport As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFileImportData As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFileSeparator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuFileSaveAs As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFileDelete As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPrintReports As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFileOpenSeparatorPre As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuFileOpenProfile0 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFileOpenSeparatorPost As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuFileExit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditDataSettings As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditServerSettings As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditSymbolList As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditChartOptions As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuEditToDoList As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditPatterns As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditVotePCs As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditVBA As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditSeparator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuEditMapOptions As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditLeadingIndicator As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditTransform As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditSeparator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuExchangeEdit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHolidayEdit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditBrokerSettings As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditTradePlans As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEliteTraderSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuViewCharts As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuViewList As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuViewList2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuViewBrokerage As System.Windows.Forms.ToolStripMenuItem
End Class
#End If
