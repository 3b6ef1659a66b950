' Declares the fields of a COM-visible MDI main form built on frmDirectX. These cover INI section
' names, menu-item arrays, a one-shot flag, and the timers, file dialogs and menu items the form
' raises events from. The constructor calls the base constructor before InitializeComponent.
' Dispose releases the components container before passing the call on to the base class.
Option Explicit On

Imports VTBase80.Reporting
Imports System.Drawing.Printing
Imports VelmeVik80.CoreLogic
Imports System.Threading

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Microsoft.VisualBasic.ComClass("5E31A5A9-24ED-4FB1-9C44-DFA4A0867C91", "42307337-2AFE-480D-8884-723378016B7C", "FAF4BAEE-9764-424B-B376-9AF8048430CF")> _
Partial Public Class mdiMain
    Inherits frmDirectX
    Implements VTBase80.INSMouseForm
    Implements VTBase80.IVTMDIMainUI
    Implements VTBase80.IVTEXE

#Region "Declarations|"
    Private Const INI_SECT_RECENTFILES As String = "RecentProfileList"
    Private Const INI_SECT_OPTIONS As String = "Options"
    Private Const MAXPCS As Integer = 7
    ''' <summary>
    ''' Declared without bounds, so each array is Nothing until it is sized with ReDim or assigned;
    ''' any code that indexes it must allow for that.
    ''' </summary>
    Private moColumnLControls() As System.Windows.Forms.ToolStripMenuItem
    Private moColumnSControls() As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Starts as False, like any Boolean field, until code sets it.
    ''' </summary>
    Private mbQuickStartOneTime As Boolean
#End Region

#Region " Windows|"
#End Region

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' DebuggerNonUserCode makes the debugger step over this constructor by default.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        ' The frmDirectX constructor runs first, so base-class state exists before
        ' InitializeComponent builds this form's controls.
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Disposing is True when the call comes from Dispose() rather than a finalizer, and only
        ' then may managed objects such as the container be released.
        If Disposing Then
            ' The container can be Nothing, so the check avoids a NullReferenceException.
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        ' Runs whether Disposing is True or False, so the base class always gets to free its own
        ' resources.
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handlers can touch controls
    ''' directly; it ticks only while Enabled is True.
    ''' </summary>
    Friend WithEvents tmrProcessCmds As System.Windows.Forms.Timer
    Friend WithEvents tmrProcessSymbol As System.Windows.Forms.Timer
    Friend WithEvents tmrEODUpdate As System.Windows.Forms.Timer
    Friend WithEvents tmrTesting As System.Windows.Forms.Timer
    Friend WithEvents tmrExit As System.Windows.Forms.Timer
    Friend WithEvents tmrAnimation As System.Windows.Forms.Timer
    Friend WithEvents tmrRender As System.Windows.Forms.Timer
    ''' <summary>
    ''' The dialogs are Public and not WithEvents, so other code can reach them but no Handles
    ''' clause can bind to their events.
    ''' </summary>
    Public CommonDialog1Open As System.Windows.Forms.OpenFileDialog
    Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
    ''' <summary>
    ''' Menu items are declared WithEvents so Handles clauses can attach Click handlers; assigning a
    ''' new object to such a field moves those handlers to it.
    ''' </summary>
    Friend WithEvents mnuFileNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileSeparator0 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFileImportSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFileImportBrowse As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileImportData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFileDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrintReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileOpenProfile0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditDataSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditServerSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditChartOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuEditToDoList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditPatterns As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditVotePCs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditVBA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuEditMapOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditLeadingIndicator As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditTransform As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuExchangeEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHolidayEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditTradePlans As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEliteTraderSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewCharts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewList2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewBrokerage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWindowHideShowCharts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWindowCloseAllCharts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWindowTileHorizontal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWindowTileVerticle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditEliteTrader As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsMoneyZone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEditSetups As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewTradeThrottle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewAllSessions As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Like the other menu fields, this stays Nothing until it is created and assigned, and any
    ''' Handles clause binds when that happens.
    ''' </summary>
    Friend WithEvents mnuHelpGXTraderQuickStart As System.Windows.Forms.ToolStripMenuItem
#End Region

End Class
