' Declares the right-click context menus the form can show: playback, leading indicator, transform
' multiplier, positions, chart book and alerts. Each menu is a ContextMenuStrip field, and each of
' its entries has its own field. Every field is Public WithEvents, so any method whose Handles
' clause names one of these fields receives that item's events. Assigning a new object to a field
' moves those handlers onto it. The fields hold Nothing until objects are assigned, so using them
' earlier raises a NullReferenceException.
Imports VTBase80
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class frmDirectX
    Inherits frmBase
    Implements IVTMDIMainUIPopup

#Region " Windows Form Designer generated code "


    ''' <summary>
    ''' Playback menu and its entries. The two separators only split the entries into visual groups
    ''' and raise no commands.
    ''' </summary>
    Public WithEvents mnuPopupPlayback As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuPopupPlaybackPlay As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupPlaybackPause As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupPlaybackStop As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupPlaybackSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuPopupPlaybackProperties As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupPlaybackBookmarks As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupPlaybackSeparator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuPopupPlaybackLabmode As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Leading-indicator menu. Enabling and disabling the geometry server are two separate items
    ''' rather than one toggle, so code can show or enable each of them on its own.
    ''' </summary>
    Public WithEvents mnuPopupLeadingIndicator As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuPopupLeadingIndicatorEnable As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupLeadingIndicatorSilence As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupLeadingIndicatorSeparator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuPopupLeadingIndicatorProperties As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupLeadingIndicatorSeparator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuPopupLeadingIndicatorNewClock As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupLeadingIndicatorAddClocks As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' AddClock0 is declared apart from AddClocks. Any extra clock entries therefore have no fields
    ''' of their own here.
    ''' </summary>
    Public WithEvents mnuPopupLeadingIndicatorAddClock0 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupLeadingIndicatorRemoveClock As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupLeadingIndicatorEnableGeometryServer As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupLeadingIndicatorDisableGeometryServer As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' This strip has a single entry for editing the multiplier.
    ''' </summary>
    Public WithEvents mnuPopupTransformMultiplier As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuPopupEditTransformMultiplier As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Positions menu, with entries for closing the selected position and opening its properties.
    ''' </summary>
    Public WithEvents mnuPopupPositions As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuPopupPositionsClosePosition As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupPositionsProperties As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Chart book menu. A separator sets Delete apart from the page commands above it.
    ''' </summary>
    Public WithEvents mnuPopupChartBook As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuPopupChartBookNewPage As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupChartBookAdd As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupChartBookCopyLayout As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupChartBookRename As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupChartBookPrint As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupChartBookSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuPopupChartBookDelete As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Alerts menu. Deleting all, all unacknowledged and all acknowledged are three separate items,
    ''' so each can be enabled on its own.
    ''' </summary>
    Public WithEvents mnuPopupAlerts As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuPopupAlertsDelete As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupAlertsSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuPopupAlertsDeleteAll As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupAlertsDeleteAllUnacknowledged As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupAlertsDeleteAllAcknowledged As System.Windows.Forms.ToolStripMenuItem

#End Region

End Class
